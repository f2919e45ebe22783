' Shows and edits the accessory programmed at each expansion address (1 to 62) of one device,
' whose identifier is set through MacNum before the form loads. On load, SetupGrid builds a fixed
' grid whose type column lists the selectable expansion types, then LoadData fills each row from
' the stored accessory records and colours a status cell by comparing the programmed type with the
' detected type. User edits flip a shared changed state, which enables Apply and Cancel, disables
' Refresh and tells the main form that changes are pending. Apply calls SaveData, which writes
' each changed address in its own database transaction, rebuilding that address's default
' resources. Cancel reloads from the database.
Imports VoipDeviceInfo
Imports VoipDataAccess

Friend Class frmAccessories

    ''' <summary>
    ''' Item object for the type combo column; the column binds to it by property name
    ''' (DisplayMember "Description", ValueMember "AccessoryType"), so these must stay public
    ''' properties with those names.
    ''' </summary>
    Private Class TypeItem
        Public Property AccessoryType As Integer = 0
        Public Property Description As String = ""
    End Class

    ''' <summary>
    ''' Column indexes; they must match the order in which SetupGrid adds the four columns.
    ''' </summary>
    Private Const ColAddr As Integer = 0
    Private Const ColType As Integer = 1
    Private Const ColDetect As Integer = 2
    Private Const ColStatus As Integer = 3

    ''' <summary>
    ''' Text shown for an empty type choice (value 0) and for an address with nothing detected.
    ''' </summary>
    Private Const NONE_TEXT As String = "---"

    ''' <summary>
    ''' Device identifier used for every database lookup and write; when empty, LoadData shows no
    ''' accessories and SaveData reports failure.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' True while the grid holds unsaved edits; set only through SetChangedState and read by
    ''' SaveData to decide whether there is anything to write.
    ''' </summary>
    Private m_InfoChanged As Boolean

    ''' <summary>
    ''' Set while code fills the grid, so programmatic cell changes are not taken as user edits in
    ''' dg1_CurrentCellDirtyStateChanged.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    ''' <summary>
    ''' Type values offered by the combo column (0 plus each expansion type), filled by SetupGrid;
    ''' LoadData uses it to spot a stored type that the combo cannot show.
    ''' </summary>
    Private m_ValidTypes As List(Of Integer) = Nothing

    ''' <summary>
    ''' The type column's item collection as SetupGrid left it; LoadData uses its count to reset
    ''' each cell's list, dropping any extra unknown item added on an earlier load.
    ''' </summary>
    Private m_DefComboItems As DataGridViewComboBoxCell.ObjectCollection = Nothing


    ''' <summary>
    ''' Builds the grid before loading, since LoadData walks rows that only SetupGrid creates.
    ''' </summary>
    Private Sub frmAccessories_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Held True through both calls; LoadData restores the value it found, so it stays True
            ' until the Finally below.
            m_IgnoreClicks = True

            SetupGrid()
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Always clears the changed state, even after a failure, so a fresh form never starts
            ' with Apply enabled.
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try
    End Sub

    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property


    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Dim Msg As String
        Dim MsgShown As Boolean
        Try
            ' SaveData can fail without showing anything (for example, one address whose
            ' transaction rolled back), so the generic message is shown only when it has not shown
            ' one of its own.
            If Not SaveData(False, MsgShown) Then
                If Not MsgShown Then
                    Msg = "Changes could not be saved for all addresses on this device."
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            ' Reloading overwrites every row from the database, which discards the edits;
            ' LoadData's Finally then clears the changed state.
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            ' The dirty event also fires while code changes cells, so only user edits mark the
            ' form as changed.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handling this event stops the grid from showing its own error dialog, for instance when a
    ''' cell value is not among the combo's items; the error is only traced.
    ''' </summary>
    Private Sub dg1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dg1.DataError
        Try
            Trace.WriteLine(e.Exception.ToString)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes every row from the stored accessories and the type table and returns False if
    ''' either fetch fails or any row throws, although the remaining rows are still filled. Each row
    ''' is first reset to defaults, so values from an earlier load or from unsaved edits do not
    ''' survive.
    ''' </summary>
    Public Function LoadData() As Boolean
        Dim ReturnVal As Boolean
        Dim SaveFocus As Boolean
        Dim AccessoryNum As Integer
        Dim Accessories As Dictionary(Of Integer, DataItemsLSS.dbAccessory) = Nothing
        Dim Accessory As DataItemsLSS.dbAccessory
        Dim Types As Dictionary(Of Integer, DataItemsLSS.dbAccessoryType) = Nothing
        Dim Cmb As DataGridViewComboBoxCell
        Dim TypeGrp As TypeItem
        Dim Row As DataGridViewRow
        Dim Desc As String
        Dim Status As String
        Dim AccessoryType As Integer
        Dim DetectedType As Integer
        Dim AddedItem As Boolean
        Dim StyleGood As DataGridViewCellStyle
        Dim StyleConf As DataGridViewCellStyle
        Dim StyleWork As DataGridViewCellStyle
        Dim StyleRow As DataGridViewCellStyle
        Try
            ReturnVal = True
            ' Keeps the caller's flag so that a call from the Load handler, where it is already
            ' True, does not end suppression early.
            SaveFocus = m_IgnoreClicks
            m_IgnoreClicks = True

            dg1.SuspendLayout()

            ' Clearing the current cell ends any cell edit in progress, so an open combo editor
            ' cannot write a stale value back after the rows are reset.
            dg1.CurrentCell = Nothing

            ' Clones are used so that colouring a status cell does not change the grid's shared
            ' default style; the selection colour matches so that the status colour stays visible
            ' when the cell is selected.
            StyleGood = dg1.DefaultCellStyle.Clone
            StyleGood.ForeColor = GOOD_COLOR
            StyleGood.SelectionForeColor = GOOD_COLOR

            StyleConf = dg1.DefaultCellStyle.Clone
            StyleConf.ForeColor = CONF_COLOR
            StyleConf.SelectionForeColor = CONF_COLOR

            StyleWork = dg1.DefaultCellStyle.Clone
            StyleWork.ForeColor = WORK_COLOR
            StyleWork.SelectionForeColor = WORK_COLOR

            ' With no device identifier, Accessories stays Nothing and every row is shown as
            ' empty.
            If Len(m_MacNum) > 0 Then
                If Not dbAccess.Accessories_GetAllForBox(m_MacNum, Accessories) Then
                    ReturnVal = False
                End If
            End If

            If Not dbAccess.AccessoryTypes_GetAll(Types) Then
                ReturnVal = False
            End If

            For Each Row In dg1.Rows
                Try
                    AccessoryNum = 0
                    Desc = ""
                    Status = ""
                    AddedItem = False
                    StyleRow = dg1.DefaultCellStyle
                    AccessoryType = 0
                    DetectedType = 0

                    ' The type is set to 0 before the combo list is rebuilt, so the cell never
                    ' holds a value that is missing from its new list.
                    Row.Cells(ColType).Value = 0
                    Row.Cells(ColDetect).Value = NONE_TEXT
                    Row.Cells(ColStatus).Value = ""
                    Row.Cells(ColStatus).Style = dg1.DefaultCellStyle

                    ' The address comes from the read-only first column, set to 1 to 62 by
                    ' SetupGrid.
                    AccessoryNum = Row.Cells(ColAddr).Value

                    Cmb = DirectCast(Row.Cells(ColType), System.Windows.Forms.DataGridViewComboBoxCell)

                    ' If the defaults were never captured, the cell's list is emptied; otherwise a
                    ' count that differs from the defaults means an extra unknown item from an
                    ' earlier load, and the list is rebuilt from the defaults.
                    If m_DefComboItems Is Nothing Then
                        Cmb.Items.Clear()

                    ElseIf Cmb.Items.Count <> m_DefComboItems.Count Then
                        Cmb.Items.Clear()
                        Cmb.Items.AddRange(m_DefComboItems)
                    End If

                    ' An address with no stored record keeps the reset values: type 0, detected
                    ' "---" and a blank status.
                    If Not Accessories Is Nothing AndAlso Accessories.ContainsKey(AccessoryNum) Then
                        Accessory = Accessories.Item(AccessoryNum)

                        AccessoryType = Accessory.AccessoryType
                        DetectedType = Accessory.DetectedType

                        ' A stored type that the combo does not offer (for example 9, when it is
                        ' not an expansion type) gets its own "Unknown Accessory - ( 9 )" item in
                        ' this row's list, so the cell can still show it, and the row is flagged
                        ' as unknown.
                        If Not m_ValidTypes.Contains(AccessoryType) Then
                            TypeGrp = New TypeItem
                            TypeGrp.AccessoryType = AccessoryType
                            TypeGrp.Description = "Unknown Accessory - ( " & AccessoryType & " )"
                            Cmb.Items.Add(TypeGrp)
                            AddedItem = True
                        End If

                        Row.Cells(ColType).Value = AccessoryType

                        ' A detected type of 0 leaves the detected cell as "---".
                        If DetectedType <> 0 Then
                            If Not Types Is Nothing AndAlso Types.ContainsKey(DetectedType) Then
                                Desc = Types.Item(DetectedType).Description
                            End If

                            ' Type 1, or a type missing from the type table, is shown by number
                            ' and marks the row as unknown, like an unlisted programmed type.
                            If DetectedType = 1 Or Len(Desc) = 0 Then
                                Desc = "Unknown Accessory - ( " & DetectedType & " )"
                                AddedItem = True
                            End If

                            Row.Cells(ColDetect).Value = Desc
                        End If
                    End If

                    ' Unknown types take priority over the comparison below. Otherwise, for
                    ' example: programmed 0 and detected 5 gives "New Accessory Found"; programmed
                    ' 5 and detected 0 gives "Not Detected"; 5 and 5 gives "Detected"; 5 and 7
                    ' gives "Conflict".
                    If AddedItem Then
                        Status = "Accessory Unknown"
                        StyleRow = StyleConf

                    ElseIf AccessoryType = 0 And DetectedType = 0 Then
                        Status = ""
                        StyleRow = dg1.DefaultCellStyle

                    ElseIf AccessoryType = 0 And DetectedType <> 0 Then
                        Status = "New Accessory Found"
                        StyleRow = StyleWork

                    ElseIf AccessoryType <> 0 And DetectedType = 0 Then
                        Status = "Accessory Not Detected"
                        StyleRow = StyleConf

                    ElseIf AccessoryType = DetectedType Then
                        Status = "Accessory Detected"
                        StyleRow = StyleGood

                    Else
                        Status = "Accessory Conflict"
                        StyleRow = StyleConf
                    End If

                    ' Only the status cell is coloured; the other cells in the row keep the
                    ' default style.
                    Row.Cells(ColStatus).Value = Status
                    Row.Cells(ColStatus).Style = StyleRow

                Catch ex As Exception
                    ReturnVal = False
                    Trace.WriteLine(ex.ToString)
                End Try
            Next

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            dg1.ResumeLayout()
            m_IgnoreClicks = SaveFocus
            SetChangedState(False)
        End Try
    End Function

    ''' <summary>
    ''' Creates the default resource records for one accessory address, according to the resource
    ''' counts of the given type. Each resource kind with a count above zero is built by
    ''' LssResource_BuildDefaultRecs into the shared Resources list, then inserted by the matching
    ''' add call after a cast to that kind's record type. A failure in one kind does not stop the
    ''' later kinds, but the result is then False. It runs inside the caller's transaction, so a
    ''' False result lets SaveData roll back the whole address.
    ''' </summary>
    Private Function LSSAccessory_AddResources(ByVal MacNum As String, _
                                               ByVal AccessoryNum As Integer, _
                                               ByVal AccessoryType As Integer) As Boolean
        Dim ReturnVal As Boolean
        Dim AccessTypeRec As DataItemsLSS.dbAccessoryType = Nothing
        Dim Resources As List(Of DataItemsLSS.dbLSSResource) = Nothing
        Try
            ReturnVal = True

            ' If the type record cannot be read, no resources are created.
            If Not dbAccess.AccessoryTypes_GetItem(AccessoryType, AccessTypeRec) Then
                ReturnVal = False

            Else

                If AccessTypeRec.Inputs > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.Input, AccessTypeRec.Inputs, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.LssInputs_Add(Resources.Cast(Of DataItemsLSS.dbLSSInput).ToList) Then
                        ReturnVal = False
                    End If
                End If

                If AccessTypeRec.Relays > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.Relay, AccessTypeRec.Relays, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.LssRelays_Add(Resources.Cast(Of DataItemsLSS.dbLSSRelay).ToList) Then
                        ReturnVal = False
                    End If
                End If


                If AccessTypeRec.AudioInputs > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.AudioInput, AccessTypeRec.AudioInputs, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.LssAudioInputs_Add(Resources.Cast(Of DataItemsLSS.dbLSSAudioInput).ToList) Then
                        ReturnVal = False
                    End If
                End If

                If AccessTypeRec.AudioOutputs > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.AudioOutput, AccessTypeRec.AudioOutputs, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.LssAudioOutputs_Add(Resources.Cast(Of DataItemsLSS.dbLSSAudioOutput).ToList) Then
                        ReturnVal = False
                    End If
                End If

                If AccessTypeRec.Nacs > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.NAC, AccessTypeRec.Nacs, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.NACS_Add(Resources.Cast(Of DataItemsLSS.dbNAC).ToList) Then
                        ReturnVal = False
                    End If
                End If

                If AccessTypeRec.ZoneAnnunciators > 0 Then
                    If Not LssResource_BuildDefaultRecs(MacNum, AccessoryNum, LSSDevice.LSSDeviceInfo.LSSResourceTypes.ZoneAnnunciator, AccessTypeRec.ZoneAnnunciators, Nothing, Resources) Then
                        ReturnVal = False

                    ElseIf Not dbAccess.ZoneAnnunciators_Add(Resources.Cast(Of DataItemsLSS.dbZoneAnnunciator).ToList) Then
                        ReturnVal = False
                    End If
                End If

            End If

            ' Returns True only when every kind with a count above zero was both built and
            ' inserted.
            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With NotifyOnly True, it only checks for pending edits: if there are any, it shows a prompt,
    ''' sets MsgShown and returns False without writing anything. Otherwise it writes each changed
    ''' row. The result is True when nothing was pending or every changed row was saved.
    ''' </summary>
    Public Function SaveData(ByVal NotifyOnly As Boolean, _
                     ByRef MsgShown As Boolean) As Boolean
        Dim ErrorFlag As Boolean
        Dim SaveFlag As Boolean
        Dim Success As Boolean
        Dim InTrans As Boolean
        Dim AccessoryNum As Integer
        Dim Accessories As Dictionary(Of Integer, DataItemsLSS.dbAccessory) = Nothing
        Dim Accessory As DataItemsLSS.dbAccessory = Nothing
        Dim Row As DataGridViewRow
        Dim Msg As String
        Dim IsDefined As Boolean
        Dim AccessoryType As Integer
        Dim DetectedType As Integer
        Try
            ErrorFlag = False
            SaveFlag = False
            MsgShown = False

            ' This ends any open cell edit, so the value the user just picked is in the cell
            ' before the rows are read.
            dg1.CurrentCell = Nothing

            If m_InfoChanged Then
                If NotifyOnly Then
                    ErrorFlag = True
                    MsgShown = True
                    Msg = "Changes to Accessories must be applied or canceled before continuing."
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Apply Changes")

                Else
                    Me.Cursor = Cursors.WaitCursor

                    ' Without a device identifier nothing can be saved, so the edits stay pending.
                    If Len(m_MacNum) = 0 Then
                        ErrorFlag = True

                    ElseIf Not dbAccess.Accessories_GetAllForBox(m_MacNum, Accessories) Then
                        ErrorFlag = True

                    Else
                        ' Each address is handled on its own, with its own transaction, so a
                        ' failure at one address leaves the earlier commits in place and just sets
                        ' ErrorFlag.
                        For Each Row In dg1.Rows
                            Try
                                Success = True
                                InTrans = False
                                AccessoryNum = 0
                                Accessory = Nothing
                                IsDefined = True
                                AccessoryType = 0
                                DetectedType = 0

                                AccessoryNum = Row.Cells(ColAddr).Value

                                ' SetupGrid only creates addresses 1 to 62, so the range check
                                ' matches those rows; an address out of range counts as a failure.
                                If AccessoryNum < 1 Or AccessoryNum > 62 Then
                                    Success = False
                                    Continue For
                                End If

                                AccessoryType = Row.Cells(ColType).Value

                                ' Here DetectedType holds the stored programmed type, not the
                                ' detected one; a row is written only when the grid's choice
                                ' differs from what is stored.
                                If Not Accessories Is Nothing AndAlso Accessories.ContainsKey(AccessoryNum) Then
                                    Accessory = Accessories.Item(AccessoryNum)
                                    DetectedType = Accessory.AccessoryType
                                End If

                                If AccessoryType <> DetectedType Then
                                    ' Choosing "---" (0) deletes the record when there is none or
                                    ' when it has no detected hardware. If hardware was detected,
                                    ' the record is kept with type 0, so its detected type still
                                    ' shows after the next load.
                                    If AccessoryType = 0 Then
                                        If Accessory Is Nothing Then
                                            IsDefined = False
                                        ElseIf Accessory.DetectedType = 0 Then
                                            IsDefined = False
                                        End If
                                    End If

                                    ' A new record starts with detected type 0, because nothing
                                    ' has been detected at that address yet.
                                    If IsDefined Then
                                        If Accessory Is Nothing Then
                                            Accessory = New DataItemsLSS.dbAccessory
                                            Accessory.MacNum = m_MacNum
                                            Accessory.AccessoryNum = AccessoryNum
                                            Accessory.DetectedType = 0
                                        End If

                                        Accessory.AccessoryType = AccessoryType
                                    End If

                                    ' When the transaction cannot begin, the row is skipped; the
                                    ' Finally below still sets ErrorFlag.
                                    If Not dbAccess.Transaction_Begin Then
                                        Success = False
                                        Continue For
                                    End If

                                    InTrans = True

                                    If Success Then
                                        ' The old resources for the address are always removed
                                        ' first, so the defaults added below for the new type
                                        ' never mix with the previous type's records.
                                        If Not dbAccess.AccessoryResources_Remove(m_MacNum, AccessoryNum) Then
                                            Success = False
                                        End If
                                    End If

                                    If Success Then
                                        If IsDefined Then
                                            If Not dbAccess.Accessories_AddEdit(Accessory) Then
                                                Success = False
                                            End If

                                        ElseIf Not dbAccess.Accessories_Delete(m_MacNum, AccessoryNum) Then
                                            Success = False
                                        End If
                                    End If

                                    If Success Then
                                        If IsDefined Then
                                            ' Resources are rebuilt only when the record is kept,
                                            ' using the newly chosen type.
                                            If Not LSSAccessory_AddResources(m_MacNum, AccessoryNum, AccessoryType) Then
                                                Success = False
                                            End If
                                        End If
                                    End If

                                    If Success Then
                                        ' The device is flagged as needing an update in the same
                                        ' transaction, so a rollback also undoes the flag.
                                        If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                            Success = False
                                        End If
                                    End If

                                    ' Only a commit sets SaveFlag, which is what later makes the
                                    ' main form refresh.
                                    If Not Success Then
                                        dbAccess.Transaction_Rollback()
                                        InTrans = False

                                    Else
                                        dbAccess.Transaction_Commit()
                                        InTrans = False
                                        SaveFlag = True

                                        ' The main form is told about the pending device update
                                        ' only after the commit succeeds.
                                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                    End If
                                End If

                            Catch ex As Exception
                                Success = False
                                ' The rollback gets InTrans, so an exception thrown before the
                                ' transaction started does not try to roll back.
                                dbAccess.Transaction_Rollback(InTrans)
                                Trace.WriteLine(ex.ToString)
                            Finally
                                InTrans = False
                                If Not Success Then ErrorFlag = True
                            End Try
                        Next
                    End If
                End If
            End If

            ' Even when every row is unchanged, the result is True and the changed state is
            ' cleared below.
            Return Not ErrorFlag

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' After any failure the changed state is left set, so Apply and Cancel stay enabled
            ' for a retry or a reload.
            If Not ErrorFlag Then
                SetChangedState(False)
            End If

            ' The main form refreshes once after the loop, rather than once per committed address.
            If SaveFlag Then
                frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
            End If

            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' The single place where the pending-edit state changes: it keeps m_InfoChanged, the Apply and
    ''' Cancel buttons, the Refresh button and the main form's pending-changes state in step. It
    ''' returns False only if one of these steps throws.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdCancel.Enabled = ChangedState
            cmdApply.Enabled = ChangedState
            cmdRefresh.Enabled = Not ChangedState
            m_InfoChanged = ChangedState

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the columns and the 62 address rows from scratch, and fills m_ValidTypes and
    ''' m_DefComboItems for LoadData. It returns False if the type table cannot be read; the grid is
    ''' still built, but the combo then offers only "---".
    ''' </summary>
    Private Function SetupGrid() As Boolean
        Dim Index As Integer
        Dim ColC As DataGridViewComboBoxColumn = Nothing
        Dim ColT As DataGridViewTextBoxColumn
        Dim Row As DataGridViewRow
        Dim TypeGrp As TypeItem
        Dim AccessoryType As Integer
        Dim ReturnVal As Boolean
        Dim Types As List(Of DataItemsLSS.dbAccessoryType) = Nothing
        Try
            Try
                ReturnVal = True
                ' The list is replaced here, so it matches the combo items built below.
                m_ValidTypes = New List(Of Integer)

                ' The columns must be added in the order set by the ColAddr..ColStatus constants;
                ' every cell access depends on it.
                dg1.Columns.Clear()
                dg1.AutoGenerateColumns = False
                dg1.AllowUserToResizeRows = False
                dg1.AllowUserToAddRows = False
                dg1.AllowUserToDeleteRows = False
                dg1.MultiSelect = False
                dg1.RowHeadersVisible = False
                dg1.SelectionMode = DataGridViewSelectionMode.CellSelect
                ' The selection colours are set equal to the normal colours, so selecting a cell
                ' does not change its look; LoadData's status styles do the same.
                dg1.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
                dg1.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText
                dg1.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
                dg1.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Window

                ColT = New DataGridViewTextBoxColumn
                ColT.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ColT.MinimumWidth = 70
                ColT.Width = 70
                ColT.SortMode = DataGridViewColumnSortMode.NotSortable
                ColT.HeaderText = "Address"
                ColT.ValueType = GetType(Integer)
                ColT.ReadOnly = True
                dg1.Columns.Add(ColT)

                ' ValueType Integer together with ValueMember means the cell's Value is the
                ' AccessoryType number, not the TypeItem object; SaveData and LoadData read and
                ' write it as an integer.
                ColC = New DataGridViewComboBoxColumn
                ColC.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ColC.MinimumWidth = 170
                ColC.Width = 170
                ColC.SortMode = DataGridViewColumnSortMode.NotSortable
                ColC.HeaderText = "Programmed Accessory"
                ColC.DisplayStyleForCurrentCellOnly = True
                ColC.ValueType = GetType(Integer)
                ColC.DisplayMember = "Description"
                ColC.ValueMember = "AccessoryType"

                ' The "---" entry with value 0 is always first, so an address can always be set
                ' back to no accessory.
                ColC.Items.Clear()
                TypeGrp = New TypeItem
                TypeGrp.AccessoryType = 0
                TypeGrp.Description = NONE_TEXT
                ColC.Items.Add(TypeGrp)
                m_ValidTypes.Add(0)

                If Not dbAccess.AccessoryTypes_GetAll(Types) Then
                    ReturnVal = False

                ElseIf Types.Count > 0 Then
                    For Index = 0 To Types.Count - 1
                        AccessoryType = Types(Index).AccessoryType
                        ' Types 0 and 1 are never listed as choices, and only expansion types are
                        ' offered; any other stored type is shown by LoadData as unknown.
                        If AccessoryType <> 0 And AccessoryType <> 1 Then
                            If Types(Index).IsExpansion Then
                                TypeGrp = New TypeItem
                                TypeGrp.AccessoryType = AccessoryType
                                TypeGrp.Description = Types(Index).Description
                                ColC.Items.Add(TypeGrp)

                                m_ValidTypes.Add(AccessoryType)
                            End If
                        End If
                    Next
                End If

                dg1.Columns.Add(ColC)

                ColT = New DataGridViewTextBoxColumn
                ColT.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ColT.MinimumWidth = 170
                ColT.Width = 170
                ColT.SortMode = DataGridViewColumnSortMode.NotSortable
                ColT.HeaderText = "Detected Accessory"
                ColT.ValueType = GetType(String)
                ColT.ReadOnly = True
                dg1.Columns.Add(ColT)

                ' The status column fills the remaining width, since the other three columns have
                ' fixed widths.
                ColT = New DataGridViewTextBoxColumn
                ColT.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ColT.SortMode = DataGridViewColumnSortMode.NotSortable
                ColT.HeaderText = "Status"
                ColT.ValueType = GetType(String)
                ColT.ReadOnly = True
                dg1.Columns.Add(ColT)

                ' Each row is created from the grid's columns, so each new row's cells follow the
                ' same column order; new rows start as empty addresses.
                For Index = 1 To 62
                    Row = New DataGridViewRow

                    Row.CreateCells(dg1)

                    Row.Cells(ColAddr).Value = Index
                    Row.Cells(ColType).Value = 0
                    Row.Cells(ColDetect).Value = NONE_TEXT
                    Row.Cells(ColStatus).Value = ""

                    dg1.Rows.Add(Row)
                Next

                Return ReturnVal

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try

        Finally
            ' This runs even when the code above throws, so LoadData gets whatever combo items
            ' were added; if the combo column was never created, LoadData empties each type cell's
            ' list instead.
            If ColC Is Nothing Then
                m_DefComboItems = Nothing
            Else
                m_DefComboItems = ColC.Items
            End If
        End Try
    End Function

End Class
