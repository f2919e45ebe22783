''' <summary>
''' Edits one LSS audio output resource on top of the shared resource-group form. On load it sets
''' the resource type, fills the codec list and volume range, then calls the base LoadData.
''' LoadResourceData resets the controls to defaults and then fills them from the database record
''' and the group settings. SaveData writes the record, any monitor clearing, group membership and
''' the box's update flag in one transaction. m_IgnoreClicks stops programmatic control changes from
''' marking the form as edited, and m_AllowMonitor controls both whether the monitor checkbox is
''' shown and whether its value is saved.
''' </summary>
Friend Class frmLssAudioOutputs
    Inherits VIP102BTool.frmLssResourceGroup

    ''' <summary>
    ''' Written only in the Finally of SetAllowMonitor, so every load recomputes it. It is True only
    ''' for accessory 0 whose device info has LSSMainAudioMonitor set; every other path leaves it
    ''' False.
    ''' </summary>
    Private m_AllowMonitor As Boolean = False

    Private Sub frmLssAudioOutputs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Set before anything loads, so that the load and the group membership delete in
            ' SaveData both work with the audio output type.
            m_ResourceType = VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSResourceTypes.AudioOutput

            ' Must run before LoadData, so the codec item exists and the -48..+28 volume range is
            ' in place before stored values are checked against it.
            SetupControls()
            LoadData(True, True)

    ',,''',,''',,''',,''',,''',,''',,''',,''',,''',,''',,''',
    ',,','Handle Errors.
    ',,',''',,''',,''',,''',,''',,''',,''',,''',,''',,''',,''
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub tbOutVol_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbOutVol.ValueChanged
        Try
            If Not m_IgnoreClicks Then
                ' Programmatic changes made while m_IgnoreClicks is set still refresh the label
                ' below, but they do not flag the form as changed.
                SetChangedState(True)
            End If

            Dim Val As Integer

            Val = tbOutVol.Value

            ' Positive values get an explicit sign; for example 5 shows "+5", -12 shows "-12" and
            ' 0 shows "0".
            If Val <= 0 Then
                lblOutVolValue.Text = Val

            Else
                lblOutVolValue.Text = "+" & Val

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Codec and monitor edits need no extra display work, so they only mark the form as changed.
    ''' </summary>
    Private Sub HandleInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCodecType.SelectedIndexChanged, chkMonitor.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Controls are reset before the lookup, so a failed or skipped read leaves a blank form rather
    ''' than the previous resource's values. Each step that fails only clears RetVal, and the steps
    ''' after it still run.
    ''' </summary>
    Protected Overrides Function LoadResourceData() As Boolean
        Dim Data As VoipDataAccess.DataItemsLSS.dbLSSAudioOutput = Nothing
        Dim RetVal As Boolean

        Try
            RetVal = True

            ' A failure here still lets loading continue; m_AllowMonitor is then False, so the
            ' checkbox is hidden.
            If SetAllowMonitor() = False Then
                RetVal = False
            End If
            chkMonitor.Visible = m_AllowMonitor

            txtDesc.Text = ""
            chkMonitor.Checked = False
            tbOutVol.Value = 0

            If cboCodecType.Items.Count > 0 Then
                cboCodecType.SelectedIndex = 0
            End If

            ClearAllGroups()

            If ValidResourceVisible() Then

                If dbAccess.LssAudioOutputs_GetItem(m_MacNum, m_CurrAccessory, m_CurrResource, Data) = False Then
                    RetVal = False
                Else

                    txtDesc.Text = Data.Description
                    If SelectComboByValue(Me.cboCodecType, Data.CodecType) = False Then
                        RetVal = False
                    End If
                    ' A stored volume outside the bar's range, for example 40, is ignored and the
                    ' bar keeps the 0 set above instead of raising an out-of-range error.
                    If Data.OutVol >= tbOutVol.Minimum And Data.OutVol <= tbOutVol.Maximum Then
                        tbOutVol.Value = Data.OutVol
                    End If
                    ' When monitoring is not allowed the box stays unchecked from the reset above,
                    ' whatever the record holds.
                    If m_AllowMonitor Then
                        chkMonitor.Checked = Data.Monitor
                    End If
                End If

                If LoadGroupSettings() = False Then
                    RetVal = False
                End If

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Group loading may set m_GroupsChanged, so it is cleared on every exit to make a
            ' fresh load count as unedited.
            m_GroupsChanged = False

        End Try

    End Function

    ''' <summary>
    ''' Returns True at once when nothing was edited. MsgShown is always False on return, because
    ''' this code shows no message.
    ''' </summary>
    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Data As VoipDataAccess.DataItemsLSS.dbLSSAudioOutput
        Dim TransStarted As Boolean
        Dim UpdateData As List(Of VoipDataAccess.DataItemsLSS.dbLSSGroupMemList) = Nothing
        Dim RetVal As Boolean

        Try
            RetVal = True
            MsgShown = False

            If m_InfoChanged = False Then Return True

            If ValidResourceVisible() = False Then Return False

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


            '---------------------------------
            ' BUILD A Add/Edit Logic Data Class
            '---------------------------------
            Data = New VoipDataAccess.DataItemsLSS.dbLSSAudioOutput
            InitDefaults(Data)
            Data.MacNum = m_MacNum
            Data.AccessoryNum = m_CurrAccessory
            Data.ResourceIndex = m_CurrResource
            Data.Description = FixStringForTool(txtDesc.Text)
            Data.OutVol = tbOutVol.Value
            ' A hidden checkbox can never save a monitor flag, because the value is forced to
            ' False when monitoring is not allowed.
            Data.Monitor = IIf(m_AllowMonitor, chkMonitor.Checked, False)
            ' With no selection, CodecType keeps whatever InitDefaults gave it.
            If Not (cboCodecType.SelectedItem Is Nothing) Then
                Data.CodecType = CType(cboCodecType.SelectedItem, clsItemForList).ItemVal
            End If

            '----------------------------------------------------------------
            '--- If data has changed and we need to Update Groups then 
            '--- Transfer all the user Interface data into the
            '--- UpdateData structure (List of User Interface structures).
            '----------------------------------------------------------------
            If GetGroupsIfChanged(UpdateData) = False Then
                ' A failure here skips the whole transaction block, so nothing is written.
                RetVal = False
            End If

            '-------------------------------
            '--- The Basic Information Updating routine can also update
            '--- all the groups so do them both in the same transaction.
            '------------------------------------------------------------
            If RetVal = True Then
                ' Nothing has been written yet, so returning here needs no rollback.
                If dbAccess.Transaction_Begin = False Then
                    Return False    'Just return that the update failed   
                End If

                ' The Catch passes this flag to the rollback. It is cleared after the commit, so
                ' an exception raised while refreshing the main form does not try to undo a
                ' committed save.
                TransStarted = True 'Local Flag to Keep track of the beginning and ending
                'point of the transaction.
                '-----------------------------
                'BEGIN THE TRANSACTION
                '-----------------------------
                'NOTE: Ver 104_70 - Only one Audio Input, Audio Output and Tone Generator can be marked as the 
                '                   local speaker monitor at a time for a given accessory number. This might need
                '                   to be moved to the individual sproc.

                '------------------------------------------------------------------------
                '--- Clear any existing local monitor setting for this accessory number.
                '------------------------------------------------------------------------
                If RetVal = True And _
                   m_AllowMonitor = True Then   'If monitoring is not allowed then don't change the state.
                    ' The clear runs only when this output is being marked, and it runs before
                    ' AddEdit. This order lets the new record's monitor flag be written after the
                    ' accessory's existing flags are cleared.
                    If Data.Monitor = True Then
                        If dbAccess.LssAudioOutputs_ClearMonitors(m_MacNum, m_CurrAccessory) = False Then
                            RetVal = False
                        End If
                    End If
                End If

                If RetVal = True Then
                    If dbAccess.LssAudioOutputs_AddEdit(Data) = False Then
                        RetVal = False
                    End If
                End If

                If RetVal = True And _
                   m_GroupsChanged = True Then
                    ' Membership is replaced rather than merged. Old rows for this MAC, accessory,
                    ' type and resource are deleted, then the rows gathered in UpdateData are
                    ' added.
                    If dbAccess.LssGroupMemList_Delete(m_MacNum, _
                                           m_CurrAccessory, CInt(m_ResourceType), _
                                           m_CurrResource) = False Then
                        RetVal = False
                    End If
                End If

                If RetVal = True And _
                   m_GroupsChanged = True Then


                    If dbAccess.LssGroupMemList_Add(UpdateData) = False Then
                        RetVal = False

                    End If
                End If

                If RetVal = True Then
                    ' Flagging the box inside the same transaction keeps the flag consistent with
                    ' the data changes it reports.
                    If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                        RetVal = False
                    End If
                End If

                ' Any failed step undoes every earlier one, including a monitor clear that already
                ' succeeded.
                If RetVal = False Then
                    dbAccess.Transaction_Rollback()
                Else
                    dbAccess.Transaction_Commit()
                    TransStarted = False

                    '------------------------------------------
                    ' The Database was changed so now we must 
                    ' update the transfer buttons
                    '------------------------------------------
                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                    ' Only a committed save clears the edit state; after a rollback the form stays
                    ' dirty so the user can try again.
                    SetChangedState(False)
                    m_GroupsChanged = False
                End If
            End If

            Return RetVal

        Catch ex As Exception
            ' Rolls back only if the transaction was begun and not yet committed.
            dbAccess.Transaction_Rollback(TransStarted)
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Returns True with monitoring off when no valid resource is shown or the accessory is not 0.
    ''' It returns False only when the device type lookup gives a negative index or an exception
    ''' occurs.
    ''' </summary>
    Private Function SetAllowMonitor() As Boolean
        Dim AllowMonitor As Boolean
        Dim MemberIndex As Integer
        Dim RetVal As Boolean

        Try
            RetVal = True
            AllowMonitor = False

            If ValidResourceVisible() = False Then Return RetVal

            If m_CurrAccessory <> 0 Then
                Return RetVal
            Else    '--- Main Accessory, make sure it supports Audio Output Monitoring.
                ' A negative index means no device type was found; a non-negative index is used
                ' directly into DEVINFO.
                MemberIndex = dbAccess.Boxes_GetDeviceType(m_MacNum)

                If MemberIndex < 0 Then
                    RetVal = False
                ElseIf DEVINFO(MemberIndex).LSSMainAudioMonitor = True Then
                    AllowMonitor = True
                End If
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            m_AllowMonitor = AllowMonitor

        End Try
    End Function

    ''' <summary>
    ''' The caller's m_IgnoreClicks value is saved and restored rather than reset to False, so
    ''' setting the combo index and bar value here never marks the form as changed, even when a
    ''' caller has already suppressed clicks.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim IswChanged As Boolean


        Try

            IswChanged = m_IgnoreClicks
            m_IgnoreClicks = True

            PanelGroups.Visible = True

            cboCodecType.Items.Clear()
            cboCodecType.Items.Add(New clsItemForList(0, "G.711"))
            cboCodecType.SelectedIndex = 0

            ' The bar's range runs from -48 to +28 and starts at 0. LoadResourceData checks stored
            ' volumes against these bounds.
            tbOutVol.Minimum = -48
            tbOutVol.Maximum = +28
            tbOutVol.Value = 0
            lblOutVolValue.Text = "0"


            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            m_IgnoreClicks = IswChanged

        End Try
    End Function


End Class
