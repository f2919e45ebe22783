Friend Class frmStrobeMaster

    'Private Variables--------------------------------------------------------------------------------------

    'Class Constants
    Private ReadOnly NORM_COLOR As Color = Color.DarkGray
    Private ReadOnly CHECK_COLOR As Color = Color.Blue
    Private ReadOnly SOURCE_COLOR As Color = Color.Gray

    ''' <summary>
    ''' Set while the code itself changes Checked states, so ItemChecked does not re-run the
    ''' one-master rule. Each writer saves and restores the old value rather than clearing it, so
    ''' nested calls (Load into LoadData) keep it set until the outermost one finishes.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    'Public properties--------------------------------------------------------------------------------------

    ''' <summary>
    ''' The mac address of the current select device ( device to which changes are being made ).
    ''' </summary>
    Public Property SourceMac As String = ""

    ''' <summary>
    ''' Indicates if changes were made.
    ''' </summary>
    Public Property ChangesMade As Boolean = False

    'Event Listeners----------------------------------------------------------------------------------------

    ''' <summary>
    ''' Initialize.
    ''' </summary>
    Private Sub frmStrobeMaster_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        Try

            ' Do not process any item clicks until initialization is complete
            m_IgnoreClicks = True

            Me.Icon = My.Resources.BoxGray

            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Reset the change flag
            ChangesMade = False
            ' Runs even if LoadData throws, so the user can still check items after a failed load.
            m_IgnoreClicks = False
        End Try

    End Sub

    ''' <summary>
    ''' Cancel button clicked.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Try

            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' OK clicked.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click

        Try

            Dim MsgShown As Boolean = False

            If SaveData(MsgShown) Then
                Me.Close()
            Else
                If Not MsgShown Then
                    MsgBox("The Sync Master setting could not be saved at this time.",
                       MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' None button clicked. Clears all selections.
    ''' </summary>
    Private Sub cmdNone_Click(sender As Object, e As System.EventArgs) Handles cmdNone.Click
        Try

            ClearAllItems("")

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clear all other checked items.
    ''' </summary>
    Private Sub lv1_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked

        Try

            If Not m_IgnoreClicks Then

                ' Unchecking needs no clearing. Checking one item unchecks all others, so at most
                ' one stays checked through user clicks.
                If e.Item.Checked Then
                    ClearAllItems(e.Item.Name)
                End If

                SetItemForeColor(e.Item)

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Selection changed. Remove any and all items that may be selected. Simply an
    ''' aesthetic touch.
    ''' </summary>
    Private Sub lv1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lv1.SelectedIndexChanged
        Try

            ' Selection highlighting is cleared at once, so only the check boxes show state.
            lv1.SelectedItems.Clear()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Private Methods-----------------------------------------------------------------------------------------

    ''' <summary>
    ''' Clear all checked items - excluding one if necessary ( pass an item name ). Set
    ''' the foreground of all updated items.
    ''' </summary>
    ''' <param name="ExcludeItem">This item, if selected, will not be cleared.</param>
    Private Sub ClearAllItems(ExcludeItem As String)

        Dim SaveFlag As Boolean

        Try

            SaveFlag = m_IgnoreClicks
            m_IgnoreClicks = True

            lv1.BeginUpdate()

            For Each lv As ListViewItem In lv1.Items
                ' StrComp with CompareMethod.Text ignores case, so the excluded item is matched
                ' whatever the case of its name. With an empty ExcludeItem, every checked item
                ' with a non-empty name is cleared.
                If lv.Checked AndAlso StrComp(lv.Name, ExcludeItem, CompareMethod.Text) <> 0 Then
                    ' This raises ItemChecked again. m_IgnoreClicks is set above, so the handler
                    ' does not call back into this method.
                    lv.Checked = False
                    SetItemForeColor(lv)
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = SaveFlag
            lv1.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Load the listview with devices.
    ''' </summary>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function LoadData() As Boolean

        Dim SaveFlag As Boolean

        Try

            Dim bSuccess As Boolean = True
            SaveFlag = m_IgnoreClicks
            m_IgnoreClicks = True

            Dim Insert As Integer

            Dim Mac As String
            Dim DevType As Integer
            Dim DevVersion As Version
            Dim lvItem As ListViewItem

            Dim MasterSet As HashSet(Of String) = Nothing
            Dim boxList As List(Of VoipDataAccess.DataItems.dbBox) = Nothing
            Dim BoxCond As VoipDataAccess.DataSupport.BoxConditions

            Insert = 0

            lv1.BeginUpdate()
            lv1.Items.Clear()
            lv1.BackColor = Color.White
            lv1.ForeColor = NORM_COLOR

            'Get the set of all strobe masters
            BoxCond = New VoipDataAccess.DataSupport.BoxConditions()
            BoxCond.UseScanState = True
            BoxCond.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded
            BoxCond.DevCondition = VoipDeviceInfo.DeviceEnums.DevConditionTypes.HasStrobeProps

            ' Need to get the list of masters and the list of all Voip devices that are Good condition
            If Not dbAccess.Boxes_GetAll(boxList, BoxCond) Then
                bSuccess = False
            Else
                ' Get the set of current masters
                If Not dbAccess.Strobe_GetAllMasters(MasterSet) Then
                    bSuccess = False
                End If

                For Each box As VoipDataAccess.DataItems.dbBox In boxList

                    Mac = box.MacNum
                    DevType = box.DevType
                    DevVersion = box.GetVersion

                    ' Add the device if it lacks the advanced strobe feature
                    If Not DEVINFO(DevType).StrobeAdvanced.HasFeature(DevVersion) Then

                        lvItem = New ListViewItem(box.ToString)
                        lvItem.Name = Mac

                        ' Mark item as selected if it is a sync master
                        If MasterSet IsNot Nothing AndAlso MasterSet.Contains(Mac) Then
                            lvItem.Checked = True
                        End If

                        SetItemForeColor(lvItem)

                        ' Make source item bold
                        If Mac = SourceMac Then
                            ' Bold marks the source device even when it is not checked.
                            lvItem.Font = New Font(lv1.Font, FontStyle.Bold)
                        End If

                        ' Add checked items to top of listview
                        If lvItem.Checked Then
                            lv1.Items.Insert(Insert, lvItem)
                            Insert += 1
                        Else
                            lv1.Items.Add(lvItem)
                        End If

                    End If
                Next
            End If

            LoadData = bSuccess

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            lv1.EndUpdate()
            m_IgnoreClicks = SaveFlag
        End Try

    End Function

    ''' <summary>
    ''' Save changes to disk, if any.
    ''' </summary>
    ''' <returns>True if successful or nothing to change ( no item is selected ), false otherwise.</returns>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim bSuccess As Boolean
        Dim MasterMac As String
        Dim TransactionName As String = ""
        Dim iStrobeData As VoipDataAccess.DataItems.dbStrobe = Nothing
        Dim ChangedUnits As List(Of String) = Nothing

        Try

            bSuccess = True
            MsgShown = False
            ' Stays False unless the commit below succeeds, so every failure path makes the caller
            ' show its generic message unless MsgShown is set.
            SaveData = False

            'Check that one and only one item is selected
            If lv1.CheckedItems.Count <> 1 Then
                MsgShown = True
                bSuccess = False
                MsgBox("A single device must be selected as the Sync Master.",
                   MsgBoxStyle.Exclamation, "Invalid Data")
            Else

                Me.Cursor = Cursors.WaitCursor

                'Get the sync master name
                MasterMac = lv1.CheckedItems(0).Name

                ' Check for abnormal data
                If String.IsNullOrWhiteSpace(MasterMac) Then
                    bSuccess = False
                ElseIf Not dbAccess.Transaction_Begin(TransactionName) Then
                    bSuccess = False
                Else

                    'Kill the old master
                    If bSuccess Then
                        If Not dbAccess.Strobe_ClearSyncMaster(MasterMac, ChangedUnits) Then
                            bSuccess = False
                        Else
                            ' The list is always non-Nothing after this, so the Add below cannot
                            ' fail on a missing list.
                            If ChangedUnits Is Nothing Then
                                ChangedUnits = New List(Of String)()
                            End If
                        End If
                    End If

                    'Set the new master
                    If bSuccess Then

                        ' If the device has no strobe record yet, a new one is built for it keyed
                        ' by its MAC.
                        If Not dbAccess.Strobe_GetItem(MasterMac, iStrobeData) Then
                            iStrobeData = New VoipDataAccess.DataItems.dbStrobe()
                            iStrobeData.MacNum = MasterMac
                        End If

                        'If not already master, force update and add, otherwise do nothing
                        If Not iStrobeData.SyncMaster Then

                            ' Add this unit to the list of changed units
                            ChangedUnits.Add(MasterMac)

                            iStrobeData.SyncMaster = True

                            If bSuccess AndAlso Not dbAccess.Strobe_AddEdit(iStrobeData) Then
                                bSuccess = False
                            End If

                            'Must set so Mr. Slave's settings are rewritten, because he now has a different
                            'master than he did when his device was last accessed
                            If bSuccess AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, MasterMac) Then
                                bSuccess = False
                            End If

                        End If
                    End If

                    ' Don't commit if there is a failure
                    If Not bSuccess Then
                        ' Everything since Transaction_Begin is undone, including the clear of the
                        ' old master.
                        dbAccess.Transaction_Rollback()
                    Else
                        SaveData = dbAccess.Transaction_Commit()

                        ' ChangesMade and the per-unit update flags are set only after a
                        ' successful commit, never for rolled-back work.
                        If SaveData AndAlso ChangedUnits IsNot Nothing AndAlso ChangedUnits.Count > 0 Then

                            ' Set changes flag
                            Me.ChangesMade = True

                            ' Change the update required flag for changed units if an update is not
                            ' currently in progress
                            frmMaine.DefInstance.SetListUpdateRequired(True, ChangedUnits)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(TransactionName)
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on every path, including the validation failure where the wait cursor was never
            ' set.
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Set the foreground of the item based on the following rules ( in order ):
    ''' 
    ''' 1. If checked, use the CHECK_COLOR color.
    ''' 2. If coming from listview double clicket, use SOURCE_COLOR.
    ''' 3. Otherwise, use NORM_COLOR.
    ''' </summary>
    ''' <param name="lvItem">The listview to set color for.</param>
    Private Sub SetItemForeColor(ByRef lvItem As ListViewItem)

        Try

            If lvItem.Checked Then
                ' Checked takes precedence over the source device's color, so a checked source
                ' item shows CHECK_COLOR.
                lvItem.ForeColor = CHECK_COLOR
            ElseIf lvItem.Name = SourceMac Then
                lvItem.ForeColor = SOURCE_COLOR
            Else
                lvItem.ForeColor = NORM_COLOR
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Class
