' Edits one zone annunciator resource of an LSS box. The mode combo decides which single setting
' applies: an audio group, a mimic key, the silence checkbox or a programmable operation. Only
' that setting's controls are shown. On load the form sets its resource type, fills the fixed
' combos and then loads data. The overridden FillDeviceLists adds the box's groups,
' LoadResourceData copies a stored record into the controls, and SaveData writes the controls back
' inside a transaction. m_IgnoreClicks is raised while code fills or reselects combos, so only
' user edits set the changed state that SaveData checks.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.LSSDevice
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataItemsLSS

Friend Class frmLssZoneAnnunciators
    'form used to show a typical LSS  form.  Just set the resourcetype and override the functions as necessary

#Region "Convenience Methods, Form events"

    ''' <summary>
    ''' SetupControls runs before LoadData so the mode, mimic and programmable combos already hold
    ''' their items when stored values are later selected into them; with empty combos those
    ''' selections would find no match.
    ''' </summary>
    Private Sub frmLssZoneAnnunciators_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_ResourceType = LSSDeviceInfo.LSSResourceTypes.ZoneAnnunciator
            SetupControls()
            LoadData(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' A mode change does two things: it flags the form as changed, and it reruns the show/hide
    ''' logic so the newly relevant control appears. While m_IgnoreClicks is set, as during the
    ''' combo fills, neither happens.
    ''' </summary>
    Private Sub HandleComboChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMode.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                SetChangedState(True)
                SetupForSelectedValues()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' These controls only hold the value for one mode, so an edit marks the form changed but
    ''' leaves visibility alone.
    ''' </summary>
    Private Sub HandleInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboGroup.SelectedIndexChanged, cboMimicKey.SelectedIndexChanged, chkSilence.CheckedChanged, cboProgMode.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

#Region "General"

    ''' <summary>
    ''' The result is True when there is no box number, which leaves only the "None" entry. Group
    ''' IDs are strings, so items use clsItemForStrList rather than clsItemForList. The Finally
    ''' block restores m_IgnoreClicks and ends the update. This runs even on the early Return False,
    ''' so a failed lookup cannot leave change tracking off or the combo frozen.
    ''' </summary>
    Protected Function FillAvailableGroups() As Boolean
        'fill combo box with groups available on this box
        Dim bSaveClicks As Boolean
        Dim newGroup As dbBox = Nothing
        Dim newGroupList As List(Of dbGroup) = Nothing
        Dim x As Integer

        Try
            FillAvailableGroups = True

            bSaveClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            cboGroup.BeginUpdate()
            cboGroup.Items.Clear()
            'add none option (this is used if the box is not valid, or if no group chosen for some reason)
            cboGroup.Items.Add(New clsItemForStrList("", "None"))
            cboGroup.SelectedIndex = 0
            ' With no box number there is nothing to look up, so the combo keeps only "None" and
            ' the result stays True.
            If Len(m_MacNum) > 0 Then
                If dbAccess.Groups_GetByBox(m_MacNum, newGroupList) = False Then
                    Return False
                End If

                ' The box record is read only when there are groups to filter, since it is needed
                ' just for the device type and software version.
                If newGroupList.Count > 0 Then
                    If dbAccess.Boxes_GetItem(newGroup, m_MacNum) = False Then
                        FillAvailableGroups = False
                    Else
                        'get the device info for this box's device type
                        Dim HasScopeFeature As Boolean
                        ' The condition reduces to "feature present or ScopeID is 0". For example,
                        ' on a box whose software lacks the feature, a group with ScopeID 2 is
                        ' skipped and one with ScopeID 0 is added.
                        HasScopeFeature = DEVINFO(newGroup.DevType).ScopeDefs.HasFeature(newGroup.SoftwareMajor, newGroup.SoftwareMinor, newGroup.SoftwareBuild)

                        For x = 0 To newGroupList.Count - 1
                            If HasScopeFeature Or (HasScopeFeature = False And newGroupList.Item(x).ScopeID = 0) Then
                                'if their box supports scope types, just add it no matter what
                                'otherwise, old style boxes, only add type 0 values (group)
                                cboGroup.Items.Add(New clsItemForStrList(newGroupList.Item(x).GroupID, newGroupList.Item(x).ToString))
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillAvailableGroups = False
        Finally
            'resume layout if necessary
            cboGroup.EndUpdate()
            m_IgnoreClicks = bSaveClicks
        End Try

    End Function

    ''' <summary>
    ''' Both fills always run; a failure in the base fill still lets the groups load, and either
    ''' failure makes the result False.
    ''' </summary>
    Protected Overrides Function FillDeviceLists() As Boolean

        Try
            FillDeviceLists = True
            If MyBase.FillDeviceLists() = False Then
                FillDeviceLists = False
            End If
            If FillAvailableGroups() = False Then
                FillDeviceLists = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Every control is reset to its first entry before reading, so a resource that is not valid or
    ''' visible shows defaults rather than the previous resource's values. Only the control matching
    ''' the stored mode is then set; the others keep index 0. The Finally block calls
    ''' SetupForSelectedValues so visibility follows the mode even after a failure or exception.
    ''' </summary>
    Protected Overrides Function LoadResourceData() As Boolean
        'load the resource data to the display controls
        Dim ZoneAnnun As dbZoneAnnunciator = Nothing

        Try

            LoadResourceData = True

            txtDesc.Text = ""
            chkSilence.Checked = False
            If cboMode.Items.Count > 0 Then
                cboMode.SelectedIndex = 0
            End If
            If cboGroup.Items.Count > 0 Then
                cboGroup.SelectedIndex = 0
            End If
            If cboMimicKey.Items.Count > 0 Then
                cboMimicKey.SelectedIndex = 0
            End If
            If cboProgMode.Items.Count > 0 Then
                cboProgMode.SelectedIndex = 0
            End If

            ' When no valid resource is visible the result stays True and the cleared controls are
            ' what the user sees.
            If ValidResourceVisible() = True Then

                If dbAccess.ZoneAnnunciators_GetItem(m_MacNum, m_CurrAccessory, m_CurrResource, ZoneAnnun) = False Then
                    Return False
                Else
                    txtDesc.Text = ZoneAnnun.Description
                    If SelectComboByValue(cboMode, ZoneAnnun.Mode) = False Then
                        LoadResourceData = False
                    End If
                    Select Case ZoneAnnun.Mode
                        Case LSSDeviceInfo.LSSZoneAnnunModes.AudioGroup
                            ' A stored group missing from cboGroup, for instance one filtered out
                            ' by the scope check, cannot be selected, so the result becomes False
                            ' and the "None" entry remains.
                            If SelectStrComboByValue(cboGroup, ZoneAnnun.GroupID) = False Then
                                LoadResourceData = False
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Mimic
                            If SelectComboByValue(cboMimicKey, ZoneAnnun.MimicKey) = False Then
                                LoadResourceData = False
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.ECSSilence
                            chkSilence.Checked = ZoneAnnun.SilenceAudibleOnly
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Programmable
                            If SelectComboByValue(cboProgMode, ZoneAnnun.ProgMode) = False Then
                                LoadResourceData = False
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Control
                            'nothing for system control
                    End Select
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            SetupForSelectedValues()
        End Try

    End Function

    ''' <summary>
    ''' Nothing is written when m_InfoChanged is False, and the result is then True. The record is
    ''' built fresh from InitDefaults instead of being read back. As a result, fields for modes
    ''' other than the selected one are saved at their defaults; for example, switching from Mimic
    ''' to AudioGroup stores the default MimicKey. Mode itself stays at its default if cboMode has
    ''' no selection.
    ''' </summary>
    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' save the resource data from the display controls
        ' this is called by LoadData if a previously changed item needs to be saved (get new data...)
        ' or directly by the main form if the box or item is changed or the form is closed

        Dim ZoneAnnun As dbZoneAnnunciator
        ' Set once the transaction has begun and cleared after commit; it is passed to the
        ' rollback in the Catch block.
        Dim bTransBegin As Boolean

        Try

            SaveData = True
            MsgShown = False

            If m_InfoChanged = True Then
                If ValidResourceVisible() = False Then
                    Return False
                Else

                    Me.Cursor = Cursors.WaitCursor

                    ZoneAnnun = New dbZoneAnnunciator
                    InitDefaults(ZoneAnnun)

                    ZoneAnnun.MacNum = m_MacNum
                    ZoneAnnun.AccessoryNum = m_CurrAccessory
                    ZoneAnnun.ResourceIndex = m_CurrResource
                    ZoneAnnun.Description = FixStringForTool(txtDesc.Text)
                    If cboMode.SelectedItem IsNot Nothing Then
                        ZoneAnnun.Mode = CType(cboMode.SelectedItem, clsItemForList).ItemVal
                    End If
                    Select Case ZoneAnnun.Mode
                        Case LSSDeviceInfo.LSSZoneAnnunModes.AudioGroup
                            If cboGroup.SelectedItem IsNot Nothing Then
                                ZoneAnnun.GroupID = CType(cboGroup.SelectedItem, clsItemForStrList).ItemVal
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Mimic
                            If cboMimicKey.SelectedItem IsNot Nothing Then
                                ZoneAnnun.MimicKey = CType(cboMimicKey.SelectedItem, clsItemForList).ItemVal
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.ECSSilence
                            ZoneAnnun.SilenceAudibleOnly = chkSilence.Checked
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Programmable
                            If cboProgMode.SelectedItem IsNot Nothing Then
                                ZoneAnnun.ProgMode = CType(cboProgMode.SelectedItem, clsItemForList).ItemVal
                            End If
                        Case LSSDeviceInfo.LSSZoneAnnunModes.Control
                            'nothing
                    End Select

                    ' The record write and the box's update-required flag share one transaction,
                    ' so both persist or both roll back. Only after commit is the main form told
                    ' the box needs updating and the changed state cleared, so a repeated save
                    ' writes nothing.
                    If SaveData = True Then
                        If dbAccess.Transaction_Begin = False Then
                            SaveData = False
                        Else
                            bTransBegin = True
                            If SaveData = True Then
                                If dbAccess.ZoneAnnunciators_AddEdit(ZoneAnnun) = False Then
                                    SaveData = False
                                End If
                            End If

                            If SaveData = True Then
                                If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                                    SaveData = False
                                End If
                            End If

                            If SaveData = False Then
                                dbAccess.Transaction_Rollback()
                            Else
                                dbAccess.Transaction_Commit()
                                bTransBegin = False
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                SetChangedState(False)
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            dbAccess.Transaction_Rollback(bTransBegin)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs on every exit path, including the early return for an invalid resource where
            ' the wait cursor was never set.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Function

#End Region

#Region "Device Specific"

    ''' <summary>
    ''' Each item pairs an enum value with display text. The first entry of each list is what
    ''' LoadResourceData resets to. cboGroup gets only "None" here; the real groups come from
    ''' FillAvailableGroups.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim bSaveClicks As Boolean

        Try
            bSaveClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            cboMode.Items.Clear()
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.None, "Not Active"))
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.AudioGroup, "Audio Group"))
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.Mimic, "Mimic Primary Button on Panel"))
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.ECSSilence, "NAC Silence"))
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.Programmable, "Programmable Button"))
            cboMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunModes.Control, "Take System Control"))
            cboMode.SelectedIndex = 0

            cboGroup.Items.Clear()
            cboGroup.Items.Add(New clsItemForStrList("", "None"))
            cboGroup.SelectedIndex = 0

            cboMimicKey.Items.Clear()
            cboMimicKey.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunMimicKeys.None, "None"))
            cboMimicKey.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunMimicKeys.AllCall, "All Call"))
            cboMimicKey.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunMimicKeys.TroubleAck, "Trouble Acknowledge"))
            cboMimicKey.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunMimicKeys.LampTest, "Lamp Test"))
            cboMimicKey.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunMimicKeys.CancelManualPage, "Cancel Manual Page"))
            cboMimicKey.SelectedIndex = 0

            cboProgMode.Items.Clear()
            cboProgMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunProgOps.None, "None"))
            cboProgMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunProgOps.Momentary, "Momentary Operation"))
            cboProgMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunProgOps.Toggle, "Toggle Operation"))
            cboProgMode.Items.Add(New clsItemForList(LSSDeviceInfo.LSSZoneAnnunProgOps.Launch, "Message Launch"))
            cboProgMode.SelectedIndex = 0

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = bSaveClicks
        End Try
    End Function

    ''' <summary>
    ''' None and Control have no extra control, so every per-mode control is
    ''' hidden for them.
    ''' </summary>
    Private Function SetupForSelectedValues() As Boolean
        'based on current selected value of cbomode, show/hide appropriate controls

        Dim bVisible As Boolean
        Dim CurrVal As Integer

        Try
            ' With no selection CurrVal is 0, and each control set below is shown only when 0
            ' equals its mode value.
            If cboMode.SelectedItem Is Nothing Then
                CurrVal = 0
            Else
                CurrVal = CType(cboMode.SelectedItem, clsItemForList).ItemVal
            End If

            ' At most one control set is visible at a time. For example, choosing Mimic shows
            ' lblMimicKey and cboMimicKey and hides the group, programmable and silence controls.
            bVisible = IIf(CurrVal = LSSDeviceInfo.LSSZoneAnnunModes.AudioGroup, True, False)
            lblGroup.Visible = bVisible
            cboGroup.Visible = bVisible

            bVisible = IIf(CurrVal = LSSDeviceInfo.LSSZoneAnnunModes.Mimic, True, False)
            lblMimicKey.Visible = bVisible
            cboMimicKey.Visible = bVisible

            bVisible = IIf(CurrVal = LSSDeviceInfo.LSSZoneAnnunModes.Programmable, True, False)
            lblProgMode.Visible = bVisible
            cboProgMode.Visible = bVisible

            bVisible = IIf(CurrVal = LSSDeviceInfo.LSSZoneAnnunModes.ECSSilence, True, False)
            chkSilence.Visible = bVisible

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
