' A settings form for one audio input resource of a device. It fills the input-type and codec
' lists and sets the volume slider range, then loads the stored record into the controls. After
' any load, or any user change of type or man-page option, it shows or hides the dependent
' controls for the chosen type. When changes are flagged, it writes the record and the device's
' update-required flag in one database transaction. The m_IgnoreClicks flag separates changes the
' code makes itself from user edits, so only user edits mark the form as changed.
Imports VoipDataAccess

Friend Class frmLssAudioInputs
    Inherits VIP102BTool.frmLssResource

    Private Sub frmLssAudioInputs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The resource type must be set before LoadData runs, so the inherited loading code
            ' knows which kind of resource it is reading.
            Me.m_ResourceType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSResourceTypes.AudioInput
            Call SetupControls()
            Call LoadData(True, True)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the type can show or hide codec, volume, VOX and man-page controls, so the layout
    ''' is rebuilt as well as the form being marked changed.
    ''' </summary>
    Private Sub cboInputType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInputType.SelectedIndexChanged
        Try
            ' While m_IgnoreClicks is set, the change comes from code, such as filling a list or
            ' loading a record. In that case LoadResourceData's Finally block updates the layout
            ' instead.
            If (Not (m_IgnoreClicks)) Then
                Call SetChangedState(True)
                Call SetupForSelectedValues()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turning man page on or off changes whether the anti-feedback box is enabled, so the layout
    ''' is refreshed.
    ''' </summary>
    Private Sub chkIsManPage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIsManPage.CheckedChanged
        Try
            If (Not (m_IgnoreClicks)) Then
                Call SetChangedState(True)
                Call SetupForSelectedValues()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub tbInVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInVol.ValueChanged
        Try
            If (Not (m_IgnoreClicks)) Then
                Call SetChangedState(True)
            End If
            ' The label is updated even while clicks are ignored, so values set while loading
            ' still show. For example, -12 shows as "-12", 0 as "0" and 5 as "+5".
            Dim CurrValue As Integer = Me.tbInVol.Value
            If (CurrValue <= 0) Then
                Me.lblInVolValue.Text = CurrValue
            Else
                Me.lblInVolValue.Text = "+" + CStr(CurrValue)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' These controls affect no other control's visibility, so they only mark the form as changed.
    ''' </summary>
    Private Sub HandleInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCodecType.SelectedIndexChanged, chkVOX.CheckedChanged, chkAntiFeedback.CheckedChanged
        Try
            If (Not (m_IgnoreClicks)) Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only Emergency and NonEmergency count as microphone inputs. Inactive and BGM return False,
    ''' and an exception also gives False.
    ''' </summary>
    Private Function HasMicInput(ByVal InputType As Integer) As Boolean
        Try
            Dim RetVal As Boolean = False
            If (InputType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Emergency Or _
                    InputType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.NonEmergency) Then
                RetVal = True
            End If
            HasMicInput = RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            HasMicInput = False
        End Try
    End Function

    Protected Overrides Function LoadResourceData() As Boolean
        Dim LssAudioInputInfo As DataItemsLSS.dbLSSAudioInput = Nothing

        Try
            Dim RetVal As Boolean = True

            ' Every control is reset to its default first. If there is no valid resource or the
            ' read fails, the form shows defaults instead of values left from an earlier resource.
            txtDesc.Text = ""
            Me.chkVOX.Checked = False
            Me.chkIsManPage.Checked = False
            Me.chkAntiFeedback.Checked = False
            Me.tbInVol.Value = 0

            If (Me.cboInputType.Items.Count > 0) Then
                Me.cboInputType.SelectedIndex = 0
            End If

            If (Me.cboCodecType.Items.Count > 0) Then
                Me.cboCodecType.SelectedIndex = 0
            End If

            If (ValidResourceVisible()) Then
                'get audio input info
                If (Not dbAccess.LssAudioInputs_GetItem(m_MacNum, m_CurrAccessory, m_CurrResource, LssAudioInputInfo)) Then
                    RetVal = False
                Else
                    txtDesc.Text = LssAudioInputInfo.Description
                    ' A stored type or codec that is not in its list makes the result False, but
                    ' the other fields are still loaded.
                    If (Not (SelectComboByValue(Me.cboInputType, LssAudioInputInfo.InputType))) Then
                        RetVal = False
                    End If

                    If (Not (SelectComboByValue(Me.cboCodecType, LssAudioInputInfo.CodecType))) Then
                        RetVal = False
                    End If

                    ' A stored volume outside the slider range (-48 to 28 from SetupControls) is
                    ' skipped and the slider stays at 0. This avoids the exception that setting an
                    ' out-of-range value would raise.
                    If (LssAudioInputInfo.InVol >= Me.tbInVol.Minimum And LssAudioInputInfo.InVol <= Me.tbInVol.Maximum) Then
                        Me.tbInVol.Value = LssAudioInputInfo.InVol
                    End If

                    Me.chkVOX.Checked = LssAudioInputInfo.Vox
                    ' Man page is read only for microphone inputs, and anti-feedback only when man
                    ' page is on. Otherwise both keep the unchecked state set above.
                    If (HasMicInput(LssAudioInputInfo.InputType)) Then
                        If (LssAudioInputInfo.IsManPage) Then
                            Me.chkIsManPage.Checked = True
                            Me.chkAntiFeedback.Checked = LssAudioInputInfo.AntiFeedback
                        End If
                    End If
                End If
            End If

            LoadResourceData = RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            LoadResourceData = False
        Finally
            ' Runs in Finally so the visible controls match the selected type even when loading
            ' fails or throws.
            SetupForSelectedValues()
        End Try
    End Function

    ''' <summary>
    ''' Returns True and does nothing when no change is flagged. MsgShown is always set to False
    ''' here, since this code shows no message.
    ''' </summary>
    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim bTransStarted As Boolean = False

        Try
            Dim RetVal As Boolean = True
            MsgShown = False
            If (Me.m_InfoChanged) Then
                'save any changes
                If (Not (ValidResourceVisible())) Then
                    Return False
                End If

                Cursor = Windows.Forms.Cursors.WaitCursor

                Dim LssMonitorDataInfo As DataItemsLSS.dbLSSAudioInput = New DataItemsLSS.dbLSSAudioInput
                ' Fields not set below keep the values from InitDefaults. For an Inactive input,
                ' that covers volume, VOX, codec, man page and anti-feedback.
                InitDefaults(LssMonitorDataInfo)
                LssMonitorDataInfo.MacNum = m_MacNum
                LssMonitorDataInfo.AccessoryNum = m_CurrAccessory
                LssMonitorDataInfo.ResourceIndex = m_CurrResource
                LssMonitorDataInfo.Description = FixStringForTool(txtDesc.Text)
                'get data type
                If (cboInputType.SelectedItem Is Nothing) Then
                    LssMonitorDataInfo.InputType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Inactive
                Else
                    LssMonitorDataInfo.InputType = CType(cboInputType.SelectedItem, clsItemForList).ItemVal
                End If
                If (LssMonitorDataInfo.InputType <> VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Inactive) Then
                    LssMonitorDataInfo.InVol = Me.tbInVol.Value
                    LssMonitorDataInfo.Vox = Me.chkVOX.Checked
                    'get codec type
                    If (Not (Me.cboCodecType.SelectedItem Is Nothing)) Then
                        LssMonitorDataInfo.CodecType = CType(cboCodecType.SelectedItem, clsItemForList).ItemVal
                    End If
                    If (HasMicInput(LssMonitorDataInfo.InputType)) Then
                        'set is man page
                        If (Me.chkIsManPage.Checked) Then
                            LssMonitorDataInfo.IsManPage = True
                            LssMonitorDataInfo.AntiFeedback = Me.chkAntiFeedback.Checked
                        Else
                            LssMonitorDataInfo.IsManPage = False
                            LssMonitorDataInfo.AntiFeedback = False
                        End If
                    End If
                End If

                ' The audio input record and the device's update-required flag are written in one
                ' transaction, so either both are saved or neither is.
                If (Not (dbAccess.Transaction_Begin())) Then
                    Return False
                End If

                bTransStarted = True

                If (RetVal) Then
                    If (Not (dbAccess.LssAudioInputs_AddEdit(LssMonitorDataInfo))) Then
                        RetVal = False
                    End If
                End If

                If (RetVal) Then
                    If (Not (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum))) Then
                        RetVal = False
                    End If
                End If

                If (Not (RetVal)) Then
                    ' On failure the form keeps its changed state, so the user can try again.
                    dbAccess.Transaction_Rollback()
                Else
                    dbAccess.Transaction_Commit()
                    ' Cleared after commit so the Catch block does not try to roll back a
                    ' committed transaction.
                    bTransStarted = False
                    ' After the commit, the main form is told the device needs updating and the
                    ' changed flag is cleared.
                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    SetChangedState(False)
                End If

            End If

            SaveData = RetVal
        Catch ex As Exception
            ' bTransStarted tells the rollback whether a transaction was begun before the
            ' exception.
            dbAccess.Transaction_Rollback(bTransStarted)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            ' Also runs on the early Return paths, so the wait cursor never stays on.
            Cursor = Windows.Forms.Cursors.Default
        End Try
    End Function

    Private Function SetupControls() As Boolean
        Dim LastIgnoreClicks As Boolean
        Try
            ' The earlier value is saved and restored rather than forced to False, so this works
            ' when a caller has already set the flag. Filling the lists raises change events that
            ' would otherwise mark the form as changed.
            LastIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            cboInputType.Items.Clear()
            cboInputType.Items.Add(New clsItemForList(VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Inactive, "Not Active"))
            cboInputType.Items.Add(New clsItemForList(VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.BGM, "Background Music"))
            cboInputType.Items.Add(New clsItemForList(VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.NonEmergency, "Non-Emergency Audio Input"))
            cboInputType.Items.Add(New clsItemForList(VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Emergency, "Emergency Audio Input"))
            cboInputType.SelectedIndex = 0

            cboCodecType.Items.Clear()
            cboCodecType.Items.Add(New clsItemForList(VoipDeviceInfo.DeviceEnums.Codecs.G711, "G.711"))
            ' G.711 is the only codec offered, so the codec list always has exactly one item after
            ' setup.
            cboCodecType.SelectedIndex = 0

            ' The range is set before the value. The label is set directly because the
            ' ValueChanged event may not fire when the value is already 0.
            Me.tbInVol.Minimum = -48
            Me.tbInVol.Maximum = 28

            Me.tbInVol.Value = 0
            Me.lblInVolValue.Text = "0"

            SetupControls = True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SetupControls = False
        Finally
            m_IgnoreClicks = LastIgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Inactive hides every setting. BGM shows codec, volume and VOX. Microphone inputs also show
    ''' man page and anti-feedback.
    ''' </summary>
    Private Function SetupForSelectedValues() As Boolean
        Try
            Dim InputType As Integer
            If (cboInputType.SelectedItem Is Nothing) Then
                InputType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Inactive
            Else
                InputType = CType(cboInputType.SelectedItem, clsItemForList).ItemVal
            End If
            If (InputType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSAudioInputTypes.Inactive) Then
                lblCodecType.Visible = False
                cboCodecType.Visible = False
                lblInVol.Visible = False
                lblInVolValue.Visible = False
                Me.tbInVol.Visible = False
                chkVOX.Visible = False
                chkIsManPage.Visible = False
                chkAntiFeedback.Visible = False
                chkAntiFeedback.Enabled = False
            Else
                lblCodecType.Visible = True
                cboCodecType.Visible = True
                lblInVol.Visible = True
                lblInVolValue.Visible = True
                Me.tbInVol.Visible = True
                chkVOX.Visible = True
                If (HasMicInput(InputType)) Then
                    chkIsManPage.Visible = True
                    chkAntiFeedback.Visible = True
                    ' Anti-feedback can only be edited when man page is checked, which matches the
                    ' rule SaveData and LoadResourceData use for storing it.
                    chkAntiFeedback.Enabled = chkIsManPage.Checked
                Else
                    chkIsManPage.Visible = False
                    chkAntiFeedback.Visible = False
                    chkAntiFeedback.Enabled = False
                End If
            End If
            SetupForSelectedValues = True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SetupForSelectedValues = False
        End Try
    End Function

End Class
