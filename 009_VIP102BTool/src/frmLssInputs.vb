' Edits one LSS input resource: its description, an input mode picked from a fixed list, and an
' alarm zone that applies only to mode 2. The load handler marks the form as handling inputs,
' fills the controls, then calls LoadData. LoadResourceData copies the stored record for the
' current unit, accessory and resource into the controls. SaveData writes the controls back inside
' a transaction and flags the unit as needing an update. The m_IgnoreClicks flag keeps changes
' made by code from marking the form as changed, and SetupForMode shows the zone controls only
' when mode 2 is selected.
Option Strict On
Option Explicit On

Imports VoipDeviceInfo.LSSDevice
Imports VoipDataAccess.DataItemsLSS

Friend Class frmLssInputs
    Inherits frmLssResource

    Private Sub frmLssInputs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_ResourceType = LSSDeviceInfo.LSSResourceTypes.Input

            ' The combo must be filled before loading, because SelectComboByValue can only match a
            ' stored mode against items already in the list.
            SetupControls()

            LoadData(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboInputMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboInputMode.SelectedIndexChanged
        Try
            ' While code fills the controls, m_IgnoreClicks is set, so only a user's choice marks
            ' the form changed and refreshes the zone visibility.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetupForMode()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub nudAlarmZone_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudAlarmZone.ValueChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Protected Overrides Function LoadResourceData() As Boolean
        Dim dbInput As dbLSSInput = Nothing

        Try
            Dim RetVal As Boolean = True

            ' The controls are reset first, so a failed read or a hidden resource leaves no values
            ' behind from the previously shown resource.
            txtDesc.Text = vbNullString
            nudAlarmZone.Value = 1
            If (cboInputMode.Items.Count > 0) Then cboInputMode.SelectedIndex = 0

            If ValidResourceVisible() Then
                If Not dbAccess.LssInputs_GetItem(m_MacNum, m_CurrAccessory, m_CurrResource, dbInput) Then
                    RetVal = False
                Else
                    txtDesc.Text = dbInput.Description
                    ' If the stored mode is not in the list, the result is false, but the
                    ' description already loaded stays in place.
                    If Not SelectComboByValue(cboInputMode, dbInput.InputMode) Then RetVal = False

                    ' The zone is copied only for mode 2 and only within 1 to 9999, so a stored
                    ' zone of 0 leaves the default of 1 showing.
                    If (dbInput.InputMode = 2) AndAlso (dbInput.AlarmZone >= nudAlarmZone.Minimum) And (dbInput.AlarmZone <= nudAlarmZone.Maximum) Then nudAlarmZone.Value = dbInput.AlarmZone
                End If
            End If

            LoadResourceData = RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadResourceData = False

        Finally
            ' This runs in Finally so the zone controls match the selected mode even after an
            ' exception.
            SetupForMode()
        End Try
    End Function

    Public Overrides Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean = True
        Dim DBItem As dbLSSInput
        Dim InTrans As Boolean

        Try
            MsgShown = False
            ' With nothing changed, the method returns True without touching the database.
            If m_InfoChanged Then
                If Not ValidResourceVisible() Then
                    RetVal = False
                Else
                    Cursor = Cursors.WaitCursor

                    DBItem = New dbLSSInput
                    ' Defaults are applied first, and then the key fields and edited values
                    ' overwrite them.
                    modDefaultVIP.InitDefaults(DBItem)
                    DBItem.MacNum = m_MacNum
                    DBItem.AccessoryNum = m_CurrAccessory
                    DBItem.ResourceIndex = m_CurrResource

                    DBItem.Description = modUtility.FixStringForTool(txtDesc.Text)
                    If cboInputMode.SelectedItem Is Nothing Then
                        DBItem.InputMode = 0
                    Else
                        DBItem.InputMode = (DirectCast(cboInputMode.SelectedItem, clsItemForList)).ItemVal
                    End If
                    ' For any mode other than 2 the zone is saved as 0, so the value in the hidden
                    ' control is never stored.
                    If DBItem.InputMode = 2 Then DBItem.AlarmZone = CInt(nudAlarmZone.Value) Else DBItem.AlarmZone = 0

                    If Not dbAccess.Transaction_Begin Then
                        RetVal = False
                    Else
                        InTrans = True

                        ' Both writes share one transaction, so if either fails both are rolled
                        ' back and neither is kept.
                        If (RetVal) AndAlso (Not dbAccess.LssInputs_AddEdit(DBItem)) Then RetVal = False
                        If (RetVal) AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then RetVal = False
                        If Not RetVal Then
                            dbAccess.Transaction_Rollback()
                        Else
                            dbAccess.Transaction_Commit()
                            ' InTrans is cleared as soon as the commit succeeds, and the Catch
                            ' block passes this flag to Transaction_Rollback.
                            InTrans = False

                            DirectCast(frmMaine.DefInstance, frmMaine).SetUpdateRequired(True, m_MacNum)

                            ' The changed state is cleared only after a commit, so the form stays
                            ' dirty after a failed save.
                            SetChangedState(False)
                        End If
                    End If
                End If
            End If

            SaveData = RetVal

        Catch ex As Exception
            dbAccess.Transaction_Rollback(InTrans)

            Trace.WriteLine(ex.ToString)
            SaveData = False

        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    Private Function SetupControls() As Boolean
        Dim SaveIgnore As Boolean

        Try
            ' The caller's flag is saved and then restored in Finally, which keeps events raised
            ' while the controls are filled from marking the form changed.
            SaveIgnore = m_IgnoreClicks
            m_IgnoreClicks = True

            nudAlarmZone.Minimum = 1
            nudAlarmZone.Maximum = 9999
            nudAlarmZone.Value = 1

            cboInputMode.Items.Clear()
            ' Each item value from 0 to 4 is the InputMode that gets stored, and value 2 is the
            ' only mode that uses an alarm zone.
            cboInputMode.Items.Add(New clsItemForList(0, "Not Active"))
            cboInputMode.Items.Add(New clsItemForList(1, "General Purpose"))
            cboInputMode.Items.Add(New clsItemForList(2, "Fire Zone Alarm"))
            cboInputMode.Items.Add(New clsItemForList(3, "Trouble Contact"))
            cboInputMode.Items.Add(New clsItemForList(4, "General Evacuation"))
            cboInputMode.SelectedIndex = 0

            SetupControls = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupControls = False

        Finally
            m_IgnoreClicks = SaveIgnore
        End Try
    End Function

    Private Function SetupForMode() As Boolean
        Dim InputMode As Integer

        Try
            ' When nothing is selected, the mode is treated as 0, which hides the zone controls.
            If cboInputMode.SelectedItem Is Nothing Then
                InputMode = 0
            Else
                InputMode = (DirectCast(cboInputMode.SelectedItem, clsItemForList)).ItemVal
            End If

            If InputMode = 2 Then
                lblAlarmZone.Visible = True
                nudAlarmZone.Visible = True
            Else
                lblAlarmZone.Visible = False
                nudAlarmZone.Visible = False
            End If

            SetupForMode = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupForMode = False

        End Try
    End Function

End Class
