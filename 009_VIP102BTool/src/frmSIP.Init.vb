' Sets up and fills the SIP configuration form's controls: list and combo contents, track bar
' ranges, text length limits and tooltips, and the key-sequence fields taken from a control
' record. InitializeControls does the fixed setup at form load. FillExtensions reads extensions
' through dbAccess, keyed by m_MacNum and m_ChannelNum. FillNightRingTone and InitNightRingOffset
' narrow their choices to what a FeatureSet reports. The server helpers find the first dgServers
' row whose Tag converts to True and turn its cells into a ServerVals, using TLS-dependent default
' ports. Most routines catch exceptions, trace them and return False or Nothing instead of
' throwing, and list fills are wrapped in BeginUpdate/EndUpdate so the control repaints only once.
Option Strict On
Option Explicit On

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataEnums

Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

#Region "Private Functions"

    ''' <summary>
    ''' Returns False when no MAC is set, when the database read fails or when an exception occurs;
    ''' otherwise True, even if the list comes back empty. m_IgnoreClicks is forced True while items
    ''' are cleared, added and selected, so handlers that check it can skip these programmatic
    ''' changes. It is restored to its saved value, not to False, so an outer caller that already
    ''' suppressed clicks keeps that suppression.
    ''' </summary>
    Private Function FillExtensions() As Boolean
        Dim SaveIgnore As Boolean
        Dim ExtensionsList As List(Of dbSIPExtension) = Nothing
        Try
            FillExtensions = True
            SaveIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            lbExtensions.BeginUpdate()
            ' The selection mode is set again on every fill, so the list always allows multiple
            ' extended selection whatever the designer settings are.
            lbExtensions.SelectionMode = SelectionMode.MultiExtended
            lbExtensions.Items.Clear()
            ' A blank MAC leaves the list cleared and reports failure without touching the
            ' database.
            If String.IsNullOrWhiteSpace(m_MacNum) Then
                'No Action
                FillExtensions = False
            ElseIf Not dbAccess.SIPExtensions_GetAll(m_MacNum, m_ChannelNum, ExtensionsList) Then
                FillExtensions = False
            ElseIf ExtensionsList.Count > 0 Then
                ' Sorting is off while items are added and is switched on afterwards. Setting
                ' Sorted to True then sorts the whole list once by each dbSIPExtension's ToString
                ' text, and index 0 is the first entry in that order.
                lbExtensions.Sorted = False
                For Idx As Integer = 0 To ExtensionsList.Count - 1
                    lbExtensions.Items.Add(ExtensionsList(Idx))
                Next
                lbExtensions.Sorted = True
                lbExtensions.SelectedIndex = 0
            End If

        Catch ex As Exception
            ' Return inside Catch still runs the Finally block, so EndUpdate, the restored flag
            ' and SetNumExtensions happen on every path.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lbExtensions.EndUpdate()
            m_IgnoreClicks = SaveIgnore

            ' Runs after every fill, including failed or empty ones, so the extension count shown
            ' always matches what the list now holds.
            SetNumExtensions()

        End Try
    End Function

    ''' <summary>
    ''' "Standard Tone" (ID 0) is always the first entry and stays selected. It is followed by one
    ''' "Tone n" entry for each non-zero ID that the feature set reports, in ascending order. For
    ''' example, IDs {3, 0, 1} give Standard Tone, Tone 1, Tone 3. If FeatSet is Nothing, the
    ''' feature is unsupported or no IDs come back, only the standard entry remains.
    ''' </summary>
    Private Function FillNightRingTone(ByVal FeatSet As FeatureSet) As Boolean
        Try
            FillNightRingTone = True

            Dim Msg As String
            Dim RingID As Integer

            Dim RingSet As List(Of Integer) = Nothing
            Dim FeatType As FeatureTypes

            cboNightRingTone.BeginUpdate()
            cboNightRingTone.Items.Clear()
            cboNightRingTone.Items.Add(New clsItemForList(0, "Standard Tone"))
            cboNightRingTone.SelectedIndex = 0

            If (FeatSet IsNot Nothing) Then
                'we know that the session is for Phone Extension field
                FeatType = FeatureTypes.SIP_NightRingTone
                If FeatSet.Supports(FeatType) Then
                    'User Intervention Matrix may have changed the usage...
                    Dim RingIDs As HashSet(Of Integer) = FeatSet.GetFeatStringValues(FeatType)
                    ' The hash set has no duplicates, so sorting a copied list is enough to give a
                    ' stable, ascending order.
                    If RingIDs IsNot Nothing AndAlso RingIDs.Count > 0 Then
                        RingSet = RingIDs.ToList
                        RingSet.Sort()
                    End If

                End If
            End If
            If RingSet IsNot Nothing AndAlso RingSet.Count > 0 Then
                For Each RingID In RingSet
                    ' ID 0 is skipped because the standard entry already represents it.
                    If RingID <> 0 Then
                        Msg = String.Format("Tone {0}", RingID)
                        cboNightRingTone.Items.Add(New clsItemForList(RingID, Msg))
                    End If
                Next
            End If
        Catch ex As Exception
            FillNightRingTone = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboNightRingTone.EndUpdate()
        End Try
    End Function

    Private Function FillRTPVideoPayload() As Boolean
        Try
            cboRTPVideoPayload.BeginUpdate()
            cboRTPVideoPayload.Items.Clear()
            ' MaxLength is the digit count of the largest payload value, so a three-digit maximum
            ' allows three typed characters.
            cboRTPVideoPayload.MaxLength = Len(CStr(RTP_VIDEO_PAYLOAD_MAX))
            For inth As Integer = RTP_VIDEO_PAYLOAD_MIN To RTP_VIDEO_PAYLOAD_MAX
                cboRTPVideoPayload.Items.Add(inth)
            Next
            ' Text is set instead of SelectedIndex, so the default shows in the editable box; it
            ' also selects the matching item when one exists.
            cboRTPVideoPayload.Text = CStr(DEF_RTP_VIDEO_PAYLOAD)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboRTPVideoPayload.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds cboStartKey only when its item count doesn't match the variant needed, then always
    ''' resets the selection to the channel's default. LoadControlFields afterwards overrides that
    ''' default with the stored value.
    ''' </summary>
    Private Function FillStartKey(ByVal ReqDialCode As Boolean) As Boolean
        '   Insure that CboStartKey is populated correctly for the channel.
        Try
            FillStartKey = True

            Dim AllowNoStartKey As Boolean = True
            Dim DefaultSel As String = ""

            ' On the SIP trunk channel, when no dial code is required, a blank start key isn't
            ' allowed and "#" becomes the default. Every other case allows blank and defaults to
            ' it.
            If m_ChannelNum = SIP_TRUNK_CHANNEL And Not ReqDialCode Then
                AllowNoStartKey = False
                DefaultSel = "#"
            End If

            If AllowNoStartKey Then
                ' 13 items mean the full DTMF set plus a blank entry is already loaded; any other
                ' count triggers a refill.
                If cboStartKey.Items.Count <> 13 Then
                    'Allow a Start Key of 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, #, *
                    'with a blank entry too, if no start key is a valid entry
                    If Not FillForDTMF(cboStartKey, True, True, True, True) Then FillStartKey = False
                End If
            Else 'not AllowNoStartKey
                ' Exactly two items (* and #) mean the restricted set is already loaded.
                If cboStartKey.Items.Count <> 2 Then
                    'Allow a Start Key of * or #, but not blank
                    If Not FillForDTMF(cboStartKey, False) Then FillStartKey = False
                End If
            End If

            ' If the default isn't in the list, the selection is cleared and the call reports
            ' failure.
            If Not SelectStrComboByValue(cboStartKey, DefaultSel) Then
                FillStartKey = False
                cboStartKey.SelectedIndex = -1
            End If

        Catch ex As Exception
            FillStartKey = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' 5061 and 5060 are the standard SIP ports for TLS and for unencrypted transport.
    ''' </summary>
    Private Function GetDefaultProxyPort(ByVal TLSActive As Boolean) As Integer
        If TLSActive Then
            Return 5061
        Else
            Return 5060
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the grid has no primary row or when that row's values can't be read.
    ''' </summary>
    Private Function GetPrimaryServerVals() As ServerVals
        Dim DefVals As ServerVals = Nothing
        Dim Row As DataGridViewRow = Nothing
        '   Get the (first) primary server data...
        Try
            Row = GetPrimaryServerRow()
            If Row IsNot Nothing Then DefVals = GetServerRowValues(Row)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return DefVals
    End Function

    ''' <summary>
    ''' A row counts as primary when CBool of its Tag is True; a Tag of Nothing converts to False.
    ''' The first such row in grid order wins. A Tag that can't be converted throws, and the search
    ''' then returns what was found so far, which is Nothing.
    ''' </summary>
    Private Function GetPrimaryServerRow() As DataGridViewRow
        '   Get the (first) primary server data...
        Dim Row As DataGridViewRow = Nothing
        Dim RowPrimary As DataGridViewRow = Nothing
        Try
            If dgServers.Rows.Count > 0 Then
                For Each ChkRow As DataGridViewRow In dgServers.Rows
                    'Look for the first Primary row
                    If CBool(ChkRow.Tag) Then
                        RowPrimary = ChkRow
                        Exit For
                    End If
                Next
            End If
            Row = RowPrimary
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Row = RowPrimary
        End Try

        Return Row
    End Function

    ''' <summary>
    ''' Starts from TLS-dependent default ports and replaces them with the row's cell values where
    ''' valid. Returns Nothing for a Nothing row or on any exception.
    ''' </summary>
    Private Function GetServerRowValues(ByVal dgRow As DataGridViewRow) As ServerVals
        GetServerRowValues = Nothing
        '   Get the server values for a dgServers Row...
        Try
            Dim Val As Object
            Dim Num As Integer
            Dim Ret As ServerVals
            If dgRow IsNot Nothing Then
                Ret = New ServerVals
                'Set our defaults first
                If TlsTransportActive() Then
                    Ret.ServerPort = 5061
                    Ret.AltPort = 5060
                Else
                    Ret.ServerPort = 5060
                    Ret.AltPort = 5061
                End If
                'Replace with our actual entry values
                Val = dgRow.Cells(colServer.Index).Value
                If Val IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Val.ToString) Then
                    Ret.ServerAddress = Val.ToString
                End If
                If Not DeviceSupport.IsDefinedAddress(Ret.ServerAddress) Then
                    Ret.ServerAddress = "0.0.0.0"
                End If
                Val = dgRow.Cells(colPort.Index).Value
                ' Only all-digit text greater than zero replaces a default port. With TLS on, a
                ' port cell of "0" and a blank alternate cell give ServerPort 5061 and AltPort
                ' 5060. A digit string too large for Integer makes CInt throw, and the whole call
                ' then returns Nothing.
                If Val IsNot Nothing AndAlso IsDigitString(Val.ToString) Then
                    Num = CInt(Val)
                    If Num > 0 Then Ret.ServerPort = Num
                End If
                Val = dgRow.Cells(colAlt.Index).Value
                If Val IsNot Nothing AndAlso IsDigitString(Val.ToString) Then
                    Num = CInt(Val)
                    If Num > 0 Then Ret.AltPort = Num
                End If

                'We are fine...
                Return Ret
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        'Fall thru if ANY error
        Return Nothing
    End Function

    ''' <summary>
    ''' Setting the group box ForeColor would also recolor every child that inherits its color. So
    ''' each child's current color is recorded by Name first and then set back explicitly, which
    ''' leaves only the group box caption in Firebrick.
    ''' </summary>
    Private Sub InitControlColors()
        Dim Ctrl As Control
        Dim Clrs As Dictionary(Of String, System.Drawing.Color)
        Try
            Clrs = New Dictionary(Of String, System.Drawing.Color)
            For Each Ctrl In GroupBoxSIP.Controls
                ' Two children with the same Name make Add throw; the catch then puts the group
                ' box back to the system text color.
                Clrs.Add(Ctrl.Name, Ctrl.ForeColor)
            Next
            GroupBoxSIP.ForeColor = Color.Firebrick
            For Each Ctrl In GroupBoxSIP.Controls
                Ctrl.ForeColor = Clrs.Item(Ctrl.Name)
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            GroupBoxSIP.ForeColor = SystemColors.ControlText
        End Try
    End Sub

    ''' <summary>
    ''' Resets the offset track bar to -12..12 with a value of 0, then narrows it to the feature's
    ''' range when the feature set reports a valid one. Changing Minimum or Maximum makes the
    ''' TrackBar clamp Value into the new range. The label is refreshed in Finally, so it matches
    ''' the bar even after a failure.
    ''' </summary>
    Private Function InitNightRingOffset(ByVal FeatSet As FeatureSet) As Boolean
        Try
            InitNightRingOffset = True

            '   Define defaults for parameters...
            tbNightRingOffset.Minimum = (-12)
            tbNightRingOffset.Maximum = 12
            tbNightRingOffset.Value = 0
            If (FeatSet IsNot Nothing) Then
                Dim RangeInfo As RangeInfo
                Dim FeatType As FeatureTypes = FeatureTypes.SIP_NightRingOffset
                If FeatSet.Supports(FeatType) Then
                    RangeInfo = FeatSet.GetFeatRangeInfo(FeatType)
                    If (RangeInfo IsNot Nothing AndAlso RangeInfo.ValidRange) Then
                        tbNightRingOffset.Minimum = RangeInfo.MinValue
                        tbNightRingOffset.Maximum = RangeInfo.MaxValue
                    End If
                End If
            End If

        Catch ex As Exception
            InitNightRingOffset = False
            Trace.WriteLine(ex.ToString)
        Finally
            SetVolumeLabel(tbNightRingOffset, lblNightRingOffsetValue)
        End Try
    End Function


    '       GENERAL INITIALIZATION FOR FORM LOAD...
    Private Function InitializeControls() As Boolean
        ' Sets the fixed, device-independent state at form load: it hides panels, fills static
        ' lists, sets length limits and adds tooltips. A failing fill helper sets the result to
        ' False but doesn't stop the rest of the setup; only an exception skips the remaining
        ' steps.
        Try
            InitializeControls = True
            Dim Idx As Integer
            Dim MsgToolTip As String
            Dim MaxToolTip As String

            '   Set the postition & visibility for panels...
            lblAnnounce.Visible = False
            cboAnnounce.Visible = False
            PanelTransport.Visible = False
            PanelMode.Visible = False
            PanelMain.Visible = False
            PanelButtons.Visible = False
            GroupBoxSIP.Visible = False
            GroupBoxAlt.Visible = False
            TabControl1.Visible = False

            '   Set ToolTips Initial Delay & Duration....
            ToolTip1.AutoPopDelay = 10000 'how long to show the popup with text (up to 32,767)
            ToolTip1.InitialDelay = 100 'how long to wait before showing popup
            '...get the labeled control info ready for use...
            If Not CreateServerRows() Then InitializeControls = False
            If Not FillForDTMF(cboRelayTone) Then InitializeControls = False
            If Not FillBusyMessage() Then InitializeControls = False
            If Not FillCallTimer() Then InitializeControls = False
            If Not FillIdleTimeout() Then InitializeControls = False
            If Not FillRingTimeout() Then InitializeControls = False
            If Not FillRTPVideoPayload() Then InitializeControls = False
            '...populate our list controls first...
            cboSIPMode.Items.Clear()
            cboSIPMode.Items.Add("Station")
            cboSIPMode.Items.Add("Trunk")
            cboSIPMode.SelectedIndex = 0
            '   TLS Active for all channels...
            cboEncryptMedia.Items.Clear()
            cboEncryptMedia.Items.Add(New clsItemForList(0, "Media Encryption Optional"))
            cboEncryptMedia.Items.Add(New clsItemForList(1, "Media Encryption Mandatory"))
            cboEncryptMedia.SelectedIndex = 0

            cboCallPriority.Items.Clear()
            ' Each priority's value is stored as the item ID (20, 35, 50), separate from the text
            ' shown.
            cboCallPriority.Items.Add(New clsItemForList(20, "Low"))
            cboCallPriority.Items.Add(New clsItemForList(35, "Medium"))
            cboCallPriority.Items.Add(New clsItemForList(50, "High"))
            cboCallPriority.SelectedIndex = 0

            '   Volume Controls...
            tbSIPRecVol.Minimum = -48
            ' Both volume bars share the same -48 to 28 range and start at 0.
            tbSIPRecVol.Maximum = 28
            tbSIPRecVol.Value = 0
            tbSIPXmtVol.Minimum = -48
            tbSIPXmtVol.Maximum = 28
            tbSIPXmtVol.Value = 0
            '   Night Ring Offset Controls defaults (Set by Device and Volatile Master Custom at later point)...
            tbNightRingOffset.Minimum = (-12)
            tbNightRingOffset.Maximum = 12
            tbNightRingOffset.Value = 0
            '...set the field length limits...
            txtPhoneNumber.MaxLength = 32
            txtDesc.MaxLength = 30
            txtAutoDest.MaxLength = 64
            txtSecAutoDest.MaxLength = 64
            txtUserName.MaxLength = 32
            txtSecret.MaxLength = 32
            txtRealm.MaxLength = 64
            txtCIDName.MaxLength = 15
            txtCIDNumber.MaxLength = 10
            txtFwdBusy.MaxLength = 64
            txtOutboundProxy.MaxLength = 64
            'Server Info...
            '   Specific to first-time SIP tab selection...
            txtSIPPort.MaxLength = Len(CStr(PORT_MAX))
            txtRTPAltPort.MaxLength = Len(CStr(PORT_MAX))
            txtRTPAudioPort.MaxLength = Len(CStr(PORT_MAX))
            txtRTPVideoPort.MaxLength = Len(CStr(PORT_MAX))
            txtOutboundPort.MaxLength = Len(CStr(PORT_MAX))
            txtPassCode.MaxLength = 8
            colPort.MaxInputLength = Len(CStr(PORT_MAX))
            colServer.MaxInputLength = 64


            colPort.ToolTipText = "Port must be a number between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX)
            ' The tooltip on both the text box and its label shows the allowed range, built from
            ' the same constants that limit the length.
            txtKeepAlive.MaxLength = Len(CStr(SIP_KEEP_ALIVE_TIMER_MAX))
            MaxToolTip = CStr(SIP_KEEP_ALIVE_TIMER_MIN) & " to " & CStr(SIP_KEEP_ALIVE_TIMER_MAX) & " seconds"
            ToolTip1.SetToolTip(txtKeepAlive, MaxToolTip)
            ToolTip1.SetToolTip(lblKeepAlive, MaxToolTip)
            txtOptionsTimer.MaxLength = Len(CStr(SIP_OPTIONS_TIMER_MAX))
            MaxToolTip = CStr(SIP_OPTIONS_TIMER_MIN) & " to " & CStr(SIP_OPTIONS_TIMER_MAX) & " seconds"
            ToolTip1.SetToolTip(txtOptionsTimer, MaxToolTip)
            ToolTip1.SetToolTip(lblOptionsTimer, MaxToolTip)

            '...other fields...
            cboPlayCount.Items.Clear()
            ' The play count offers 1 to 4, and the first entry, 1, is selected.
            For Idx = 1 To 4
                cboPlayCount.Items.Add(Idx)
            Next Idx
            cboPlayCount.SelectedIndex = 0
            cboAnnounce.Items.Clear()
            cboAnnounce.Items.Add(New clsItemForList(0, "Available"))
            cboAnnounce.Items.Add(New clsItemForList(1, "All (Receive busy if unavailable)"))
            cboAnnounce.Items.Add(New clsItemForList(2, "All (Override if unavailable)"))
            cboAnnounce.SelectedIndex = 0

            MsgToolTip = "If defined, SIP Phone must enter this passcode to continue the session."
            ToolTip1.SetToolTip(lblPassCode, MsgToolTip)
            ToolTip1.SetToolTip(txtPassCode, MsgToolTip)

            MsgToolTip = "Indicates the key, if any, that is required to start a key sequence."
            ToolTip1.SetToolTip(lblStartKey, MsgToolTip)
            ToolTip1.SetToolTip(cboStartKey, MsgToolTip)

            MsgToolTip = "Once dialtone starts, duration to wait for first key in the sequence."
            ToolTip1.SetToolTip(lblFirstKeyTimeout, MsgToolTip)
            ToolTip1.SetToolTip(cboFirstKeyTimeout, MsgToolTip)

            MsgToolTip = "Once first sequence key is entered, duration allowed between key entries."
            ToolTip1.SetToolTip(lblInterKeyTimeout, MsgToolTip)
            ToolTip1.SetToolTip(cboInterKeyTimeout, MsgToolTip)

            MsgToolTip = "Specifies that a Relay is to be controlled."
            ToolTip1.SetToolTip(lblRelayKey, MsgToolTip)
            ToolTip1.SetToolTip(cboRelayKey, MsgToolTip)

            MsgToolTip = "Specified Relay will be Activated."
            ToolTip1.SetToolTip(lblRelayActivate, MsgToolTip)
            ToolTip1.SetToolTip(cboRelayActivate, MsgToolTip)

            MsgToolTip = "Specified Relay will be Deactivated."
            ToolTip1.SetToolTip(lblRelayDeactivate, MsgToolTip)
            ToolTip1.SetToolTip(cboRelayDeactivate, MsgToolTip)

            MsgToolTip = "Specifies that a Control Group (Input) is to be controlled."
            ToolTip1.SetToolTip(lblSwitchKey, MsgToolTip)
            ToolTip1.SetToolTip(cboSwitchKey, MsgToolTip)

            MsgToolTip = "Specified Control Group (Input) will be Activated."
            ToolTip1.SetToolTip(lblSwitchActivate, MsgToolTip)
            ToolTip1.SetToolTip(cboSwitchActivate, MsgToolTip)

            MsgToolTip = "Specified Control Group (Input) will be Deactivated."
            ToolTip1.SetToolTip(lblSwitchDeactivate, MsgToolTip)
            ToolTip1.SetToolTip(cboSwitchDeactivate, MsgToolTip)

        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)

        End Try
    End Function

    ''' <summary>
    ''' A Nothing record is replaced by a default record for the current channel and MAC, so every
    ''' field below always has a source. A value that can't be selected leaves its combo with no
    ''' selection instead of a stale one.
    ''' </summary>
    Private Function LoadControlFields(ByVal CtrlRec As dbSIPControl) As Boolean
        Try
            LoadControlFields = True
            'This is the current record #1 for the channel or a default
            If CtrlRec Is Nothing Then
                CtrlRec = New dbSIPControl
                InitDefaults(CtrlRec, m_ChannelNum)
                CtrlRec.MacNum = m_MacNum
            End If

            txtPassCode.Text = CtrlRec.PassCode

            ' The dial-code checkbox counts only when AllowTrunkDialCode permits it; otherwise it
            ' is treated as unchecked, which on the trunk channel restricts the start key to * or
            ' #.
            Dim ReqDialCode As Boolean = If(AllowTrunkDialCode(), chkReqDialCode.Checked, False)

            ' FillStartKey must run first, because the stored start key may exist only in one of
            ' its two item sets.
            If Not FillStartKey(ReqDialCode) Then LoadControlFields = False
            ' If the stored key isn't offered, for example a blank key on a trunk that forbids
            ' blank, the same channel default FillStartKey uses is tried next, then no selection.
            If Not SelectStrComboByValue(cboStartKey, CtrlRec.StartKey) Then
                'Defaults are a little odd here!
                Dim DefaultSel As String = ""
                If m_ChannelNum = SIP_TRUNK_CHANNEL And Not ReqDialCode Then DefaultSel = "#"
                If Not SelectStrComboByValue(cboStartKey, DefaultSel) Then
                    cboStartKey.SelectedIndex = -1
                End If
            End If


            ' The timeouts are matched by value through SelectComboValue, while the key and relay
            ' fields are matched as strings through SelectStrComboByValue.
            If Not SelectComboValue(cboFirstKeyTimeout, CtrlRec.FirstKeyTimeout) Then
                cboFirstKeyTimeout.SelectedIndex = -1
            End If
            If Not SelectComboValue(cboInterKeyTimeout, CtrlRec.InterKeyTimeout) Then
                cboInterKeyTimeout.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboRelayKey, CtrlRec.RelayKey) Then
                cboRelayKey.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboRelayActivate, CtrlRec.RelayActivate) Then
                cboRelayActivate.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboRelayDeactivate, CtrlRec.RelayDeactivate) Then
                cboRelayDeactivate.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboSwitchKey, CtrlRec.SwitchKey) Then
                cboSwitchKey.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboSwitchActivate, CtrlRec.SwitchActivate) Then
                cboSwitchActivate.SelectedIndex = -1
            End If
            If Not SelectStrComboByValue(cboSwitchDeactivate, CtrlRec.SwitchDeactivate) Then
                cboSwitchDeactivate.SelectedIndex = -1
            End If

        Catch ex As Exception
            LoadControlFields = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

#End Region

End Class
