' Lets the user pick encryption settings (on or off, audio, key) and apply them to, or clear them
' from, devices listed in a grid, saving each device's record to the database. On load the form
' builds the grid from boxes, their feature sets and their saved encryption records, then fills
' the key combo from the local key cache plus the keys devices already use. The four apply and
' clear buttons all go through BeginAssignment, which validates and confirms on the UI thread and
' then runs AssignSettings on a worker through a delegate's BeginInvoke; AssignComplete receives
' the outcome and restores the interface. The m_Active flag is set by SetEnvironmentActive and
' cleared by SetEnvironmentNormal, and while it is set the other commands and closing are blocked;
' m_CancelPressed lets Cancel stop the per-row loop. Methods that touch controls while called from
' the worker marshal themselves back to the UI thread through the private delegates.
Imports System.ComponentModel
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo
Imports VoipShell


Friend Class frmEncryptComms


    ''' <summary>
    ''' Image codes kept in the encrypt and audio cell tags. GetImageFromValue maps them to bitmaps,
    ''' LoadData tests for IMAGE_CHECK, and the sort handler compares these numbers, so ascending
    ''' order runs none, warning, failure, check.
    ''' </summary>
    Private Const IMAGE_NONE As Integer = 0
    Private Const IMAGE_WARN As Integer = 1
    Private Const IMAGE_FAIL As Integer = 2
    Private Const IMAGE_CHECK As Integer = 3

    ''' <summary>
    ''' Bitmaps chosen once by SetupImages in large or small size and shared by every row's image
    ''' cells.
    ''' </summary>
    Private m_ImageNone As Image
    Private m_ImageWarn As Image
    Private m_ImageFail As Image
    Private m_ImageCheck As Image

    ''' <summary>
    ''' True from SetEnvironmentActive until SetEnvironmentNormal, that is, while an assignment runs
    ''' in the background; every command handler and the Closing handler check it.
    ''' </summary>
    Private m_Active As Boolean
    ''' <summary>
    ''' Set by SetupImages to 36 or 20 depending on image size; LoadData only raises a row's minimum
    ''' height to this value, it never lowers it.
    ''' </summary>
    Private m_MinRowHeight As Integer
    ''' <summary>
    ''' Written by the Cancel button on the UI thread and read by AssignSettings before each row;
    ''' reset to False when a run starts and again when it ends.
    ''' </summary>
    Private m_CancelPressed As Boolean

    ''' <summary>
    ''' Keeps the accumulated DPI factor from ScaleControl, so sizes such as the 50-pixel column
    ''' minimum can be scaled by the current total.
    ''' </summary>
    Private m_Scaler As New GuiScaler()


    ''' <summary>
    ''' Becomes True only after AssignSettings has committed at least one device, and is reset on
    ''' load, so after the dialog closes it tells the owner whether anything was saved.
    ''' </summary>
    Public Property AnyChanged As Boolean = False


    '---------------------------------------------------------------------------------
    '   Name:  ScaleControl
    '   Note:  This override scales the form according to the factor that windows 
    '       sends. Factor is the scaling percentage from the last DPI the form was at,
    '       not from the original DPI. This makes it difficult to adjust the size back
    '       and forth multiple DPIs since it needs to be divided by the original scaling
    '       factor. We store the total current, one scaling factor that we use to divide
    '       the starting width/heights by. New DPIs require the reverse calculation to
    '       the starting height and width.
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            ' Base scaling runs first, then the same factor is folded into the running total that
            ' later ScaleWidthByCurrent calls use.
            Call MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub frmEncryptComms_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.AnyChanged = False

            Me.Icon = My.Resources.LockIcon

            ' Images come first because LoadData, through SetRowValues, needs the bitmaps and the
            ' minimum row height that SetupImages sets.
            SetupImages()
            SetupDeviceList()
            ' First load with no MAC set: every row starts unticked, and the form-level checkboxes
            ' and key list are filled from what the devices already use.
            LoadData(True, Nothing)


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            ' Runs even if setup throws, leaving m_Active False, the grid enabled, the cursor
            ' normal and the status text blank.
            SetEnvironmentNormal(String.Empty, WORK_COLOR)
        End Try
    End Sub

    Private Sub frmEncryptComms_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            ' Closing is refused while a background assignment runs, because the worker still
            ' updates this form's grid and controls.
            If m_Active Then e.Cancel = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Try
            ' Ignored while a run is active; the Closing handler would refuse the close in that
            ' state anyway.
            If Not m_Active Then Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAll.Click
        Try
            If m_Active Then Exit Sub
            ' Clearing the current cell first ends any checkbox edit in progress before the loop
            ' rewrites the check values.
            dg1.CurrentCell = Nothing

            For Each r As DataGridViewRow In dg1.Rows
                ' The cell value is tested as a Boolean directly, and only unticked rows are
                ' written.
                If Not r.Cells(colCheck.Name).Value Then
                    r.Cells(colCheck.Name).Value = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNone.Click
        Try
            If m_Active Then Exit Sub
            dg1.CurrentCell = Nothing

            For Each r As DataGridViewRow In dg1.Rows
                ' Only rows that are currently ticked are set back to False.
                If CType(r.Cells(colCheck.Name).Value, Boolean) Then
                    r.Cells(colCheck.Name).Value = False
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            ' Only raises the flag; AssignSettings sees it at its next row and skips every
            ' remaining row, and the run then reports failure.
            m_CancelPressed = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdAddKey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddKey.Click
        Dim iRes As Integer
        Dim MyItem As clsItemForStrList
        Dim NewTag As Integer
        Dim NewIndex As Integer
        Dim KeyFound As Boolean                 'Set to True (in loop) below if the key was already in the list
        Dim Rec As dbEncryptCache

        Try
            If m_Active Then Exit Sub

            ' frmEncryptAdd hands back its new cache record through CacheRec; nothing changes here
            ' unless it closes with OK and that record is set.
            Using frmAdd As New frmEncryptAdd()
                If frmAdd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'Add the item to the key list
                    Rec = frmAdd.CacheRec
                    If (Rec IsNot Nothing) Then
                        'See if the key is already present in the list
                        If (cboEncryptKey.Items.Count > 0) Then
                            For iRes = 0 To cboEncryptKey.Items.Count - 1
                                MyItem = CType(cboEncryptKey.Items(iRes), clsItemForStrList)
                                NewTag = CType(MyItem.ItemTag, Integer)
                                If (NewTag > 0 And NewTag = Rec.KeyID) Then
                                    If StrComp(MyItem.ItemVal, Rec.EncryptKey) = 0 Then
                                        If StrComp(MyItem.ItemDesc, Rec.EncryptGroup) = 0 Then
                                            KeyFound = True
                                            'Select the key that was already in the list
                                            cboEncryptKey.SelectedIndex = iRes
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        If Not KeyFound Then
                            ' Items.Add returns the new index, which is selected at once; the edit
                            ' button is re-evaluated because the list may just have grown past the
                            ' blank entry.
                            NewIndex = cboEncryptKey.Items.Add(New clsItemForStrList(Rec.EncryptKey, Rec.EncryptGroup, Rec.KeyID))
                            cboEncryptKey.SelectedIndex = NewIndex
                            SetupEditKeyButton()
                        End If

                    End If

                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdEditKey_Click(sender As Object, e As EventArgs) Handles cmdEditKey.Click
        Try
            If m_Active Then Exit Sub

            ' The edit list is shown modally; its dialog result is not used here and the key combo
            ' is left as it was.
            Using frmEdit As New frmEncryptEdit()     'Show the edit key list
                frmEdit.ShowDialog()
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdApplyAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApplyAll.Click
        Try
            If m_Active Then Exit Sub
            ' Apply to every row in the grid.
            Call BeginAssignment(False, False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdApplySelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApplySelected.Click
        Try
            If m_Active Then Exit Sub
            ' Apply only to rows whose check column is ticked.
            Call BeginAssignment(False, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearAll.Click
        Try
            If m_Active Then Exit Sub
            ' Clear every row in the grid.
            Call BeginAssignment(True, False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClearSelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearSelected.Click
        Try
            If m_Active Then Exit Sub
            ' Clear only rows whose check column is ticked.
            Call BeginAssignment(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Validates inputs and asks for confirmation on the UI thread, then starts AssignSettings on a
    ''' worker with AssignComplete as its callback. ForClear decides whether the form's settings are
    ''' copied into the record and which wording is used; ForSelected limits the run to ticked rows.
    ''' </summary>
    Private Sub BeginAssignment(ByVal ForClear As Boolean, ByVal ForSelected As Boolean)
        Dim Rec As dbEncryptComms
        Dim iResult As MsgBoxResult
        Dim ConfirmTitle As String
        Dim ConfirmMsg As String
        Dim ErrMsg As String
        Dim MyItem As clsItemForStrList
        ' Stays 0 when no key item is selected; passed to AssignSettings as the cache ID whose
        ' last-assigned flag gets set.
        Dim KeyID As Integer
        Dim Actt As VIP102BTool.frmEncryptComms.AssignSettingsDelegate
        Dim ActtIAR As IAsyncResult
        Dim CheckedRows As List(Of DataGridViewRow)

        Try
            If m_Active Then Exit Sub
            'Make sure warning color and message are cleared when a new assignment attempt starts
            UpdateStatusBarMsg(String.Empty, WORK_COLOR)

            'Create a record for the information using the current display
            Rec = New dbEncryptComms()
            ' The record starts from the defaults for a VoIP encryption record; when clearing,
            ' these defaults are exactly what gets written to each changed row.
            Call modDefaultVIP.InitDefaults(Rec, String.Empty, EncryptRecTypes.EncryptVoip)

            If Not ForClear Then
                Rec.EncryptFlag = chkEncryptFlag.Checked
                Rec.EncryptAudio = chkEncryptAudio.Checked
                ' The selected item's value is the key text and its tag the cache KeyID; the blank
                ' entry gives an empty key and KeyID 0.
                If (cboEncryptKey.SelectedItem IsNot Nothing) Then
                    MyItem = CType(cboEncryptKey.SelectedItem, clsItemForStrList)
                    KeyID = CType(MyItem.ItemTag, Integer)
                    Rec.EncryptKey = MyItem.ItemVal
                End If

                ' Encryption switched on with a blank key is rejected, while encryption off allows
                ' an empty key. Example: flag ticked and the blank entry selected sets Rec to
                ' Nothing, shows the message, and the next check exits.
                If Rec.EncryptFlag And String.IsNullOrWhiteSpace(Rec.EncryptKey) Then
                    Rec = Nothing
                    ErrMsg = "An encryption key must be selected."
                    MsgBox(ErrMsg, vbOKOnly Or MsgBoxStyle.Exclamation, "Key Required")
                End If
            End If

            If (Rec Is Nothing) Then Exit Sub

            'Determine which Rows to apply to
            CheckedRows = GetGridRows(ForSelected)
            If (CheckedRows.Count = 0) Then
                If (ForSelected) Then
                    ErrMsg = "No devices have been selected."
                Else
                    ErrMsg = "No devices are available."
                End If
                MsgBox(ErrMsg, vbOKOnly Or MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If

            'Get confirmation to continue from user
            If ForClear Then
                ConfirmTitle = "Clear Encryption Settings"
                ' ErrMsg briefly holds only the verb, which is inserted into the failure text if
                ' the worker cannot be started.
                ErrMsg = "cleared"

                If ForSelected Then
                    ConfirmMsg = "Encryption settings will be cleared from the selected devices.  Do you want to continue?"
                Else
                    ConfirmMsg = "Encryption settings will be cleared from all devices.  Do you want to continue?"
                End If
            Else
                ConfirmTitle = "Apply Encryption Settings"
                ErrMsg = "applied"

                If ForSelected Then
                    ConfirmMsg = "Encryption settings will be applied to the selected devices.  Do you want to continue?"
                Else
                    ConfirmMsg = "Encryption settings will be applied to all supported devices.  Do you want to continue?"
                End If
            End If

            ' Any answer but Yes stops here, before any state has changed.
            iResult = MsgBox(ConfirmMsg, vbQuestion Or vbYesNo Or vbCritical, ConfirmTitle)
            If (iResult <> MsgBoxResult.Yes) Then Exit Sub


            Try
                ' Marks the form busy before the worker starts, so every handler that checks
                ' m_Active ignores clicks from here on.
                Call SetEnvironmentActive(ForClear)

                Actt = New VIP102BTool.frmEncryptComms.AssignSettingsDelegate(AddressOf AssignSettings)
                ' ForClear is passed ByRef and comes back through EndInvoke in AssignComplete,
                ' which uses it to choose the cleared or applied wording; the IAsyncResult is not
                ' kept because AssignComplete receives it as its argument.
                ActtIAR = Actt.BeginInvoke(KeyID, Rec, CheckedRows, ForClear, AddressOf AssignComplete, Nothing)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
                ErrMsg = String.Format("Encryption settings could not be {0} at this time.", ErrMsg)

                ' Reached only if the worker could not be started, so the busy state set above
                ' must be undone here.
                Call SetEnvironmentNormal(ErrMsg, FAIL_COLOR)
            End Try

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub chkEncryptFlag_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkEncryptFlag.CheckedChanged
        Try
            ' Keeps the audio checkbox usable only while encryption is ticked.
            SetupMainControls()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' The IP and the two image columns sort on their cell tags instead of their displayed values;
    ''' other columns are left to the grid's default comparison.
    ''' </summary>
    Private Sub dg1_SortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Try
            Dim ipStr1 As String
            Dim ipStr2 As String
            Dim iVal1 As Integer
            Dim iVal2 As Integer

            Select Case e.Column.Name
                Case colIP.Name
                    'Sort by Ip Address for User Friendly
                    ipStr1 = CStr(dg1.Rows(e.RowIndex1).Cells(e.Column.Name).Tag)
                    ipStr2 = CStr(dg1.Rows(e.RowIndex2).Cells(e.Column.Name).Tag)

                    e.SortResult = String.Compare(ipStr1, ipStr2)
                    e.Handled = True

                Case colEncrypt.Name, colAudio.Name
                    'Sort the enabled flags numerically
                    iVal1 = CInt(dg1.Rows(e.RowIndex1).Cells(e.Column.Name).Tag)
                    iVal2 = CInt(dg1.Rows(e.RowIndex2).Cells(e.Column.Name).Tag)

                    e.SortResult = iVal1.CompareTo(iVal2)
                    e.Handled = True

            End Select


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Callback from the delegate's BeginInvoke, so it runs on the worker's thread, not the UI
    ''' thread; it only reads the result and hands the message to SetEnvironmentNormal, which
    ''' marshals itself.
    ''' </summary>
    Private Sub AssignComplete(ByVal ar As System.IAsyncResult)
        Dim Res As Boolean
        Dim MsgStr As String = ""
        Dim Done As Boolean
        Dim MsgColor As Color = WORK_COLOR
        Dim Actt As AssignSettingsDelegate

        Try
            'Get the result of the update
            Dim aResult As System.Runtime.Remoting.Messaging.AsyncResult

            Try
                ' The IAsyncResult from a delegate's BeginInvoke is a remoting AsyncResult, whose
                ' AsyncDelegate is the instance needed to call EndInvoke.
                aResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
                Actt = CType(aResult.AsyncDelegate, AssignSettingsDelegate)
                ' EndInvoke returns AssignSettings' result and copies the ByRef ForClear back into
                ' Done. If it throws, Res stays False and the failure text is shown.
                Res = Actt.EndInvoke(Done, ar)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try

            If Res Then
                MsgColor = GOOD_COLOR

                ' Done holds the ForClear value, so True selects the cleared wording.
                If Done Then
                    MsgStr = "Settings were cleared from all necessary devices."
                Else
                    MsgStr = "Settings were applied to all necessary devices."
                End If

            Else
                MsgColor = FAIL_COLOR

                If Done Then
                    MsgStr = "Settings were not cleared from all necessary devices."
                Else
                    MsgStr = "Settings were not applied to all necessary devices."
                End If

            End If

        Catch ex As Exception
            ' Even when reading the result fails, the Finally below still re-enables the interface
            ' and resets m_Active.
            Trace.WriteLine(ex.ToString())

        Finally
            'Set interface active
            Call SetEnvironmentNormal(MsgStr, MsgColor)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. Inside one multi-transaction it walks the rows, decides for each
    ''' device whether its record must be added, updated or deleted, and saves each changed device
    ''' in its own transaction together with its update-required flag. Returns False if the inputs
    ''' were empty, any row failed, cancel was pressed or the outer transaction did not end; grid
    ''' refresh, main-form notices and the conflict warning follow the loop.
    ''' </summary>
    Private Function AssignSettings(ByVal CacheID As Integer, ByVal Rec As dbEncryptComms, ByVal Rows As List(Of DataGridViewRow), ByRef ForClear As Boolean) As Boolean
        Dim OKFlag As Boolean
        Dim FailFlag As Boolean
        Dim HasRecord As Boolean
        Dim IsUsed As Boolean
        Dim Mac As String
        Dim ErrMsg As String = String.Empty
        Dim RowChecked As Boolean
        Dim OrigFlag As Boolean
        Dim AudFlag As Boolean
        Dim ReloadNeeded As Boolean
        Dim KeyStr As String
        Dim Changed As Boolean
        Dim RowChanged As Boolean
        Dim Row As DataGridViewRow
        Dim MacList As List(Of String)
        Dim UsedMacs As HashSet(Of String)
        Dim WorkRec As dbEncryptComms
        Dim HasConflicts As Boolean

        Try
            ' Nothing or an empty row list fails without opening any transaction.
            If (Rec Is Nothing Or Rows Is Nothing) Then
                FailFlag = True
            ElseIf (Rows.Count = 0) Then
                FailFlag = True
            Else
                ' MacList collects MACs whose row committed; UsedMacs collects every MAC the loop
                ' reached and later re-ticks those rows when the grid is reloaded.
                MacList = New List(Of String)
                UsedMacs = New HashSet(Of String)

                'Put everything in a transaction for data integrity
                If Not dbAccess.Transaction_MultiBegin() Then
                    FailFlag = True
                Else
                    Try

                        'Add changes to the database buffer
                        For Each Row In Rows
                            Try
                                ' Per-row state is reset at the top so one row's change or failure
                                ' does not carry into the next.
                                OKFlag = True
                                Changed = False
                                RowChanged = False
                                ErrMsg = String.Empty

                                'Get the mac address for the row
                                Mac = CType(Row.Cells(colMac.Index).Value, String)

                                'Add Mac to the used list
                                UsedMacs.Add(Mac)

                                'Get the "check" variable
                                If m_CancelPressed Then
                                    ' Exit Try leaves only this row's Try; the loop goes on, so
                                    ' every remaining row also takes this branch and is skipped,
                                    ' though its MAC is still added to UsedMacs.
                                    FailFlag = True
                                    Exit Try

                                Else
                                    ' RowChecked takes the device-supported flag that LoadData
                                    ' stored in Row.Tag, not the check-column value.
                                    RowChecked = CType(Row.Tag, Boolean)
                                    ' The flag cells hold text written by SetRowValues through
                                    ' BoolToString, so they are read back with StringToBool.
                                    OrigFlag = StringToBool(CType(Row.Cells(colEncryptFlag.Index).Value, String))
                                    AudFlag = StringToBool(CType(Row.Cells(colAudioFlag.Index).Value, String))
                                    KeyStr = CType(Row.Cells(colKeyValue.Index).Value, String)
                                    ' Whitespace-only key text is treated as empty before it is
                                    ' compared with Rec.EncryptKey.
                                    If String.IsNullOrWhiteSpace(KeyStr) Then KeyStr = String.Empty

                                    'Determine whether the there are settings changes for this address
                                    If OrigFlag <> Rec.EncryptFlag Then
                                        ' Example: stored flag False and Rec.EncryptFlag True sets
                                        ' Changed. With equal flags and keys, an audio difference
                                        ' counts only when Rec.EncryptFlag is True, matching
                                        ' SetRowValues, which shows audio only together with
                                        ' encryption.
                                        Changed = True
                                    ElseIf (StrComp(KeyStr, Rec.EncryptKey) <> 0) Then
                                        Changed = True
                                    ElseIf (AudFlag <> Rec.EncryptAudio) And Rec.EncryptFlag Then
                                        Changed = True
                                    End If

                                    'Determine if there is an existing record
                                    HasRecord = dbAccess.EncryptComms_Exists(Mac, EncryptRecTypes.EncryptVoip)

                                    'Determine if the record must be changed and added 
                                    If RowChecked Then
                                        ' A supported device is written whenever its settings
                                        ' differ, whether or not it already has a record.
                                        RowChanged = Changed

                                    ElseIf HasRecord Then
                                        'Original encryption setting replacement was a broadcast key, which would mean an existing record would be changed.
                                        If (Not Rec.IsConfigured) Then
                                            ' An unsupported device is touched only if it already
                                            ' has a record: always when Rec.IsConfigured is False,
                                            ' which leads to the delete below, or when its
                                            ' settings differ and the row shows a key, which leads
                                            ' to an update. Unsupported devices without a record
                                            ' are never written.
                                            RowChanged = True

                                        ElseIf (Changed And Not String.IsNullOrWhiteSpace(KeyStr)) Then     'Original encryption setting was unicast unique to device
                                            RowChanged = True

                                        End If

                                    End If

                                    'Skipping the row if it has not been found to be changed     
                                    If OKFlag And RowChanged Then
                                        'Start the save process for the row
                                        If Not dbAccess.Transaction_Begin(ErrMsg) Then
                                            ' If the row's transaction cannot start, the Finally
                                            ' marks the run failed and the loop moves to the next
                                            ' row.
                                            OKFlag = False
                                        Else
                                            ' Each row gets its own clone, so setting its MAC and
                                            ' type does not alter the shared Rec used for later
                                            ' rows.
                                            WorkRec = Rec.Clone()
                                            WorkRec.MacNum = Mac
                                            WorkRec.RecType = EncryptRecTypes.EncryptVoip

                                            If OKFlag Then
                                                If RowChecked Then
                                                    'Add or change as needed
                                                    If HasRecord Then
                                                        'Update
                                                        If Not dbAccess.EncryptComms_Update(WorkRec) Then OKFlag = False

                                                    Else
                                                        'Add
                                                        If Not dbAccess.EncryptComms_Add(WorkRec) Then OKFlag = False
                                                    End If


                                                ElseIf HasRecord Then
                                                    'Clear only if there was already a record and there's nothing else in it
                                                    If (WorkRec.IsConfigured) Then          'Need to clear broadcast
                                                        'Clear broadcast key
                                                        If Not dbAccess.EncryptComms_Update(WorkRec) Then OKFlag = False

                                                    Else                                    'Delete, not other data or references for this record
                                                        ' The clone is emptied before the delete so that
                                                        ' SetRowValues afterwards shows the row with no
                                                        ' encryption and no key.
                                                        WorkRec.EncryptFlag = False
                                                        WorkRec.EncryptAudio = False
                                                        WorkRec.EncryptKey = String.Empty
                                                        If Not dbAccess.EncryptComms_Delete(Mac, EncryptRecTypes.EncryptVoip, IsUsed) Then OKFlag = False

                                                    End If

                                                End If

                                            End If

                                            'Saving this table requires an update
                                            If OKFlag Then
                                                ' Each saved change also marks the box as needing an
                                                ' update inside the same row transaction, so both
                                                ' commit or roll back together.
                                                If Not dbAccess.Boxes_SetUpdateRequired(True, Mac) Then OKFlag = False
                                            End If

                                            'Complete this record's individual transactions
                                            If Not OKFlag Then
                                                ' A failed step rolls back this row's transaction;
                                                ' rows already committed are left as they are.
                                                dbAccess.Transaction_Rollback()

                                            ElseIf Not dbAccess.Transaction_Commit() Then
                                                OKFlag = False

                                            Else
                                                ErrMsg = String.Empty
                                                ' Only committed rows reach MacList, which later
                                                ' drives AnyChanged and the main-form notices.
                                                MacList.Add(Mac)

                                                'Set the values for the Row in the display
                                                If Not SetRowValues(Row, WorkRec).Result Then ReloadNeeded = True

                                            End If

                                        End If

                                    End If

                                End If

                            Catch ex As Exception
                                OKFlag = False
                                ' Any exception in the row rolls back the row transaction and
                                ' marks the row failed.
                                dbAccess.Transaction_Rollback(ErrMsg)
                                Trace.WriteLine(ex.ToString())

                            Finally
                                ' One failed row fails the whole run, but the loop still goes on
                                ' with the rest.
                                If Not OKFlag Then FailFlag = True

                            End Try

                        Next

                        'Save last assigned status
                        If Not ForClear Then
                            ' Only an apply run marks the used cache entry as last assigned; this
                            ' happens even when rows failed or cancel was pressed, and with ID 0
                            ' when no key was selected.
                            dbAccess.EncryptCache_FlagLastAssigned(CacheID)
                        End If

                    Catch ex As Exception
                        FailFlag = True
                        Trace.WriteLine(ex.ToString())

                    Finally
                        'Commit the transaction
                        If Not dbAccess.Transaction_MultiEnd() Then
                            'Failed to update the database
                            FailFlag = True
                            'Reload on any failure so whatever data did get successfully saved is updated in the display
                            Call LoadData(False, UsedMacs)
                            ' Rows that committed before the outer end failed still count as
                            ' changes, so AnyChanged is set and the main display is asked to
                            ' refresh.
                            If (MacList.Count > 0) Then
                                Me.AnyChanged = True
                                'Something was updated in the database that succeeeded
                                'Request the tree to reload
                                Call frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                            End If

                        Else
                            'Successful update, refresh if needed
                            If (ReloadNeeded) Then
                                'Reload when a display row could not be updated
                                Call LoadData(False, UsedMacs)
                            End If

                            ' After a successful end, open views of the changed MACs are flagged
                            ' for update, and the time view is refreshed only when it is the
                            ' visible form.
                            If (MacList.Count > 0) Then
                                Me.AnyChanged = True
                                'Something was updated in the database that succeeeded
                                'Set update required for anything already open
                                Call frmMaine.DefInstance.SetListUpdateRequired(True, MacList)

                                'Request the time display to reload
                                If (frmMaine.DefInstance.GetCurrentVisibleForm() = GetType(frmTime).Name) Then
                                    Call frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                                End If

                            End If


                        End If

                        'Indicate whether there are any conflicts still existing
                        If (MacList.Count > 0) Then
                            ' The conflict check runs only when something was saved;
                            ' SetConflictsExist is only ever called to raise the flag, while the
                            ' local warning colour follows the result either way.
                            HasConflicts = dbAccess.EncryptComms_AnyConflicts()
                            If (HasConflicts) Then frmMaine.DefInstance.SetConflictsExist(True)
                            Call SetWarningColor(HasConflicts)
                        End If

                    End Try

                End If

            End If

        Catch ex As Exception
            ' Any exception escaping the outer block counts as failure.
            FailFlag = True
            Trace.WriteLine(ex.ToString())
        End Try

        'Did the update succeed
        AssignSettings = Not FailFlag

    End Function


    ''' <summary>
    ''' Rebuilds the key combo: a blank entry at index 0, then every local cache record, then any
    ''' in-use key from UsedKeys not already listed. The selection goes to the cache entry flagged
    ''' LastAssigned, else the most-used key from UsedKeys, else index 1; index 0 stays selected
    ''' only when the list holds nothing else. Returns False if the cache could not be read or
    ''' something threw.
    ''' </summary>
    Private Function FillKeyList(ByVal UsedKeys As Dictionary(Of String, dbEncryptCache)) As Boolean
        Dim iRes As Integer
        Dim iHigh As Integer
        Dim KeyStr As String
        Dim MaxKey As String = ""
        Dim MostUsed As Integer
        Dim CacheRec As dbEncryptCache
        Dim KeyIndexes As Dictionary(Of String, Integer)
        Dim AllRecs As List(Of dbEncryptCache) = Nothing
        Dim RetVal As Boolean

        Try
            RetVal = True
            ' 0 doubles as "no choice yet", since index 0 is the blank entry.
            iHigh = 0

            'Load any recently used keys into the list box for selection
            cboEncryptKey.BeginUpdate()
            cboEncryptKey.Items.Clear()
            'Add the blank key option
            cboEncryptKey.Items.Add(New clsItemForStrList("", "", 0))
            cboEncryptKey.SelectedIndex = 0

            'Track the name-index of added keys
            KeyIndexes = New Dictionary(Of String, Integer)

            'First, get all keys from the local cache and use the most recent one to set the current selection, if possible.
            If Not dbAccess.EncryptCache_GetAll(AllRecs) Then
                RetVal = False

            ElseIf (AllRecs.Count > 0) Then

                'Fill the key list
                For Each r As dbEncryptCache In AllRecs
                    iRes = cboEncryptKey.Items.Add(New clsItemForStrList(r.EncryptKey, r.EncryptGroup, r.KeyID))
                    ' KeyIndexes maps key text to its combo index, letting the UsedKeys pass skip
                    ' keys already listed and look up the most-used key's index.
                    KeyIndexes.Add(r.EncryptKey, iRes)

                    ' If several cache records are flagged, the last one in the list wins.
                    If (r.LastAssigned) Then iHigh = iRes
                Next

            End If

            If (UsedKeys IsNot Nothing) AndAlso (UsedKeys.Count > 0) Then
                'Add keys that might not be in the local cache                
                For Each keyKVP As KeyValuePair(Of String, dbEncryptCache) In UsedKeys
                    KeyStr = keyKVP.Key
                    CacheRec = keyKVP.Value

                    'Find the most-used key to use when there is no local cache
                    If (CacheRec.NumUsed > MostUsed) Then
                        MaxKey = KeyStr
                        MostUsed = CacheRec.NumUsed
                    End If

                    If Not KeyIndexes.ContainsKey(KeyStr) Then
                        'Add to the list
                        iRes = cboEncryptKey.Items.Add(New clsItemForStrList(CacheRec.EncryptKey, CacheRec.EncryptGroup, CacheRec.KeyID))
                        KeyIndexes.Add(CacheRec.EncryptKey, iRes)
                    End If
                Next

            End If

            'If there is no local cache selection, set the selection to the most-used entry or the first entry.
            If (iHigh = 0 AndAlso cboEncryptKey.Items.Count > 1) Then
                If String.IsNullOrWhiteSpace(MaxKey) Then
                    iHigh = 1
                ElseIf Not KeyIndexes.ContainsKey(MaxKey) Then
                    iHigh = 1
                Else
                    'Set to the key with the most used.
                    iHigh = KeyIndexes.Item(MaxKey)
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString())

        Finally
            'Set the edit key button
            Call SetupEditKeyButton()

            'Set the most common (selected) key
            If (iHigh >= 0 And iHigh < cboEncryptKey.Items.Count) Then
                cboEncryptKey.SelectedIndex = iHigh
            End If
            ' EndUpdate sits in the Finally so the combo resumes painting after BeginUpdate on
            ' every path.
            cboEncryptKey.EndUpdate()

        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns every row, or only rows whose check cell is True; an exception returns the rows
    ''' gathered so far, possibly none, which BeginAssignment reports as no devices.
    ''' </summary>
    Private Function GetGridRows(ByVal CheckedOnly As Boolean) As List(Of DataGridViewRow)
        Dim RetVal As New List(Of DataGridViewRow)

        Try
            For Each Row As DataGridViewRow In dg1.Rows
                If Not CheckedOnly Then
                    RetVal.Add(Row)

                ElseIf CType(Row.Cells(colCheck.Index).Value, Boolean) Then
                    RetVal.Add(Row)

                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Unknown codes, including the -1 sentinel, map to the blank image.
    ''' </summary>
    Private Function GetImageFromValue(ByVal ImageValue As Integer) As Image
        Dim RetVal As Image = m_ImageNone

        Try
            Select Case ImageValue
                Case IMAGE_CHECK
                    RetVal = m_ImageCheck

                Case IMAGE_WARN
                    RetVal = m_ImageWarn

                Case IMAGE_FAIL
                    RetVal = m_ImageFail

                Case Else
                    RetVal = m_ImageNone

            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return RetVal

    End Function



    ''' <summary>
    ''' Rebuilds the grid from the database, marshalling itself to the UI thread with a blocking
    ''' Invoke when called from the worker. Rows are built in a list, added in one AddRange, then
    ''' re-sorted on the previous sort column. CheckedMacs re-ticks rows after a reload. On
    ''' FirstLoad it also sets the form-level checkboxes from what devices already use and fills the
    ''' key list with per-device key counts.
    ''' </summary>
    Private Function LoadData(ByVal FirstLoad As Boolean, ByVal CheckedMacs As HashSet(Of String)) As Boolean
        Dim blRet As Boolean
        Dim HasConflicts As Boolean
        Dim Encrypted As Boolean
        Dim HasAudio As Boolean
        Dim IsSupported As Boolean
        Dim Mac As String
        Dim IPAddr As String
        Dim IPSeq As String
        Dim DevLevel As Version
        Dim BoxName As String
        Dim DevType As Integer
        Dim DevTypeDesc As String = ""
        Dim DevFeatures As FeatureSet
        Dim ResVals As ResultVals
        Dim EncryptKey As String
        Dim EncryptGroup As String
        Dim Row As DataGridViewRow
        Dim MyBox As dbBox
        Dim BoxRes As BoxConditions
        Dim AllBoxes As List(Of dbBox) = Nothing
        Dim AllFeatures As Dictionary(Of String, FeatureSet) = Nothing
        Dim AllDevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim AllEncryptComm As Dictionary(Of String, dbEncryptComms) = Nothing
        Dim UsedKeys As Dictionary(Of String, dbEncryptCache) = Nothing
        Dim RowList As List(Of DataGridViewRow)
        Dim ItemRows() As DataGridViewRow
        Dim cache As dbEncryptCache
        Dim FeatApps As List(Of FeatureTypes)
        Dim ECRec As dbEncryptComms
        Dim DefaultTexts As Boolean = False

        Try
            blRet = True

            If (Me.InvokeRequired) Then
                ' Invoke waits for the UI thread and returns its result, so a worker caller sees
                ' the real outcome.
                blRet = CType(Me.Invoke(New LoadDataDelegate(AddressOf LoadData), {FirstLoad, CheckedMacs}), Boolean)

            Else

                Try
                    ' The grid is hidden and its layout suspended while rows are cleared and
                    ' rebuilt; the Finally restores both.
                    dg1.Visible = False
                    dg1.SuspendLayout()
                    dg1.Rows.Clear()
                    UsedKeys = New Dictionary(Of String, dbEncryptCache)

                    ' Device types only feed the description column; when the dictionary is
                    ' Nothing the description stays empty.
                    dbAccess.DevTypes_GetAll(AllDevTypes)
                    'Only return enabled.  Disabled will not have a connection
                    BoxRes = New BoxConditions
                    BoxRes.UseScanState = True
                    ' Only boxes matching this scan state are loaded, and other boxes get no row.
                    BoxRes.ScanState = 4
                    If Not dbAccess.Boxes_GetAll(AllBoxes, BoxRes) Then
                        blRet = False
                    ElseIf (AllBoxes.Count > 0) Then

                        'get the aprropriate features according to the grouping for each type record
                        FeatApps = VoipDeviceInfo.DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.EncryptComms)

                        'Get and save all of the features for all mac addresses in the list of boxes
                        If Not dbAccess.Features_GetMultiSet(AllFeatures, FeatApps, Nothing, False) Then
                            blRet = False
                        End If

                        'Get all of the encryption communication values
                        If Not dbAccess.EncryptComms_GetAllType(EncryptRecTypes.EncryptVoip, AllEncryptComm) Then
                            blRet = False
                        End If

                        RowList = New List(Of DataGridViewRow)

                        'Loop through all the boxes discovered and create a list of rows
                        For Each MyBox In AllBoxes
                            Try
                                IPAddr = ""
                                BoxName = ""
                                DevTypeDesc = ""
                                ECRec = Nothing
                                cache = Nothing
                                DevFeatures = Nothing
                                IsSupported = False

                                Mac = MyBox.MacNum
                                DevType = MyBox.DevType
                                BoxName = MyBox.BoxName
                                IPAddr = MyBox.IPAddr
                                ' IPSeq is computed from the raw address before it may be blanked
                                ' below, and goes into the IP cell's tag for sorting.
                                IPSeq = DeviceSupport.BuildIPSeq(IPAddr)
                                DevLevel = MyBox.GetVersion()

                                If Not DeviceSupport.IsDefinedAddress(IPAddr) Then IPAddr = ""
                                ' Unnamed boxes show their MAC as the name.
                                If String.IsNullOrWhiteSpace(BoxName) Then BoxName = Mac

                                'Get the devtype descriptor
                                If (AllDevTypes IsNot Nothing) Then
                                    If AllDevTypes.ContainsKey(DevType) Then
                                        DevTypeDesc = AllDevTypes(DevType).Description
                                        DevTypeDesc = DEVINFO.BuildDevTypeDesc(DevTypeDesc, DevType, MyBox.OneWayFlag)
                                    End If
                                End If

                                'Get the features set for this MAC address
                                If (AllFeatures IsNot Nothing) Then
                                    If AllFeatures.ContainsKey(Mac) Then
                                        DevFeatures = AllFeatures(Mac)
                                    End If
                                End If

                                'Determine if this device is encryption-capable
                                IsSupported = DEVINFO(DevType).EncryptComms.HasFeature(DevFeatures, DevLevel)

                                'Get the currently saved encryption data for this deployed device
                                If (AllEncryptComm IsNot Nothing) Then
                                    If AllEncryptComm.ContainsKey(Mac) Then
                                        ECRec = AllEncryptComm(Mac)
                                    End If
                                End If

                                'Create the base row data
                                Row = New DataGridViewRow
                                Row.CreateCells(dg1)
                                ' Row.Tag carries the supported flag, which SetRowValues uses to
                                ' choose images and AssignSettings uses to decide writes.
                                Row.Tag = IsSupported
                                If (m_MinRowHeight > Row.MinimumHeight) Then Row.MinimumHeight = m_MinRowHeight

                                'Add the flags to the grid
                                Row.Cells(colCheck.Index).Value = False
                                ' After an assignment, UsedMacs arrives here so the rows the run
                                ' reached are ticked again.
                                If (CheckedMacs IsNot Nothing) Then
                                    If (CheckedMacs.Contains(Mac)) Then Row.Cells(colCheck.Index).Value = True
                                End If
                                Row.Cells(colName.Index).Value = BoxName
                                Row.Cells(colMac.Index).Value = Mac
                                Row.Cells(colIP.Index).Value = IPAddr
                                Row.Cells(colIP.Index).Tag = IPSeq
                                Row.Cells(colType.Index).Value = DevTypeDesc

                                ' With ECRec Nothing, SetRowValues shows the default record, so
                                ' devices without a saved record still get images, key and flag
                                ' cells.
                                ResVals = SetRowValues(Row, ECRec)
                                'Add in the results that were not set by SetRowValues
                                If Not ResVals.Result Then blRet = False

                                'Add the row to the list
                                RowList.Add(Row)

                                ' Encrypted becomes True if any device shows a check image or has
                                ' a saved record with encryption on, even an unsupported one;
                                ' HasAudio likewise needs both encryption and audio.
                                If ResVals.EncryptImage = IMAGE_CHECK Then
                                    Encrypted = True
                                ElseIf ECRec IsNot Nothing Then
                                    If (ECRec.EncryptFlag) Then Encrypted = True
                                End If
                                If (ResVals.AudioImage = IMAGE_CHECK) Then
                                    HasAudio = True
                                ElseIf ECRec IsNot Nothing Then
                                    If ECRec.EncryptFlag And ECRec.EncryptAudio Then HasAudio = True
                                End If

                                'Add to used keys
                                If (FirstLoad) Then
                                    EncryptKey = ResVals.EncryptKey
                                    EncryptGroup = ResVals.EncryptGroup

                                    ' Only entries with both a key and a group are counted.
                                    ' Example: three devices using key K give one UsedKeys entry
                                    ' with NumUsed 3.
                                    If (Not String.IsNullOrWhiteSpace(EncryptKey) And Not String.IsNullOrWhiteSpace(EncryptGroup)) Then
                                        If UsedKeys.TryGetValue(EncryptKey, cache) Then
                                            'Increment the number of devices that use this key value
                                            cache.NumUsed += 1
                                        Else
                                            'Add the new key
                                            cache = New dbEncryptCache
                                            cache.EncryptKey = EncryptKey
                                            cache.EncryptGroup = EncryptGroup
                                            cache.NumUsed = 1
                                            UsedKeys.Add(EncryptKey, cache)
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                blRet = False
                                Trace.WriteLine(ex.ToString())

                            Finally
                                ' One unsupported device, or one whose row threw before support
                                ' was known, is enough to show the not-supported notice.
                                If (Not IsSupported) Then DefaultTexts = True
                            End Try

                        Next

                        'Add all rows to the DataGridView
                        If (RowList.Count > 0) Then
                            ItemRows = RowList.ToArray()
                            dg1.Rows.AddRange(ItemRows)

                            ' The previous sort column and direction are reapplied; with no
                            ' earlier sort, rows go in by name ascending.
                            If dg1.SortedColumn Is Nothing Then
                                'Default sort
                                dg1.Sort(colName, ComponentModel.ListSortDirection.Ascending)

                            ElseIf (dg1.SortOrder = System.Windows.Forms.SortOrder.Descending) Then
                                'Stay on the last sorted column
                                dg1.Sort(dg1.SortedColumn, ComponentModel.ListSortDirection.Descending)

                            Else
                                dg1.Sort(dg1.SortedColumn, ComponentModel.ListSortDirection.Ascending)
                            End If

                        End If


                    End If

                Catch ex As Exception
                    blRet = False
                    Trace.WriteLine(ex.ToString())

                Finally
                    dg1.ResumeLayout()
                    dg1.Visible = True

                    ' Buttons follow the row count, so an empty grid disables the select, apply
                    ' and clear commands.
                    SetupButtons()
                    pbNotSupported.Visible = DefaultTexts
                    lblNotSupported.Visible = DefaultTexts

                    If (FirstLoad) Then
                        chkEncryptFlag.Checked = Encrypted
                        ' With no encrypted devices the audio box defaults to ticked;
                        ' SetupMainControls then keeps it disabled until encryption is ticked.
                        chkEncryptAudio.Checked = If(Encrypted, HasAudio, True)
                        SetupMainControls()
                        FillKeyList(UsedKeys)
                    End If

                    ' The conflict warning is refreshed on every load, not only the first.
                    HasConflicts = dbAccess.EncryptComms_AnyConflicts()
                    SetWarningColor(HasConflicts)

                End Try

            End If

        Catch ex As Exception
            blRet = False
            Trace.WriteLine(ex.ToString())

        End Try

        LoadData = blRet

    End Function

    ''' <summary>
    ''' Called on the UI thread just before the worker starts: clears any old cancel request,
    ''' disables the grid so rows cannot be edited mid-run, and shows Cancel, the progress text and
    ''' the wait cursor.
    ''' </summary>
    Private Sub SetEnvironmentActive(ByVal ForClear As Boolean)
        Try
            'Show the "long operation" cursor
            m_Active = True
            m_CancelPressed = False
            dg1.Enabled = False
            cmdCancel.Visible = True

            If ForClear Then
                UpdateStatusBarMsg("Clearing encryption settings...", WORK_COLOR)
            Else
                UpdateStatusBarMsg("Applying encryption settings...", WORK_COLOR)
            End If
            Me.Cursor = Cursors.WaitCursor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Undoes SetEnvironmentActive; it is reached from the worker's callback, so it blocks on
    ''' Invoke to run on the UI thread.
    ''' </summary>
    Private Sub SetEnvironmentNormal(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            If (Me.InvokeRequired) Then
                Me.Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal), {msgStr, msgColor})

            Else
                '"Enable" the interface
                Try
                    dg1.Enabled = True
                    cmdCancel.Visible = False
                    UpdateStatusBarMsg(msgStr, msgColor)

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())

                Finally
                    ' The flags and cursor are reset in the Finally, so a status-update error does
                    ' not leave the form busy.
                    Me.Cursor = Cursors.Default
                    m_CancelPressed = False
                    m_Active = False
                End Try

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row's image and text cells from a record, writing a cell only when its stored
    ''' value differs, and reports what it showed through ResultVals. A Nothing record means default
    ''' settings. From the worker it marshals itself with a blocking Invoke, so the caller still
    ''' gets the returned values.
    ''' </summary>
    Private Function SetRowValues(ByVal dgRow As DataGridViewRow, ByVal Rec As dbEncryptComms) As ResultVals
        Dim blRet As Boolean
        Dim IntChk As Integer
        Dim KeyVal As String
        Dim GrpHex As String
        Dim OldImg As Integer
        Dim OldVal As String
        Dim Supported As Boolean
        Dim OldKey As String
        Dim OldGrp As String
        Dim Changed As Boolean
        Dim RetVals As New ResultVals

        Try
            blRet = True

            If (Me.InvokeRequired) Then
                RetVals = CType(Me.Invoke(New SetRowValuesDelegate(AddressOf SetRowValues), {dgRow, Rec}), ResultVals)

            Else
                Try
                    If dgRow Is Nothing Then
                        blRet = False

                    Else
                        'Set defaults in the record if it does not exist
                        If (Rec Is Nothing) Then
                            Rec = New dbEncryptComms
                            modDefaultVIP.InitDefaults(Rec, String.Empty, EncryptRecTypes.EncryptVoip)
                        End If

                        'Set the encrypted image
                        Supported = CType(dgRow.Tag, Boolean)
                        If (Rec.EncryptFlag) Then
                            If Supported Then
                                IntChk = IMAGE_CHECK
                            Else
                                IntChk = IMAGE_FAIL
                            End If
                        Else
                            If Not Supported Then
                                IntChk = IMAGE_WARN
                            Else
                                IntChk = IMAGE_NONE
                            End If
                        End If

                        If (dgRow.Cells(colEncrypt.Index).Tag Is Nothing) Then
                            ' -1 matches no image code, so a fresh row always gets its image
                            ' written.
                            OldImg = -1
                        Else
                            OldImg = CType(dgRow.Cells(colEncrypt.Index).Tag, Integer)
                        End If
                        If OldImg <> IntChk Then
                            dgRow.Cells(colEncrypt.Index).Value = GetImageFromValue(IntChk)
                            dgRow.Cells(colEncrypt.Index).Tag = IntChk
                        End If
                        RetVals.EncryptImage = IntChk

                        'Set the audio check image
                        If (Rec.EncryptFlag) AndAlso (Rec.EncryptAudio) Then
                            If Supported Then
                                IntChk = IMAGE_CHECK
                            Else
                                IntChk = IMAGE_FAIL
                            End If
                        Else
                            IntChk = IMAGE_NONE
                        End If

                        If (dgRow.Cells(colAudio.Index).Tag Is Nothing) Then
                            OldImg = -1
                        Else
                            OldImg = CType(dgRow.Cells(colAudio.Index).Tag, Integer)
                        End If
                        If OldImg <> IntChk Then
                            dgRow.Cells(colAudio.Index).Value = GetImageFromValue(IntChk)
                            dgRow.Cells(colAudio.Index).Tag = IntChk
                        End If
                        RetVals.AudioImage = IntChk

                        'Set the Key Fields if not set or not matching
                        KeyVal = Rec.EncryptKey
                        If (String.IsNullOrWhiteSpace(KeyVal)) Then
                            KeyVal = String.Empty
                            GrpHex = String.Empty
                        Else
                            ' The group column is derived from the key text, not read from the
                            ' record.
                            GrpHex = VIP102BTool.VoipComm.VoipEncryptor.GetGroupHexFromKey(KeyVal)
                        End If

                        Changed = False
                        OldKey = CType(dgRow.Cells(colKeyValue.Index).Value, String)
                        OldGrp = CType(dgRow.Cells(colKeyGroup.Index).Value, String)
                        ' A fresh row has Nothing in these cells, so both get written.
                        If (OldKey Is Nothing) Or (OldGrp Is Nothing) Then
                            Changed = True
                        ElseIf (StrComp(OldKey, KeyVal) <> 0) Then
                            Changed = True
                        ElseIf (StrComp(OldGrp, GrpHex) <> 0) Then
                            Changed = True
                        End If

                        If (Changed) Then
                            dgRow.Cells(colKeyGroup.Index).Value = GrpHex
                            dgRow.Cells(colKeyValue.Index).Value = KeyVal
                        End If
                        RetVals.EncryptGroup = GrpHex
                        RetVals.EncryptKey = KeyVal

                        'Set the flags fields if not set or not matching
                        Changed = False
                        OldVal = CType(dgRow.Cells(colEncryptFlag.Index).Value, String)
                        If (OldVal Is Nothing) Then
                            Changed = True
                        ElseIf (StringToBool(OldVal) <> Rec.EncryptFlag) Then
                            Changed = True
                        End If
                        If (Changed) Then
                            ' Flags are stored as text; AssignSettings reads them back with
                            ' StringToBool to detect changes.
                            dgRow.Cells(colEncryptFlag.Index).Value = BoolToString(Rec.EncryptFlag)
                        End If

                        Changed = False
                        OldVal = CType(dgRow.Cells(colAudioFlag.Index).Value, String)
                        If (OldVal Is Nothing) Then
                            Changed = True
                        ElseIf (StringToBool(OldVal) <> Rec.EncryptAudio) Then
                            Changed = True
                        End If
                        If (Changed) Then
                            dgRow.Cells(colAudioFlag.Index).Value = BoolToString(Rec.EncryptAudio)
                        End If

                    End If

                Catch ex As Exception
                    blRet = False
                    Trace.WriteLine(ex.ToString())

                Finally
                    ' Result is set in the Finally, so a row that threw reports False while fields
                    ' already filled keep their values.
                    RetVals.Result = blRet

                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return RetVals
    End Function

    Private Sub SetWarningColor(ByVal HasConflicts As Boolean)
        Try
            If Me.InvokeRequired Then
                ' BeginInvoke posts the call to the UI thread without waiting, so the worker does
                ' not block on the colour change.
                Me.BeginInvoke(New SetWarningColorDelegate(AddressOf SetWarningColor), {HasConflicts})

            Else
                If (HasConflicts) Then
                    lblWarning.ForeColor = Color.Red
                Else
                    lblWarning.ForeColor = SystemColors.ControlText
                End If

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetupButtons()
        Try
            Dim HasGrid As Boolean

            HasGrid = (dg1.Rows.Count > 0)

            ' Every selection and apply/clear command needs at least one row.
            cmdAll.Enabled = HasGrid
            cmdNone.Enabled = HasGrid
            cmdApplyAll.Enabled = HasGrid
            cmdApplySelected.Enabled = HasGrid
            cmdClearAll.Enabled = HasGrid
            cmdClearSelected.Enabled = HasGrid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function SetupDeviceList() As Boolean
        Dim blRet As Boolean
        Dim tmpStyle As DataGridViewCellStyle

        Try
            blRet = True
            ' Rows come only from LoadData; the user cannot add blank rows.
            dg1.AllowUserToAddRows = False      'manual add only

            tmpStyle = New DataGridViewCellStyle
            tmpStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            colEncrypt.HeaderCell.Style = tmpStyle
            colAudio.HeaderCell.Style = tmpStyle

            ' 50 is scaled by the DPI factor accumulated so far.
            colEncrypt.MinimumWidth = m_Scaler.ScaleWidthByCurrent(50)
            colAudio.MinimumWidth = m_Scaler.ScaleWidthByCurrent(50)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            blRet = False
        End Try

        Return blRet

    End Function

    ''' <summary>
    ''' More than one item means at least one real key beyond the blank entry at index 0.
    ''' </summary>
    Private Sub SetupEditKeyButton()
        Try
            'Set whether the edit key button is obtainable
            If (cboEncryptKey.Items.Count > 1) Then
                cmdEditKey.Enabled = True
            Else
                cmdEditKey.Enabled = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function SetupImages() As Boolean
        Dim blRet As Boolean

        Try
            ' The large and small sets differ in images, minimum row height (36 against 20) and
            ' status-strip image size (32 against 16).
            If m_Scaler.UseLargeImages Then
                ' The blank image is an icon resource converted to a bitmap; the other images are
                ' used as they are.
                m_ImageNone = My.Resources.BlankIconLarge.ToBitmap()
                m_ImageWarn = My.Resources.WarningLarge
                m_ImageFail = My.Resources.WarningRedLarge
                m_ImageCheck = My.Resources.GreenCheckLarge

                m_MinRowHeight = 36
                cmdAddKey.Image = My.Resources.GreenPlusLarge
                cmdEditKey.Image = My.Resources.PencilLarge
                pbNotSupported.Image = My.Resources.WarningLarge

                StatusStrip1.ImageScalingSize = New Size(32, 32)
                cmdCancel.Image = My.Resources.CancelLarge


            Else
                m_ImageNone = My.Resources.BlankIconSmall.ToBitmap()
                m_ImageWarn = My.Resources.WarningSmall
                m_ImageFail = My.Resources.WarningRedSmall
                m_ImageCheck = My.Resources.GreenCheckSmall

                m_MinRowHeight = 20
                cmdAddKey.Image = My.Resources.GreenPlusSmall
                cmdEditKey.Image = My.Resources.PencilSmall
                pbNotSupported.Image = My.Resources.WarningSmall

                StatusStrip1.ImageScalingSize = New Size(16, 16)
                cmdCancel.Image = My.Resources.CancelSmall

            End If

            blRet = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            blRet = False
        End Try

        Return blRet
    End Function

    Private Sub SetupMainControls()
        Try
            'Do any sub-setting that the key settings change

            'Also setting the Encrypt Flag
            If chkEncryptFlag.Checked Then
                ' Audio encryption can only be chosen while encryption itself is ticked.
                chkEncryptAudio.Enabled = True

            Else
                chkEncryptAudio.Enabled = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateStatusBarMsg(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            If Me.InvokeRequired Then
                ' Off the UI thread the call is posted without waiting, so the worker goes on at
                ' once.
                Me.BeginInvoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg), {msgStr, msgColor})

            Else
                If String.IsNullOrWhiteSpace(msgStr) Then
                    ' Empty or whitespace text is shown as a single space, and the colour is
                    ' applied in both cases.
                    StatusLabelMsg.Text = " "

                Else
                    StatusLabelMsg.Text = msgStr
                End If
                StatusLabelMsg.ForeColor = msgColor

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Carries what SetRowValues displayed: the two image codes, the key and group, and whether it
    ''' finished; -1 image codes mean the row was not processed.
    ''' </summary>
    Private Class ResultVals

        Public Sub New()
            Result = False
            EncryptImage = -1
            AudioImage = -1
            EncryptKey = String.Empty
            EncryptGroup = String.Empty
        End Sub

        Public Property Result As Boolean
        Public Property EncryptImage As Integer
        Public Property AudioImage As Integer
        Public Property EncryptKey As String
        Public Property EncryptGroup As String
    End Class

    ''' <summary>
    ''' Must match AssignSettings exactly, including the ByRef flag, so EndInvoke can hand ForClear
    ''' back to AssignComplete.
    ''' </summary>
    Private Delegate Function AssignSettingsDelegate(ByVal CacheID As Integer, ByVal Rec As dbEncryptComms, ByVal Rows As List(Of DataGridViewRow), ByRef ForClear As Boolean) As Boolean
    ''' <summary>
    ''' This and the delegates below are used to re-run their methods on the UI thread through
    ''' Invoke or BeginInvoke.
    ''' </summary>
    Private Delegate Function LoadDataDelegate(ByVal FirstLoad As Boolean, ByVal CheckedMacs As HashSet(Of String)) As Boolean
    Private Delegate Sub SetEnvNormalDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    Private Delegate Function SetRowValuesDelegate(ByVal dgRow As DataGridViewRow, ByVal Rec As dbEncryptComms) As ResultVals
    Private Delegate Sub SetWarningColorDelegate(ByVal HasConflicts As Boolean)
    Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)
End Class
