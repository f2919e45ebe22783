' Edits the settings of one NAC resource of an LSS box. It builds on the resource group form and
' overrides its device-list fill, record load and save. The selected control mode decides which
' panels are shown and which fields are loaded and saved: mode 1 uses activate and deactivate
' scenarios, and mode 2 uses audio group membership. Any mode other than 0 also uses the sync
' protocol, and protocol 0 adds the pattern and the audible and visual flags. The shared
' m_IgnoreClicks flag keeps programmatic combo changes from counting as user edits. SaveData
' writes the record, the group membership and the box update flag in a single database
' transaction.
Imports VoipDataAccess.DataItemsLSS
Imports VoipDeviceInfo.LSSDevice.LSSDeviceInfo
Imports VoipDeviceInfo

Friend Class frmLssNacs
    Inherits VIP102BTool.frmLssResourceGroup

    ''' <summary>
    ''' Sets m_ResourceType to NAC before SetupControls and LoadData, so anything that reads it
    ''' during the load already sees NAC. Errors are only traced, and the form stays open.
    ''' </summary>
    Private Sub frmLssNacs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_ResourceType = LSSResourceTypes.NAC
            SetupControls()
            LoadData(True, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' These three combos change the layout, so the handler marks the form changed and then re-runs
    ''' SetupForSelectedValues so the panels follow the new choice. It does nothing while
    ''' m_IgnoreClicks is set by a programmatic fill.
    ''' </summary>
    Private Sub HandleComboChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDeactivateMode.SelectedIndexChanged, cboControlMode.SelectedIndexChanged, cboSyncProtocol.SelectedIndexChanged
        Try
            If m_IgnoreClicks Then
                Exit Sub
            End If
            SetChangedState(True)
            SetupForSelectedValues()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' These controls change only data, not layout, so the handler just marks the form changed.
    ''' </summary>
    Private Sub HandleInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboActivateScenario.SelectedIndexChanged, cboDeactivateScenario.SelectedIndexChanged, cboPattern.SelectedIndexChanged, chkAudibleDevices.CheckedChanged, chkVisualDevices.CheckedChanged
        Try
            If m_IgnoreClicks Then
                Exit Sub
            End If
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both scenario combos from the scenarios of the current box, each list starting with
    ''' "None" (value 0), and selects the entries whose IDs match ActivateID and DeactivateID. For
    ''' example, scenarios 5 and 7 with ActivateID 7 give the list None, 5, 7 with index 2 selected.
    ''' An ID that is not found leaves "None" selected. A failed lookup returns False, but the lists
    ''' still hold "None".
    ''' </summary>
    Private Function FillAvailableScenarios(ByVal ActivateID As Integer, ByVal DeactivateID As Integer) As Boolean
        Dim Items As List(Of dbScenario) = Nothing
        Dim IgnoreClicks As Boolean
        Try
            Dim RetVal As Boolean = True
            ' The caller's flag is saved here and restored in Finally. Setting SelectedIndex below
            ' raises SelectedIndexChanged, and HandleInfoChanged would otherwise mark the form as
            ' changed. Restoring rather than clearing keeps an outer suppression in place.
            IgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            Dim ActivateIndex As Integer = 0
            Dim DeactivateIndex As Integer = 0

            cboActivateScenario.BeginUpdate()
            cboActivateScenario.Items.Clear()
            cboActivateScenario.Items.Add(New clsItemForList(0, "None"))

            cboDeactivateScenario.BeginUpdate()
            cboDeactivateScenario.Items.Clear()
            cboDeactivateScenario.Items.Add(New clsItemForList(0, "None"))

            ' With an empty m_MacNum no query is made, and both lists hold only "None".
            If Len(m_MacNum) > 0 Then
                If Not dbAccess.Scenarios_GetAllForBox(m_MacNum, False, True, Items) Then
                    RetVal = False
                Else
                    If Items.Count > 0 Then
                        Dim i As Integer
                        For i = 0 To Items.Count - 1
                            Dim NewID As Integer = Items(i).ScenarioID
                            Dim NewDesc As String = Items(i).ToString
                            cboActivateScenario.Items.Add(New clsItemForList(NewID, NewDesc))
                            cboDeactivateScenario.Items.Add(New clsItemForList(NewID, NewDesc))
                            ' If a scenario ID appeared twice, the later position would be the one
                            ' selected.
                            If NewID = ActivateID Then
                                ActivateIndex = cboActivateScenario.Items.Count - 1
                            End If
                            If NewID = DeactivateID Then
                                DeactivateIndex = cboDeactivateScenario.Items.Count - 1
                            End If
                        Next
                    End If
                End If
            End If
            cboActivateScenario.SelectedIndex = ActivateIndex
            cboDeactivateScenario.SelectedIndex = DeactivateIndex

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboActivateScenario.EndUpdate()
            cboDeactivateScenario.EndUpdate()
            m_IgnoreClicks = IgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Both fills always run, and a failure in either makes the result False. Passing 0, 0 leaves
    ''' both scenario combos on "None" until LoadResourceData selects the stored IDs.
    ''' </summary>
    Protected Overrides Function FillDeviceLists() As Boolean
        Try
            Dim RetVal As Boolean = True
            If Not MyBase.FillDeviceLists Then
                RetVal = False
            End If
            If Not FillAvailableScenarios(0, 0) Then
                RetVal = False
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only protocol 0 has a pattern and audible/visual settings. For every other protocol those
    ''' controls are hidden and their values are neither loaded nor saved.
    ''' </summary>
    Private Function HasSynchParams(ByVal SynchProtocol As Integer) As Boolean
        Try
            Select Case SynchProtocol
                Case 0
                    Return True
            End Select
            Return False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every mode except 0 uses a sync protocol, including mode 2 (group controlled).
    ''' </summary>
    Private Function HasSynchProtocol(ByVal ControlMode As Integer) As Boolean
        Try
            'If control mode is disabled but addressable the synch procotol will exist
            Select Case ControlMode
                Case 0 'Disabled, not addressable also
                    Return False
                Case Else
                    Return True
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every control is reset to its default before the record is read. This stops values from the
    ''' previously shown resource from lingering when no valid resource is visible or the mode skips
    ''' a field. Finally always re-applies the panel layout and clears m_GroupsChanged, even after
    ''' the early Returns inside the Select.
    ''' </summary>
    Protected Overrides Function LoadResourceData() As Boolean
        Dim Nac As dbNAC = Nothing
        Try
            Dim RetVal As Boolean = True
            'Load general defaults for settings that may not exist in data
            txtDesc.Text = ""
            chkAudibleDevices.Checked = True
            chkVisualDevices.Checked = True

            If cboControlMode.Items.Count > 0 Then
                cboControlMode.SelectedIndex = 0
            End If
            If cboActivateScenario.Items.Count > 0 Then
                cboActivateScenario.SelectedIndex = 0
            End If
            If cboDeactivateMode.Items.Count > 0 Then
                cboDeactivateMode.SelectedIndex = 0
            End If
            If cboDeactivateScenario.Items.Count > 0 Then
                cboDeactivateScenario.SelectedIndex = 0
            End If
            If cboSyncProtocol.Items.Count > 0 Then
                cboSyncProtocol.SelectedIndex = 0
            End If
            If cboPattern.Items.Count > 0 Then
                cboPattern.SelectedIndex = 0
            End If
            ClearAllGroups()

            ' When no valid resource is visible, the form keeps the defaults just set and returns
            ' True.
            If ValidResourceVisible() Then
                'Set dialog
                If Not dbAccess.NACS_GetItem(m_MacNum, m_CurrAccessory, m_CurrResource, Nac) Then
                    RetVal = False
                Else
                    txtDesc.Text = Nac.Description
                    If Not modUtility.SelectComboByValue(cboControlMode, Nac.ControlMode) Then
                        RetVal = False
                    End If
                    ' The nesting mirrors SaveData: fields the mode does not use are never read,
                    ' so their controls keep the defaults.
                    If HasSynchProtocol(Nac.ControlMode) Then
                        If Not SelectComboByValue(cboSyncProtocol, Nac.SyncProtocol) Then
                            RetVal = False
                        End If
                        If HasSynchParams(Nac.SyncProtocol) Then
                            If Not SelectComboByValue(cboPattern, Nac.Pattern) Then
                                RetVal = False
                            End If
                            chkAudibleDevices.Checked = Nac.AudibleDevices
                            chkVisualDevices.Checked = Nac.VisualDevices
                        End If
                    End If
                    ' Mode 2 loads group membership and returns. Mode 1 has an empty branch, so it
                    ' leaves the Select and goes on to the scenario fields below. Mode 0 and any
                    ' other value return with only the sync fields loaded.
                    Select Case Nac.ControlMode
                        Case 2
                            'Load groups
                            If Not LoadGroupSettings() Then
                                RetVal = False
                            End If
                            Return RetVal
                        Case 1
                        Case Else
                            Return RetVal
                    End Select
                    Dim Mode As Integer = 0
                    If Not SelectComboByValue(cboActivateScenario, Nac.ActivateScenarioID) Then
                        RetVal = False
                    End If
                    ' The record stores a TrackScenario flag rather than a deactivate mode. True
                    ' maps to mode 1, and False maps to mode 2 together with the stored off
                    ' scenario.
                    If Nac.TrackScenario Then
                        Mode = 1
                    Else
                        Mode = 2
                        If Not SelectComboByValue(cboDeactivateScenario, Nac.OffScenarioID) Then
                            RetVal = False

                        End If
                    End If
                    If Not SelectComboByValue(cboDeactivateMode, Mode) Then
                        RetVal = False
                    End If

                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            SetupForSelectedValues()
            m_GroupsChanged = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True at once when nothing has changed. Otherwise it builds a new dbNAC from the
    ''' controls, reading only the fields the chosen modes use, in the same nesting as
    ''' LoadResourceData. MsgShown is always set to False here.
    ''' </summary>
    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim InTran As Boolean
        Try
            Dim RetVal As Boolean = True
            MsgShown = False
            If Not m_InfoChanged Then
                Return RetVal
            End If
            'Validate current resource
            If Not ValidResourceVisible() Then
                RetVal = False
                Return RetVal
            End If
            Cursor = Cursors.WaitCursor

            Dim NacGroups As New List(Of dbLSSGroupMemList)
            Dim NewNac As New dbNAC
            Dim DeactivateMode As Integer
            ' InitDefaults supplies the fields that the chosen mode leaves unset, such as the
            ' scenario IDs outside mode 1.
            InitDefaults(NewNac)

            'Set new records
            NewNac.MacNum = m_MacNum
            NewNac.AccessoryNum = m_CurrAccessory
            NewNac.ResourceIndex = m_CurrResource
            NewNac.Description = FixStringForTool(txtDesc.Text)
            If cboControlMode.SelectedItem IsNot Nothing Then
                ' With no selection, ControlMode keeps its InitDefaults value, and that value then
                ' decides the remaining branches.
                NewNac.ControlMode = CType(cboControlMode.SelectedItem, clsItemForList).ItemVal
            End If
            If HasSynchProtocol(NewNac.ControlMode) Then
                If cboSyncProtocol.SelectedItem IsNot Nothing Then
                    NewNac.SyncProtocol = CType(cboSyncProtocol.SelectedItem, clsItemForList).ItemVal
                End If
                If HasSynchParams(NewNac.SyncProtocol) Then
                    If cboPattern.SelectedItem IsNot Nothing Then
                        NewNac.Pattern = CType(cboPattern.SelectedItem, clsItemForList).ItemVal
                    End If
                    NewNac.AudibleDevices = chkAudibleDevices.Checked
                    NewNac.VisualDevices = chkVisualDevices.Checked
                End If
            End If
            Select Case NewNac.ControlMode
                Case 2 'Audio Group
                    ' If group collection fails, RetVal becomes False and no transaction is
                    ' started, so nothing is written.
                    If Not GetGroupsIfChanged(NacGroups) Then
                        RetVal = False
                    End If
                Case 1 'Independent
                    If cboActivateScenario.SelectedItem IsNot Nothing Then
                        NewNac.ActivateScenarioID = CType(cboActivateScenario.SelectedItem, clsItemForList).ItemVal
                    End If
                    If cboDeactivateMode.SelectedItem IsNot Nothing Then
                        DeactivateMode = CType(cboDeactivateMode.SelectedItem, clsItemForList).ItemVal
                    Else
                        ' With no deactivate mode selected, the NAC is saved as tracking its
                        ' activate scenario, the same as mode 1.
                        DeactivateMode = 1
                    End If
                    Select Case DeactivateMode
                        Case 2 'select scenario
                            If cboDeactivateScenario.SelectedItem IsNot Nothing Then
                                NewNac.OffScenarioID = CType(cboDeactivateScenario.SelectedItem, clsItemForList).ItemVal
                            End If
                        Case Else 'track activate scenario
                            ' TrackScenario is set only in this branch. In the separate-scenario
                            ' case, TrackScenario and OffScenarioID come from the dialog and
                            ' InitDefaults.
                            NewNac.TrackScenario = True
                    End Select
            End Select

            ' All writes share one transaction, and the first failure skips the remaining steps
            ' and rolls everything back.
            If RetVal Then
                If Not dbAccess.Transaction_Begin() Then
                    RetVal = False
                Else
                    InTran = True
                    If RetVal Then
                        If Not dbAccess.NACS_AddEdit(NewNac) Then
                            RetVal = False
                        End If
                    End If
                    If (RetVal) Then
                        ' Existing group membership is removed when the groups were edited or when
                        ' the mode is no longer 2. Switching away from group control therefore
                        ' drops stale rows, while mode 2 with unedited groups leaves them
                        ' untouched.
                        If (m_GroupsChanged Or NewNac.ControlMode <> 2) Then
                            If Not dbAccess.LssGroupMemList_Delete(m_MacNum, m_CurrAccessory, m_ResourceType, m_CurrResource) Then
                                RetVal = False
                            End If
                        End If
                    End If
                    If (RetVal) Then
                        ' New rows are added only in mode 2 after an edit, following the delete
                        ' above so the list replaces the old one.
                        If (m_GroupsChanged And NewNac.ControlMode = 2) Then
                            If Not dbAccess.LssGroupMemList_Add(NacGroups) Then
                                RetVal = False
                            End If
                        End If
                    End If
                    If RetVal Then
                        ' Marks the box as needing an update in the database and, after the
                        ' commit, in the main form as well.
                        If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                            RetVal = False
                        End If
                    End If

                    ' The changed state and m_GroupsChanged are cleared only after a commit, so a
                    ' failed save keeps the edits marked for another attempt.
                    If Not RetVal Then
                        dbAccess.Transaction_Rollback()
                    Else
                        dbAccess.Transaction_Commit()
                        InTran = False
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        SetChangedState(False)
                        m_GroupsChanged = False
                    End If
                End If
            End If
            Return RetVal
        Catch ex As Exception
            ' InTran is True only between Begin and Commit, and it is passed to the rollback call.
            dbAccess.Transaction_Rollback(InTran)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Fills the fixed option lists. Records store the item values, not the list positions, and
    ''' loading looks them up with SelectComboByValue. The option value sets here are what the mode
    ''' checks in this form rely on. Clicks are suppressed so the initial selections do not mark the
    ''' form changed.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim IgnoreClicks As Boolean
        Try
            IgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            cboControlMode.Items.Clear()
            cboControlMode.Items.Add(New clsItemForList(0, "Not Active"))
            cboControlMode.Items.Add(New clsItemForList(1, "Independently Controlled"))
            cboControlMode.Items.Add(New clsItemForList(2, "Audio Group Controlled"))
            cboControlMode.SelectedIndex = 0

            cboDeactivateMode.Items.Clear()
            cboDeactivateMode.Items.Add(New clsItemForList(1, "Track Activation Scenario"))
            cboDeactivateMode.Items.Add(New clsItemForList(2, "Separate Deactivation Scenario"))
            cboDeactivateMode.SelectedIndex = 0

            cboSyncProtocol.Items.Clear()
            cboSyncProtocol.Items.Add(New clsItemForList(0, "Generic"))
            cboSyncProtocol.Items.Add(New clsItemForList(1, "System Sensor"))
            cboSyncProtocol.Items.Add(New clsItemForList(2, "Gentex"))
            cboSyncProtocol.Items.Add(New clsItemForList(3, "Wheelock"))
            cboSyncProtocol.Items.Add(New clsItemForList(4, "Potter"))
            cboSyncProtocol.SelectedIndex = 0

            cboPattern.Items.Clear()
            cboPattern.Items.Add(New clsItemForList(0, "Steady"))
            cboPattern.Items.Add(New clsItemForList(1, "March Time 60"))
            cboPattern.Items.Add(New clsItemForList(2, "March Time 120"))
            cboPattern.Items.Add(New clsItemForList(3, "Standard Temporal"))
            cboPattern.Items.Add(New clsItemForList(4, "California Temporal"))
            cboPattern.SelectedIndex = 0

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = IgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Reads the three layout combos, treating no selection as 0, and shows or hides panels from
    ''' them. For example, control mode 1 with deactivate mode 1 and sync protocol 3 shows the
    ''' independent panel without the deactivate scenario controls, and the sync panel without
    ''' pattern or device checkboxes. Mode 0 shows neither the groups panel nor the independent
    ''' panel, and hides the sync panel too.
    ''' </summary>
    Private Function SetupForSelectedValues() As Boolean
        Try
            Dim ControlMode As Integer
            Dim DeactivateMode As Integer
            Dim SyncProtocol As Integer
            If cboControlMode.SelectedItem Is Nothing Then
                ControlMode = 0
            Else
                ControlMode = CType(cboControlMode.SelectedItem, clsItemForList).ItemVal
            End If
            If cboDeactivateMode.SelectedItem Is Nothing Then
                DeactivateMode = 0
            Else
                DeactivateMode = CType(cboDeactivateMode.SelectedItem, clsItemForList).ItemVal
            End If
            If cboSyncProtocol.SelectedItem Is Nothing Then
                SyncProtocol = 0
            Else
                SyncProtocol = CType(cboSyncProtocol.SelectedItem, clsItemForList).ItemVal
            End If

            If ControlMode = 1 Then
                PanelGroups.Visible = False
                PanelIndependent.Visible = True
                ' The deactivate scenario label, combo and add button appear only for deactivate
                ' mode 2 (separate scenario).
                Dim IsVisible As Boolean = IIf(DeactivateMode = 2, True, False)
                lblDeactivateScenario.Visible = IsVisible
                cboDeactivateScenario.Visible = IsVisible
                cmdAddDeactivate.Visible = IsVisible
            Else
                PanelGroups.Visible = IIf(ControlMode = 2, True, False)
                PanelIndependent.Visible = False
                lblDeactivateScenario.Visible = False
                cboDeactivateScenario.Visible = False
                cmdAddDeactivate.Visible = False
            End If
            If HasSynchProtocol(ControlMode) Then
                PanelSync.Visible = True
                Dim IsVisible As Boolean = HasSynchParams(SyncProtocol)
                lblPattern.Visible = IsVisible
                cboPattern.Visible = IsVisible
                chkAudibleDevices.Visible = IsVisible
                chkVisualDevices.Visible = IsVisible
            Else
                PanelSync.Visible = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
End Class
