' Handles the SIP settings form's buttons and its load, close and scaling events: it resets
' per-device state, saves or reloads edits, checks or clears every group, adds extensions through
' a child dialog, copies settings, restores defaults and deletes extensions. Most actions that
' open a dialog or touch the database first call ApplyChanges and stop if it returns False, so
' pending edits are saved before anything else runs. Deletions run inside dbAccess transactions,
' and the extensions list box changes only after a commit succeeds. When a delete fails,
' FillExtensions rebuilds the list from storage. Exceptions are written to Trace rather than
' shown, apart from the explicit data-error messages.
Imports System.ComponentModel
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VersFuncs
Imports VoipSearch
Imports VoipShell
Imports VoipDataAccess.DataTypes
Imports VoipDataAccess.DataItems

Partial Friend Class frmSIP

    Inherits System.Windows.Forms.Form

#Region "Editing Support"

    ''' <summary>
    ''' The base class is scaled first so the controls already have their new size. The factor is
    ''' then passed to m_Scaler and the button images are rebuilt, so the images follow the same
    ''' scaling as the controls.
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

#End Region

#Region "Extension Support"

    ''' <summary>
    ''' Shared, so the MAC and channel go into class-level fields that any instance of the form can
    ''' read. The values are stored as given, without checks.
    ''' </summary>
    Public Shared Sub SetLastChannel(ByVal Mac As String, ByVal Channel As Integer)

        Try
            m_LastMacNum = Mac
            m_LastChannel = Channel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Puts every capability flag and counter back to its "absent" value before LoadData(True)
    ''' fills them for the current device. Without this, values from an earlier device could survive
    ''' a reload. m_IgnoreClicks stays True for the whole load and is cleared in Finally, even when
    ''' loading throws.
    ''' </summary>
    Private Sub frmSIP_Load(sender As System.Object, _
                            e As System.EventArgs) Handles MyBase.Load

        Try
            m_IgnoreClicks = True
            ' -1 is the "not yet known" value for the device type here and for the missing busy
            ' index below.
            m_DevType = -1
            m_VersObj = DefaultVersion()
            m_FeatSet = Nothing
            m_LastPhoneNum = ""
            m_LastDesc = ""
            m_MaxStorePlay = 0
            m_NumSIPChannels = 0
            m_NumAudioChannels = 0
            m_MissingBusyIndex = -1
            m_HasSRTP = False
            m_HasAdvanced = False
            m_HasControl = False
            m_HasAskGroup = False
            m_HasBusyVals = False
            m_HasRegVals = False
            m_HasRegStatus = False
            m_HasVideo = False
            m_HasRingTimeout = False
            m_HasRecVol = False
            m_HasXmtVol = False
            m_HasOptTimers = False
            m_HasCtrlTimers = False
            m_HasRelayTone = False
            m_ShowRelayTone = False
            m_HasBackups = False
            m_HasAutoDest = False
            m_HasCallerID = False
            m_HasPreAnnBasic = False
            m_HasSecAutoDest = False
            m_TrunkMultiDest = False
            m_HasScope = False
            m_HasStrobeVals = False
            m_HasSIPTrunk = False
            m_UseSIPTrunk = False
            m_HasTransport = False
            m_HasVIPChannels = False
            m_HasTrunkDialCode = False
            m_HasNightRingBasic = False
            m_HasNightRingGroup = False
            m_HasNightRingForce = False
            m_HasNightRingTone = False
            m_HasNightRingOffset = False
            m_HasCallPriority = False
            m_HasMaxCalls = False
            m_SecureSourceActive = False
            m_LimitByMaxCall = False
            m_ControlListsFilled = False
            m_CurrTransport = CType(-1, SIPTransports)
            ' Saves the designer positions and widths of the panels and controls before LoadData
            ' runs, so later layout changes have a fixed baseline to work from.
            m_InitCmdTop = PanelButtons.Top
            m_InitMainTop = PanelMain.Top
            m_InitModeTop = PanelMode.Top
            m_InitRealmWidth = txtRealm.Width
            m_InitCallFwdLeft = cmdSIPForward.Left
            ' A new group tracker bound to lvGroups and an empty set of checked group keys are
            ' made on each load, so nothing carries over from a previous load.
            m_GroupsTracker = New clsListItemTracker(lvGroups)
            m_GroupsChecked = New HashSet(Of String)
            ' Clears the changed state, then sets colours, initialises controls and loads data.
            ' LoadData(True) runs last because it fills the controls set up by the calls before
            ' it.
            SetChangedState(False)
            InitControlColors()
            InitializeControls()
            LoadData(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try

    End Sub

    Private Sub frmSIP_FormClosed(sender As Object, _
                                  e As FormClosedEventArgs) Handles Me.FormClosed

        Try
            ClearEditControl()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Device key for this form. It is passed to every dialog and dbAccess call below, so it must
    ''' be set before the form loads.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(sender As Object, _
                               e As EventArgs) Handles cmdApply.Click

        Try
            ' This is the only caller here that passes True to ApplyChanges; the other handlers
            ' use its default argument.
            ApplyChanges(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdCancel_Click(sender As Object, _
                                e As EventArgs) Handles cmdCancel.Click

        Try
            ' Cancel discards unsaved edits by reloading the stored values. It passes False,
            ' unlike the True used on first load.
            LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdAll_Click(sender As Object, _
                             e As EventArgs) Handles cmdAll.Click

        Try
            SetAllGroups(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdNone_Click(sender As Object, _
                              e As EventArgs) Handles cmdNone.Click

        Try
            SetAllGroups(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Saves pending edits, then opens frmSIPExtension in AddExt mode. On OK, if more than one
    ''' record comes back, the whole list is refilled. If exactly one comes back, it is added to the
    ''' list and selected. If none come back, or the result is Nothing, the list is left alone.
    ''' Because of the Finally block, the count label and cursor are refreshed even when
    ''' ApplyChanges fails and the handler exits early.
    ''' </summary>
    Private Sub cmdAdd_Click(sender As Object, _
                             e As EventArgs) Handles cmdAdd.Click

        ' Records whether BeginUpdate was called, so EndUpdate in Finally is only called to match
        ' it.
        Dim inUpdate As Boolean = False

        Try

            If Not ApplyChanges() Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            Dim Dlg As New frmSIPExtension
            Dlg.MacNum = m_MacNum
            Dlg.EditMode = frmSIPExtension.EditModes.AddExt
            Dim result = Dlg.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then
                ' The wait cursor is set again after the modal dialog returns, for the list work
                ' that follows.
                Me.Cursor = Cursors.WaitCursor
                Dim NewExts As List(Of dbSIPExtension) = Dlg.ExtensionRecs

                If NewExts IsNot Nothing Then
                    If NewExts.Count > 1 Then
                        FillExtensions()
                    ElseIf NewExts.Count = 1 Then
                        With lbExtensions
                            .BeginUpdate()
                            inUpdate = True
                            ' Sorting is switched off so the new item goes to the end, where Count
                            ' - 1 can select it. Sorting is then switched back on to re-order the
                            ' list.
                            .Sorted = False
                            .SelectedItems.Clear()
                            .Items.Add(NewExts(0))
                            .SelectedIndex = .Items.Count - 1
                            .Sorted = True
                        End With
                    End If
                End If
            End If

            Dlg.Dispose()
            Dlg = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If anything goes wrong partway through, the list is rebuilt from storage so it does
            ' not show a half-applied state.
            FillExtensions()
        Finally
            If inUpdate Then lbExtensions.EndUpdate()
            SetNumExtensions()
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Works like single add, but in AddRange mode: every returned record is appended in one batch.
    ''' The first item is selected only if nothing was selected before, so an existing selection is
    ''' kept.
    ''' </summary>
    Private Sub cmdAddRange_Click(sender As Object, _
                                  e As EventArgs) Handles cmdAddRange.Click

        Dim inUpdate As Boolean = False

        Try

            If Not ApplyChanges() Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            Dim Dlg As New frmSIPExtension
            Dlg.MacNum = m_MacNum
            Dlg.EditMode = frmSIPExtension.EditModes.AddRange
            Dim result = Dlg.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                Dim NewExts As List(Of dbSIPExtension) = Dlg.ExtensionRecs

                If NewExts IsNot Nothing Then
                    If NewExts.Count > 0 Then
                        With lbExtensions
                            .BeginUpdate()
                            inUpdate = True
                            ' New items are appended with sorting off and sorted once when Sorted
                            ' is set back to True, instead of being placed one at a time.
                            .Sorted = False
                            For I = 0 To NewExts.Count - 1
                                .Items.Add(NewExts(I))
                            Next I
                            .Sorted = True
                            If .SelectedIndex < 0 Then
                                .SelectedIndex = 0
                            End If
                        End With
                    End If
                End If
            End If

            Dlg.Dispose()
            Dlg = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillExtensions()
        Finally
            If inUpdate Then lbExtensions.EndUpdate()
            SetNumExtensions()
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the copy dialog for the channel's main SIP settings, with the current channel number
    ''' as the item to copy from. Edits are saved first so the copy uses the stored values.
    ''' </summary>
    Private Sub cmdCopy_Click(sender As Object, _
                              e As EventArgs) Handles cmdCopy.Click

        Try

            If Not ApplyChanges() Then Exit Sub
            Me.Cursor = Cursors.WaitCursor

            Dim Dlg As New frmCopySettings
            Dlg.CopyType = frmCopySettings.CopyTypes.CopySIPMain
            Dlg.MacNum = m_MacNum
            Dlg.ItemNum = m_ChannelNum
            Dlg.ShowDialog()
            Dlg.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Copies the settings of one extension. The dialog opens only when exactly one extension is
    ''' selected; with none or several selected, ListIndex is -1 and nothing happens.
    ''' </summary>
    Private Sub cmdCopyExt_Click(sender As Object, _
                                 e As EventArgs) Handles cmdCopyExt.Click

        Try

            If Not ApplyChanges() Then Exit Sub
            Dim ListIndex As Integer

            If lbExtensions.SelectedItems.Count = 1 Then
                ListIndex = lbExtensions.SelectedIndex
            Else
                ListIndex = -1
            End If

            If ListIndex >= 0 Then
                Dim ExtInfo As dbSIPExtension = CType(lbExtensions.Items(ListIndex), dbSIPExtension)
                Me.Cursor = Cursors.WaitCursor

                Dim Dlg As New frmCopySettings
                Dlg.CopyType = frmCopySettings.CopyTypes.CopySIPExt
                Dlg.MacNum = m_MacNum
                ' The extension number, not the list position, identifies the source extension to
                ' the copy dialog.
                Dlg.ItemNum = ExtInfo.ExtensionNum
                Dlg.ShowDialog()
                Dlg.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation with No as the default button. It then fills the controls from freshly
    ''' initialised default records for the channel, the extension, control and strobe. Nothing is
    ''' written to the database here; the values stay pending until they are applied.
    ''' </summary>
    Private Sub cmdDefaults_Click(sender As Object, _
                                  e As EventArgs) Handles cmdDefaults.Click

        If MsgBox("Restore all SIP fields to the default values?", _
                  CType(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + _
                  MsgBoxStyle.Question, MsgBoxStyle), _
                  "Restore Defaults") <> MsgBoxResult.Yes Then Exit Sub

        Dim DiffServ As Integer
        Dim MakeChange As Boolean

        Try

            Dim ChnlInfo As New dbSIPChannel
            ' Each InitDefaults overload fills its record from the device type, the channel number
            ' or the version object, so the defaults match the current device.
            InitDefaults(ChnlInfo, m_DevType, m_ChannelNum)
            Dim ExtInfo As New dbSIPExtension
            InitDefaults(ExtInfo, m_DevType, m_VersObj)
            Dim CtrlInfo As New dbSIPControl
            InitDefaults(CtrlInfo, m_ChannelNum)
            Dim StrobeInfo As New dbStrobe

            ' When m_LimitByMaxCall is set, only the RTP alternate port is reset. Exit Try skips
            ' the rest and leaves MakeChange False, so the state refresh in Finally does not run.
            If m_LimitByMaxCall Then
                txtRTPAltPort.Text = ChnlInfo.RTPPort
                Exit Try
            End If

            MakeChange = True

            chkDNSSrv.Checked = ChnlInfo.DNSSrv
            chkRegister.Checked = ChnlInfo.RegisterProxy
            ClearServerRows(False)
            txtDesc.Text = ChnlInfo.Description
            txtUserName.Text = ChnlInfo.UserName
            txtSecret.Text = ChnlInfo.Secret
            txtRealm.Text = ChnlInfo.Realm
            txtOutboundProxy.Text = ChnlInfo.OutboundProxy
            txtKeepAlive.Text = ChnlInfo.KeepAliveTimer
            txtOptionsTimer.Text = ChnlInfo.OptionsTimer
            cboIdleTimeout.Text = ChnlInfo.IdleTimeout
            cboCallTimer.Text = ChnlInfo.CallTimer
            SelectRingTimeout(ChnlInfo.RingTimeout)

            ' The visible port boxes show the default for the active transport, TLS or not. The
            ' other transport's default is kept in each box's Tag.
            If TlsTransportActive() Then
                txtOutboundPort.Text = ChnlInfo.OutboundPortTLS
                txtOutboundPort.Tag = ChnlInfo.OutboundPort
                txtSIPPort.Text = ChnlInfo.SIPPortTLS
                txtSIPPort.Tag = ChnlInfo.SIPPort
            Else
                txtOutboundPort.Text = ChnlInfo.OutboundPort
                txtOutboundPort.Tag = ChnlInfo.OutboundPortTLS
                txtSIPPort.Text = ChnlInfo.SIPPort
                txtSIPPort.Tag = ChnlInfo.SIPPortTLS
            End If

            tbSIPRecVol.Value = ChnlInfo.SIPRecVol
            tbSIPXmtVol.Value = ChnlInfo.SIPXmtVol
            txtRTPAudioPort.Text = ChnlInfo.RTPPort
            txtRTPVideoPort.Text = ChnlInfo.RTPVideoPort
            cboRTPVideoPayload.Text = ChnlInfo.RTPVideoPayload
            txtCIDNumber.Text = ChnlInfo.CIDNumber
            txtCIDName.Text = ChnlInfo.CIDName
            txtAutoDest.Text = ChnlInfo.AutoDestination
            txtSecAutoDest.Text = ChnlInfo.SecAutoDestination
            chkVOXSilence.Checked = ChnlInfo.VOXSilence
            chkReqDialCode.Checked = ChnlInfo.ReqDialCode
            chkValidateCert.Checked = ChnlInfo.ValidateCert
            chkSRTP.Checked = ChnlInfo.SRTP
            ' The relay tone is reset to the literal "#" entry rather than to a value from the
            ' channel record.
            SelectStrComboByValue(cboRelayTone, "#")
            SelectStrComboByValue(cboBusyMessage, ChnlInfo.BusyMessage)
            SelectEncryptMediaValue(ChnlInfo.EncryptMedia)

            ' The night-ring default goes to the station checkbox on devices with advanced
            ' features, and to the basic checkbox otherwise.
            If m_HasAdvanced Then
                chkNightRingStation.Checked = ExtInfo.NightRing
            Else
                chkNightRingBasic.Checked = ExtInfo.NightRing
            End If

            chkAskGroup.Checked = ExtInfo.AskGroup
            txtFwdBusy.Text = ExtInfo.FwdBusy
            ' The pre-announce default is written to both the advanced and the basic checkbox, so
            ' whichever one is shown is correct.
            chkPreAnnAdv.Checked = ExtInfo.PreAnnounce
            chkPreAnnBasic.Checked = ExtInfo.PreAnnounce
            chkStorePlay.Checked = ExtInfo.StorePlay
            SelectComboValue(cboPlayCount, ExtInfo.PlayCount)
            SelectComboValue(cboMaxCalls, ExtInfo.MaxCalls)
            SelectComboByValue(cboCallPriority, ExtInfo.CallPriority)
            SelectStrComboByValue(cboNightRingGroup, ExtInfo.NightRingGroup)
            SelectComboByValue(cboNightRingTone, ExtInfo.NightRingTone)
            tbNightRingOffset.Value = ExtInfo.NightRingOffset
            ' The announce combo is selected by the value AnnounceValue(True) returns from the
            ' default extension record.
            DiffServ = ExtInfo.AnnounceValue(True)
            SelectComboByValue(cboAnnounce, DiffServ)
            ' StrobeInfo is a new dbStrobe with no InitDefaults call, so these two fields take
            ' whatever values its constructor gives.
            chkSendAudio.Checked = StrobeInfo.SendAudio
            SelectStrComboByValue(cboStrobeGroup, StrobeInfo.StrobeGroup)

            ' Control fields are reset only on devices with control support.
            If m_HasControl Then LoadControlFields(CtrlInfo)

            ' Unchecks every group as part of the default state.
            SetAllGroups(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally

            ' The dependent enable and visibility states are recalculated whenever the full reset
            ' was started, even if an exception stopped it partway. This keeps the controls
            ' consistent with whatever values were set.
            If MakeChange Then
                SetGroupListState()
                SetNightRingBasicState()
                SetNightRingStationState()
                SetStorePlayState()
                SetAvailableServerOptions()
                SetEncryptMediaState()
                dgServers.ClearSelection()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected extensions. The whole batch runs inside a multi-transaction, and each
    ''' extension gets its own transaction. For each extension it removes audio groups, the
    ''' extension record and its trunk address-list entry, and it may reset the control timers and
    ''' mark the device for update. Only extensions whose commit succeeded are removed from the list
    ''' box. Any failure sets MultiErr, and a failure at batch level sets UpdateFailure, which leads
    ''' to a full refill.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, _
                                e As EventArgs) Handles cmdDelete.Click

        Dim ActiveCtrl As String = ""
        Dim ExtNum As Integer
        Dim WasDeleted As Boolean
        Dim NeedUpdate As Boolean
        Dim UpdateFailure As Boolean
        Dim MakeChange As Boolean
        Dim SingleExt As Boolean
        Dim MultiErr As Boolean
        Dim HaveMsg As Boolean
        Dim ErrSource = ""
        Dim AskMsg As String
        Dim Ndx As Integer
        Dim Response As Integer
        Dim CheckTrackers As Boolean
        Dim ExtTracker As String = ""
        Dim SelList As List(Of Integer)
        Dim Indices As List(Of Integer)
        Dim ModeList As List(Of String) = Nothing
        Dim TrackerDevCondList As List(Of String) = Nothing

        Try

            If Not ApplyChanges() Then Exit Sub
            ' The active control's name is saved so that focus can go back to the Delete button
            ' afterwards if it had focus.
            If Me.ActiveControl IsNot Nothing Then ActiveCtrl = Me.ActiveControl.Name.ToUpper

            If lbExtensions.SelectedItems.Count > 0 Then
                SelList = lbExtensions.SelectedIndices.Cast(Of Integer).ToList

                If SelList.Count = 1 Then
                    SingleExt = True
                    Ndx = SelList(0)
                    ' With a single selection, the prompt names the extension by its ExtensionID.
                    ExtTracker = CType(lbExtensions.Items(Ndx), dbSIPExtension).ExtensionID
                    AskMsg = "Delete the extension '" & ExtTracker & "' from this device?"
                    Response = MsgBox(AskMsg, _
                              CType(MsgBoxStyle.YesNo + _
                              MsgBoxStyle.Question, MsgBoxStyle), _
                              "Delete Extension")
                Else
                    AskMsg = "Delete the selected extensions from this device?"
                    Response = MsgBox(AskMsg, _
                              CType(MsgBoxStyle.YesNo + _
                              MsgBoxStyle.Question, MsgBoxStyle), _
                              "Delete Extensions")
                End If

                If Response = MsgBoxResult.Yes Then
                    MultiErr = False
                    ' CheckTrackers marks that BeginUpdate was called and the cursor changed, so
                    ' the outer Finally undoes exactly these steps.
                    CheckTrackers = True
                    UpdateFailure = False
                    TrackerDevCondList = Nothing
                    m_IgnoreClicks = True
                    lbExtensions.BeginUpdate()
                    Me.Cursor = Cursors.WaitCursor
                    Indices = New List(Of Integer)

                    ' If the batch transaction cannot start, nothing is deleted and only MultiErr
                    ' is set. The user is then told the delete failed.
                    If Not dbAccess.Transaction_MultiBegin Then
                        MultiErr = True
                    Else

                        Try

                            For Each Ndx In SelList

                                Try
                                    ErrSource = ""
                                    WasDeleted = True
                                    HaveMsg = False
                                    ModeList = Nothing
                                    Dim ExtInfo As dbSIPExtension = CType(lbExtensions.Items(Ndx), dbSIPExtension)
                                    ExtNum = ExtInfo.ExtensionNum
                                    ExtTracker = ExtInfo.ExtensionID

                                    ' Each step runs only while WasDeleted is still True, so the
                                    ' first failure skips the remaining steps and leads to a
                                    ' rollback of this extension.
                                    If Not dbAccess.Transaction_Begin(ErrSource) Then
                                        WasDeleted = False
                                    Else

                                        If WasDeleted AndAlso
                                            Not dbAccess.SIPAudioGroups_DeleteExt(m_MacNum, m_ChannelNum, ExtNum, MakeChange) Then WasDeleted = False

                                        If WasDeleted AndAlso
                                            Not dbAccess.SIPExtensions_Delete(m_MacNum, m_ChannelNum, ExtNum) Then WasDeleted = False

                                        ' The timer reset is tried only on the last selected
                                        ' extension, and only if every earlier one committed. For
                                        ' example, with 3 selected and 2 already committed,
                                        ' Indices.Count + 1 = 3 = SelList.Count, so the reset runs
                                        ' if the channel now has 0 extensions left.
                                        If WasDeleted AndAlso Indices.Count + 1 = SelList.Count _
                                            AndAlso dbAccess.SIPExtensions_GetNumExtensions(m_MacNum, m_ChannelNum) = 0 _
                                            AndAlso Not dbAccess.SIPChannels_ResetCtrlTimers(m_MacNum, m_DevType, _
                                                                                             m_ChannelNum, MakeChange) Then WasDeleted = False

                                        ' The device's update flag is written inside the
                                        ' transaction only until the first successful commit sets
                                        ' NeedUpdate. After that the flag is already set for this
                                        ' MAC.
                                        If WasDeleted And Not NeedUpdate Then
                                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then WasDeleted = False
                                        End If

                                        If WasDeleted AndAlso
                                            Not dbAccess.SIPAddressList_Delete(m_MacNum, SIPAddressType.TrunkExt, m_ChannelNum, _
                                                                               ExtTracker, HaveMsg) Then WasDeleted = False

                                        ' HaveMsg is reset to False for each extension and passed
                                        ' to SIPAddressList_Delete. When it ends up True and no
                                        ' mode list has been captured yet, the device-condition
                                        ' update is marked once for the whole batch.
                                        If WasDeleted AndAlso HaveMsg And TrackerDevCondList Is Nothing AndAlso _
                                            Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.SIPAddressList, ModeList) Then WasDeleted = False

                                        If Not WasDeleted Then
                                            dbAccess.Transaction_Rollback()

                                        ElseIf Not dbAccess.Transaction_Commit Then
                                            WasDeleted = False
                                            UpdateFailure = True

                                        Else
                                            ErrSource = ""
                                            NeedUpdate = True
                                            Indices.Add(Ndx)
                                            ' The first committed ModeList is kept for the
                                            ' notification after the batch. Because
                                            ' TrackerDevCondList is no longer Nothing, later
                                            ' extensions skip the device-condition call.
                                            If HaveMsg And TrackerDevCondList Is Nothing AndAlso ModeList IsNot Nothing Then TrackerDevCondList = ModeList
                                        End If

                                    End If

                                Catch ex As Exception
                                    ' An exception rolls back only this extension's transaction,
                                    ' and the loop goes on with the next selected index.
                                    WasDeleted = False
                                    dbAccess.Transaction_Rollback(ErrSource)
                                    Trace.WriteLine(ex.ToString)

                                Finally

                                    If Not WasDeleted Then MultiErr = True
                                End Try

                            Next Ndx

                        Catch ex As Exception
                            MultiErr = True
                            UpdateFailure = True
                            Trace.WriteLine(ex.ToString)

                        Finally

                            ' If the batch transaction cannot end cleanly, UpdateFailure makes the
                            ' outer Finally rebuild the list instead of trusting the in-memory
                            ' removals.
                            If Not dbAccess.Transaction_MultiEnd Then
                                MultiErr = True
                                UpdateFailure = True

                            Else

                                If Not UpdateFailure Then
                                    ' UpdateFailure is set to True while items are removed. If
                                    ' RemoveAt throws, the flag stays True and the outer Finally
                                    ' refills the list from storage.
                                    UpdateFailure = True

                                    If Indices.Count > 0 Then

                                        ' Indices are removed from highest to lowest so earlier
                                        ' removals do not shift the ones still to come. For
                                        ' example, with committed indices 2 and 5, removing 5
                                        ' first leaves index 2 still pointing at the right item.
                                        For I = Indices.Count - 1 To 0 Step -1
                                            Ndx = Indices(I)
                                            lbExtensions.Items.RemoveAt(Ndx)
                                        Next I

                                    End If

                                    UpdateFailure = False
                                End If

                                ' Tells frmMaine.DefInstance about the update only if at least one
                                ' extension committed, and about the device-condition list only if
                                ' one was captured.
                                If NeedUpdate Then frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                If TrackerDevCondList IsNot Nothing Then _
                                    frmMaine.DefInstance.SetListUpdateRequired(True, TrackerDevCondList)

                                ' Selects the item now at the first removed position, or the last
                                ' item if that position is past the end. For example, removing
                                ' index 3 from 4 items leaves 3 items; since 3 >= 3, index 2 is
                                ' selected.
                                If lbExtensions.Items.Count > 0 AndAlso lbExtensions.SelectedItems.Count = 0 Then
                                    Ndx = SelList(0)

                                    If Ndx >= lbExtensions.Items.Count Then
                                        lbExtensions.SelectedIndex = lbExtensions.Items.Count - 1
                                    Else
                                        lbExtensions.SelectedIndex = Ndx
                                    End If

                                End If

                            End If

                        End Try

                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally

            If CheckTrackers Then
                lbExtensions.EndUpdate()

                ' On failure the list is refilled from storage; otherwise only the count display
                ' is updated.
                If UpdateFailure Then
                    FillExtensions()
                Else
                    SetNumExtensions()
                End If

                Me.Cursor = Cursors.Default
                m_IgnoreClicks = False
            End If

        End Try

        ' The error message and the focus change come after the list and cursor have been
        ' restored, so the message appears over a consistent form.
        Try

            If CheckTrackers And MultiErr Then

                If SingleExt Then
                    AskMsg = "The selected extension could not be removed at this time."
                Else
                    ' With several extensions selected, the same message is shown whether some or
                    ' none of them were removed.
                    AskMsg = "All selected extensions could not be removed at this time."
                End If

                MsgBox(AskMsg, MsgBoxStyle.Exclamation, "Data Error")
            End If

            If ActiveCtrl = cmdDelete.Name.ToUpper AndAlso cmdDelete.Enabled Then cmdDelete.Focus()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every extension on the channel in one transaction: audio groups, extensions,
    ''' control-timer reset, the device update flag and the trunk address-list entries. The list box
    ''' is cleared only after a successful commit.
    ''' </summary>
    Private Sub cmdDeleteAll_Click(sender As Object, _
                                   e As EventArgs) Handles cmdDeleteAll.Click

        Dim WasDeleted As Boolean
        Dim Response As Integer
        Dim UpdateFailure As Boolean
        Dim MakeChange As Boolean
        Dim DeactivateExtn As Boolean
        Dim ErrSource = ""
        Dim ModeList As List(Of String) = Nothing

        Try

            If Not ApplyChanges() Then Exit Sub

            If lbExtensions.Items.Count > 0 Then
                Response = MsgBox("Delete all the extensions from this device?", _
                                  MsgBoxStyle.YesNo + MsgBoxStyle.Question + _
                                  MsgBoxStyle.DefaultButton2, _
                                  "Delete All Extensions")

                If Response = MsgBoxResult.Yes Then
                    ' UpdateFailure starts as True once the user confirms. Any exit before a
                    ' successful commit, including an exception, therefore ends with the
                    ' data-error message.
                    UpdateFailure = True
                    WasDeleted = True
                    Me.Cursor = Cursors.WaitCursor

                    If Not dbAccess.Transaction_Begin(ErrSource) Then
                        WasDeleted = False
                    Else

                        If WasDeleted AndAlso
                            Not dbAccess.SIPAudioGroups_DeleteChnl(m_MacNum, m_ChannelNum, _
                                                                   MakeChange) Then WasDeleted = False

                        If WasDeleted AndAlso
                            Not dbAccess.SIPExtensions_DeleteChnl(m_MacNum, m_ChannelNum, MakeChange) Then WasDeleted = False

                        If WasDeleted AndAlso
                            Not dbAccess.SIPChannels_ResetCtrlTimers(m_MacNum, m_DevType, m_ChannelNum, MakeChange) Then _
                            WasDeleted = False

                        If WasDeleted AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then WasDeleted = False

                        If WasDeleted AndAlso
                            Not dbAccess.SIPAddressList_Delete(m_MacNum, SIPAddressType.TrunkExt, m_ChannelNum, DeactivateExtn) Then WasDeleted = False

                        If WasDeleted Then
                            ' DeactivateExtn is passed to SIPAddressList_Delete and read
                            ' afterwards. When it is True, the SIP address-list device condition
                            ' is also marked for update.
                            If DeactivateExtn Then
                                If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.SIPAddressList, ModeList) Then WasDeleted = False
                            End If
                        End If

                        If Not WasDeleted Then
                            dbAccess.Transaction_Rollback()
                        Else
                            ' A failed commit leaves UpdateFailure True and the list unchanged. A
                            ' successful commit clears the list and tells the main form about the
                            ' update.
                            UpdateFailure = Not dbAccess.Transaction_Commit

                            If Not UpdateFailure Then
                                lbExtensions.Items.Clear()
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                frmMaine.DefInstance.SetListUpdateRequired(True, ModeList)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Rolls back with the error source if any step throws. UpdateFailure stays True unless
            ' the commit had already succeeded.
            dbAccess.Transaction_Rollback(ErrSource)
            Trace.WriteLine(ex.ToString)

        Finally
            SetNumExtensions()
            Me.Cursor = Cursors.Default

            ' Response is 0 when the list was empty or ApplyChanges failed, so the error message
            ' appears only after a confirmed delete that did not commit.
            If Response = MsgBoxResult.Yes And UpdateFailure Then
                MsgBox("The extensions on this device could not be removed at this time.", _
                       MsgBoxStyle.Exclamation, "Data Error")
            End If

        End Try

    End Sub

End Class
