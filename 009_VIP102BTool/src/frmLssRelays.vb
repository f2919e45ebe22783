' Edits one relay resource of an LSS device and stores it as a dbLSSRelay. On load it marks the
' resource type as relay, fills the mode combos, and then loads stored values through the
' overridden list and load methods. A relay is either independently controlled or controlled by an
' audio group. Independent relays have an activation scenario and one of three ways to switch off:
' track that scenario, use a separate deactivation scenario, or pulse for a set number of seconds.
' Control events flag the form as changed and re-run SetupForSelectedValues so the matching panel
' is shown, while m_IgnoreClicks suppresses this during programmatic fills. SaveData writes the
' relay, its group memberships and the box's update-required flag in one transaction.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataItemsLSS
Imports VoipDeviceInfo.LSSDevice

Friend Class frmLssRelays
    Inherits frmLssResourceGroup

#Region " Form Specific Code "

    Private Sub frmLssRelays_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The type is set before loading because SaveData passes m_ResourceType when deleting
            ' group memberships.
            m_ResourceType = LSSDeviceInfo.LSSResourceTypes.Relay

            ' This must run before LoadData, because LoadResourceData selects mode entries by
            ' value and needs the combos already populated.
            Call SetupControls()

            Call LoadData(True, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The two mode combos change which controls are relevant, so besides flagging a change they
    ''' recompute panel and control visibility.
    ''' </summary>
    Private Sub HandleComboChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRelayMode.SelectedIndexChanged, cboDeactivateMode.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)

                Call SetupForSelectedValues()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' These controls only change values inside the visible layout, so they just flag the form as
    ''' changed.
    ''' </summary>
    Private Sub HandleInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboActivateScenario.SelectedIndexChanged, cboDeactivateScenario.SelectedIndexChanged, nudPulse.ValueChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both scenario combos with "None" (value 0) first, then every scenario returned for
    ''' the box, and selects the entries matching ActivateID and DeactivateID. Example: scenarios 5
    ''' and 7 with ActivateID 7 give None, 5, 7 and select index 2. Unmatched IDs leave None
    ''' selected. Returns False if the fetch fails or throws, leaving only None in the lists.
    ''' </summary>
    Private Function FillAvailableScenarios(ByVal ActivateID As Integer, _
                                            ByVal DeactivateID As Integer) As Boolean
        Dim bStateOk As Boolean
        Dim CurrActivate As Integer
        Dim CurrDeactivate As Integer
        Dim sDesc As String
        Dim iLp As Integer
        Dim SessActScens As List(Of dbScenario) = Nothing
        Dim iScenID As Integer

        Try
            FillAvailableScenarios = True
            ' The caller's suppression state is saved here and restored in Finally, so a caller
            ' that already set m_IgnoreClicks keeps it after this returns.
            bStateOk = m_IgnoreClicks
            m_IgnoreClicks = True

            CurrActivate = 0
            CurrDeactivate = 0

            cboActivateScenario.BeginUpdate()
            cboActivateScenario.Items.Clear()
            cboActivateScenario.Items.Add(New clsItemForList(0, "None"))

            cboDeactivateScenario.BeginUpdate()
            cboDeactivateScenario.Items.Clear()
            cboDeactivateScenario.Items.Add(New clsItemForList(0, "None"))

            ' Without a MAC number no scenarios are fetched, and the combos offer only None.
            If Len(m_MacNum) > 0 Then
                If dbAccess.Scenarios_GetAllForBox(m_MacNum, False, True, SessActScens) = False Then
                    FillAvailableScenarios = False
                ElseIf SessActScens.Count > 0 Then
                    For iLp = 0 To SessActScens.Count - 1 Step 1
                        iScenID = SessActScens.Item(iLp).ScenarioID
                        sDesc = SessActScens.Item(iLp).ToString
                        cboActivateScenario.Items.Add(New clsItemForList(iScenID, sDesc))
                        cboDeactivateScenario.Items.Add(New clsItemForList(iScenID, sDesc))
                        ' After Add, Count - 1 is the index of the entry just appended, so it can
                        ' be selected later.
                        If iScenID = ActivateID Then CurrActivate = cboActivateScenario.Items.Count - 1
                        If iScenID = DeactivateID Then CurrDeactivate = cboDeactivateScenario.Items.Count - 1
                    Next iLp
                End If
            End If

            ' Setting SelectedIndex raises the change handlers, but m_IgnoreClicks is True here,
            ' so the form is not flagged as changed.
            cboActivateScenario.SelectedIndex = CurrActivate
            cboDeactivateScenario.SelectedIndex = CurrDeactivate
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillAvailableScenarios = False
        Finally
            cboActivateScenario.EndUpdate()
            cboDeactivateScenario.EndUpdate()

            m_IgnoreClicks = bStateOk
        End Try
    End Function

    ''' <summary>
    ''' Runs both fills even if the base fill fails, and returns False if either one failed. Passing
    ''' 0, 0 leaves None selected in both scenario combos.
    ''' </summary>
    Protected Overrides Function FillDeviceLists() As Boolean
        Try
            FillDeviceLists = True
            If MyBase.FillDeviceLists() = False Then FillDeviceLists = False
            If FillAvailableScenarios(0, 0) = False Then FillDeviceLists = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillDeviceLists = False
        End Try
    End Function

    ''' <summary>
    ''' Resets every control to its minimum or first entry before reading, so a resource that is not
    ''' valid or visible, or that fails to load, shows defaults and not values from the previous
    ''' resource.
    ''' </summary>
    Protected Overrides Function LoadResourceData() As Boolean
        Dim dbRelay As dbLSSRelay = Nothing
        Dim lMode As Integer

        Try
            LoadResourceData = True
            txtDesc.Text = ""
            nudPulse.Value = nudPulse.Minimum

            If cboRelayMode.Items.Count > 0 Then cboRelayMode.SelectedIndex = 0
            If cboActivateScenario.Items.Count > 0 Then cboActivateScenario.SelectedIndex = 0
            If cboDeactivateMode.Items.Count > 0 Then cboDeactivateMode.SelectedIndex = 0
            If cboDeactivateScenario.Items.Count > 0 Then cboDeactivateScenario.SelectedIndex = 0

            Call ClearAllGroups()
            If ValidResourceVisible() Then
                If dbAccess.LssRelays_GetItem(m_MacNum, m_CurrAccessory, _
                                                    m_CurrResource, _
                                                    dbRelay) = False Then

                    LoadResourceData = False
                Else
                    txtDesc.Text = dbRelay.Description
                    If SelectComboByValue(cboRelayMode, dbRelay.RelayMode) = False Then LoadResourceData = False
                    ' Decodes the stored fields into a deactivation mode. TrackScenario wins first
                    ' (mode 1), then a positive PulseSecs (mode 3), and otherwise a separate off
                    ' scenario (mode 2). Example: TrackScenario False and PulseSecs 5 give mode 3
                    ' with nudPulse set to 5.
                    Select Case dbRelay.RelayMode
                        Case 1  'Independently Controlled
                            lMode = 0
                            If SelectComboByValue(cboActivateScenario, dbRelay.ActivateScenarioID) = False Then LoadResourceData = False
                            If dbRelay.TrackScenario = True Then
                                lMode = 1
                            ElseIf dbRelay.PulseSecs > 0 Then
                                lMode = 3
                                ' A pulse value outside 1 to 254 still selects pulse mode, but
                                ' leaves nudPulse at its minimum.
                                If dbRelay.PulseSecs >= nudPulse.Minimum And dbRelay.PulseSecs <= nudPulse.Maximum Then nudPulse.Value = dbRelay.PulseSecs
                            Else
                                lMode = 2
                                If SelectComboByValue(cboDeactivateScenario, dbRelay.OffScenarioID) = False Then LoadResourceData = False
                            End If
                            If SelectComboByValue(cboDeactivateMode, lMode) = False Then LoadResourceData = False
                        Case 2  'Audio Group
                            If LoadGroupSettings() = False Then LoadResourceData = False
                    End Select
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadResourceData = False
        Finally
            ' Runs on every path so visibility matches whatever the combos now hold. Clearing
            ' m_GroupsChanged keeps the freshly loaded groups from counting as edits.
            Call SetupForSelectedValues()
            m_GroupsChanged = False
        End Try
    End Function

    ''' <summary>
    ''' Writes only when m_InfoChanged is set; an unchanged form returns True without touching the
    ''' database. MsgShown is always reset to False here. Fields that the chosen mode does not set
    ''' keep the values InitDefaults gave them, so only one deactivation field comes from the
    ''' controls.
    ''' </summary>
    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim bTransStarted As Boolean
        Dim dbRelay As dbLSSRelay
        Dim PulseVal As Integer
        Dim dbGroupList As List(Of dbLSSGroupMemList)

        Try
            SaveData = True

            MsgShown = False

            If m_InfoChanged = True Then
                If ValidResourceVisible() = False Then
                    SaveData = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    dbGroupList = New List(Of dbLSSGroupMemList)

                    dbRelay = New dbLSSRelay
                    Call InitDefaults(dbRelay)

                    dbRelay.MacNum = m_MacNum
                    dbRelay.AccessoryNum = m_CurrAccessory
                    dbRelay.ResourceIndex = m_CurrResource
                    dbRelay.Description = FixStringForTool(txtDesc.Text)
                    If Not cboRelayMode.SelectedItem Is Nothing Then dbRelay.RelayMode = CType(cboRelayMode.SelectedItem, clsItemForList).ItemVal

                    Select Case dbRelay.RelayMode
                        Case 2  'Audio Group
                            If GetGroupsIfChanged(dbGroupList) = False Then SaveData = False
                        Case 1  'Independently Controlled
                            If Not cboActivateScenario.SelectedItem Is Nothing Then dbRelay.ActivateScenarioID = CType(cboActivateScenario.SelectedItem, clsItemForList).ItemVal
                            If Not cboDeactivateMode.SelectedItem Is Nothing Then
                                PulseVal = CType(cboDeactivateMode.SelectedItem, clsItemForList).ItemVal
                            Else
                                ' With no deactivation entry selected, the value falls back to 1,
                                ' which sets TrackScenario.
                                PulseVal = 1
                            End If
                            Select Case PulseVal
                                Case 3  'Pulse
                                    dbRelay.PulseSecs = CInt(nudPulse.Value)
                                Case 2  'Scenario
                                    If Not cboDeactivateScenario.SelectedItem Is Nothing Then dbRelay.OffScenarioID = CType(cboDeactivateScenario.SelectedItem, clsItemForList).ItemVal
                                ' Value 1 and any unexpected value both end up as tracking the
                                ' activation scenario.
                                Case Else
                                    dbRelay.TrackScenario = True
                            End Select
                    End Select

                    If SaveData = True Then
                        If dbAccess.Transaction_Begin = False Then
                            SaveData = False
                        Else
                            bTransStarted = True

                            ' Each step re-checks SaveData, so the first failure skips the
                            ' remaining writes and leads to rollback.
                            If SaveData = True Then
                                If dbAccess.LssRelays_AddEdit(dbRelay) = False Then SaveData = False
                            End If

                            If SaveData = True Then
                                ' Old memberships are removed when the groups were edited or when
                                ' the relay is no longer in audio-group mode, so a relay switched
                                ' to mode 0 or 1 keeps none. Example: mode 1 with unedited groups
                                ' runs the delete and skips the add below.
                                If (m_GroupsChanged = True Or dbRelay.RelayMode <> 2) Then
                                    If dbAccess.LssGroupMemList_Delete(m_MacNum, m_CurrAccessory, m_ResourceType, m_CurrResource) = False Then SaveData = False
                                End If
                            End If

                            If SaveData = True Then
                                If m_GroupsChanged = True And dbRelay.RelayMode = 2 Then
                                    If dbAccess.LssGroupMemList_Add(dbGroupList) = False Then SaveData = False
                                End If
                            End If

                            If SaveData = True Then
                                ' The box flag is set inside the transaction, and the main form is
                                ' told only after commit succeeds.
                                If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then SaveData = False
                            End If

                            If SaveData = False Then
                                Call dbAccess.Transaction_Rollback()
                            Else
                                Call dbAccess.Transaction_Commit()
                                ' The flag is cleared after commit, so if the later UI calls
                                ' throw, the rollback call in Catch receives False.
                                bTransStarted = False

                                Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                Call SetChangedState(False)
                                m_GroupsChanged = False
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call dbAccess.Transaction_Rollback(bTransStarted)

            Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            ' The cursor is restored on every path, including the unchanged-form exit that never
            ' set the wait cursor.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' The item values here are the codes stored in RelayMode and decoded by LoadResourceData and
    ''' SaveData: mode 0 is not active, 1 is independent and 2 is audio group; deactivation 1 is
    ''' track, 2 is separate scenario and 3 is pulse. The pulse range of 1 to 254 also bounds the
    ''' values LoadResourceData accepts.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim bOk As Boolean

        Try
            bOk = m_IgnoreClicks
            m_IgnoreClicks = True

            nudPulse.Minimum = 1
            nudPulse.Maximum = 254
            nudPulse.Value = 1

            cboRelayMode.Items.Clear()
            cboRelayMode.Items.Add(New clsItemForList(0, "Not Active"))
            cboRelayMode.Items.Add(New clsItemForList(1, "Independently Controlled"))
            cboRelayMode.Items.Add(New clsItemForList(2, "Audio Group Controlled"))
            cboRelayMode.SelectedIndex = 0

            cboDeactivateMode.Items.Clear()
            cboDeactivateMode.Items.Add(New clsItemForList(1, "Track Activation Scenario"))
            cboDeactivateMode.Items.Add(New clsItemForList(2, "Separate Deactivation Scenario"))
            cboDeactivateMode.Items.Add(New clsItemForList(3, "Pulsed"))
            cboDeactivateMode.SelectedIndex = 0

            SetupControls = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupControls = False
        Finally
            m_IgnoreClicks = bOk
        End Try
    End Function

    ''' <summary>
    ''' Treats a missing selection as 0, so both panels hide when no relay mode is chosen.
    ''' Deactivation-scenario controls appear only for mode 1 with deactivation 2, and pulse
    ''' controls only for mode 1 with deactivation 3. Example: mode 2 shows only PanelGroups.
    ''' </summary>
    Private Function SetupForSelectedValues() As Boolean
        Dim lMode As Integer
        Dim lDeactivate As Integer

        Try
            If cboRelayMode.SelectedItem Is Nothing Then
                lMode = 0
            Else
                lMode = CType(cboRelayMode.SelectedItem, clsItemForList).ItemVal
            End If

            If cboDeactivateMode.SelectedItem Is Nothing Then
                lDeactivate = 0
            Else
                lDeactivate = CType(cboDeactivateMode.SelectedItem, clsItemForList).ItemVal
            End If

            If lMode = 1 Then   'Independently Controlled
                PanelGroups.Visible = False
                PanelIndependent.Visible = True

                lblDeactivateScenario.Visible = CType(IIf(lDeactivate = 2, True, False), Boolean)
                cboDeactivateScenario.Visible = CType(IIf(lDeactivate = 2, True, False), Boolean)
                cmdAddDeactivate.Visible = CType(IIf(lDeactivate = 2, True, False), Boolean)

                lblPulse.Visible = CType(IIf(lDeactivate = 3, True, False), Boolean)
                nudPulse.Visible = CType(IIf(lDeactivate = 3, True, False), Boolean)
            Else    'Audio group or not active
                ' Mode 0 hides both panels, while mode 2 shows only the group panel.
                PanelGroups.Visible = CType(IIf(lMode = 2, True, False), Boolean)
                PanelIndependent.Visible = False

                lblDeactivateScenario.Visible = False
                cboDeactivateScenario.Visible = False
                cmdAddDeactivate.Visible = False

                lblPulse.Visible = False
                nudPulse.Visible = False
            End If

            SetupForSelectedValues = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupForSelectedValues = False
        End Try
    End Function
#End Region

End Class
