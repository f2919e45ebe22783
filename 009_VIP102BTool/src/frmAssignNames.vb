Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Friend Class frmAssignNames
    Const MAX_NUMBER_LEN As Integer = 4
    Private m_ListSorter As clsListViewSorter       'class used to sort listview control
    Private m_ResultFont As Font                    'font used for result items
    Private m_MaxNameLength As Integer
    Private m_AreAssigning As Boolean
    Private m_StopPressed As Boolean

    Public Property AnyAssigned As Boolean = False      'indicates if any names could be successfully assigned

    ''' <summary>
    ''' The base scaling does not change ListView column widths, so they are scaled by the same
    ''' factor here.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmAssignNames_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            'create object for sorting listview
            m_ListSorter = New clsListViewSorter
            ' The list is sorted by device type by default.
            m_ListSorter.ColumnForSort = chType.Index
            'create fonts to use for result items
            m_ResultFont = New Font(lv1.Font, FontStyle.Bold)
            'set max length for name
            m_MaxNameLength = 19
            'set max length of various text entry fields
            txtStartNum.MaxLength = MAX_NUMBER_LEN
            ' The prefix limit leaves room for the separating space and the longest number: 19 - 4
            ' - 1 = 14. So a 14-character prefix plus " 9999" is exactly 19 characters.
            txtPrefix.MaxLength = m_MaxNameLength - MAX_NUMBER_LEN - 1
            'populate combobox
            cboMinNumberLen.Items.Clear()
            For i = 1 To MAX_NUMBER_LEN
                cboMinNumberLen.Items.Add(i)
            Next
            ' The default is a minimum length of 1, which means no zero padding.
            cboMinNumberLen.SelectedIndex = 0
            'fill listview control
            FillList(False, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' This runs even if loading failed, so the buttons match however many items were
            ' loaded.
            AnyAssigned = False
            SetEnvironmentNormal()
        End Try
    End Sub

    Private Sub frmAssignNames_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Closing is blocked while the worker is still writing results into this form's
            ' controls.
            If m_AreAssigning Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Dim i As ListViewItem

        Try
            'make sure we can check all
            If Not m_AreAssigning AndAlso lv1.CheckedItems.Count <> lv1.Items.Count Then
                Try
                    lv1.BeginUpdate()
                    For Each i In lv1.Items
                        If Not i.Checked Then
                            i.Checked = True
                        End If
                    Next i
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    lv1.EndUpdate()
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAssign.Click
        Dim ValsOk As Boolean
        Dim Prefix As String
        Dim StartNum As Integer
        Dim MacNum As String
        Dim ItemData As AssignNameItem
        Dim lvItem As ListViewItem
        Dim Items As List(Of AssignNameItem)
        Dim MinNumberLen As Integer
        Dim VarTemp As String                       'temp variable

        Try
            'make sure we can begin assigning
            If Not m_AreAssigning Then
                'init the user selected values
                ValsOk = True
                Prefix = ""
                StartNum = 1

                'create list of items the user has selected so we do not have to work with GUI control during assign
                Items = New List(Of AssignNameItem)
                ' The combo box holds 1 to MAX_NUMBER_LEN in order, so index 0 means a minimum
                ' length of 1.
                MinNumberLen = cboMinNumberLen.SelectedIndex + 1
                'make sure valid prefix is provided by user
                If ValsOk Then
                    ' The cleaned prefix is written back so the user sees exactly what will be
                    ' used.
                    Prefix = modUtility.FixStringForTool(txtPrefix.Text)
                    txtPrefix.Text = Prefix
                    If Prefix.Length = 0 Then
                        ValsOk = False
                        MsgBox("A valid prefix must be entered that will be used.", vbExclamation + vbOKOnly, "Prefix Required")
                        txtPrefix.Focus()
                    End If
                End If
                'make sure valid starting number is provided
                If ValsOk Then
                    ' Empty or non-digit text is rejected. Zero is accepted. At most four digits
                    ' are allowed, so the value always fits an Integer.
                    VarTemp = Trim(txtStartNum.Text)
                    If VarTemp.Length = 0 Then
                        ValsOk = False
                    ElseIf Not modUtility.AllDigits(VarTemp) Then
                        ValsOk = False
                    Else
                        StartNum = CInt(Val(VarTemp))
                    End If
                    If Not ValsOk Then
                        MsgBox("A valid starting number must be entered that will be used.", vbExclamation + vbOKOnly, "Starting Number Required")
                        txtStartNum.Focus()
                    End If
                End If
                If ValsOk Then
                    'make sure at least one item has been selected by the user on the listview control
                    For Each lvItem In lv1.Items
                        If lvItem.Checked Then
                            MacNum = lvItem.SubItems(chMac.Index).Text
                            ItemData = New AssignNameItem
                            ItemData.MacNum = MacNum
                            ItemData.lvItem = lvItem
                            Items.Add(ItemData)
                        End If
                    Next lvItem
                    If Items.Count = 0 Then
                        ValsOk = False
                        MsgBox("The devices that will receive a name assignment must be selected.", vbExclamation + vbOKOnly, "Devices Required")
                    End If
                End If
                'complete action if valid info
                If ValsOk Then
                    If MsgBox("Names will be assigned to selected devices.  Do you want to continue?", vbQuestion + vbYesNo, "Assign Names") = vbYes Then
                        'assign names in background
                        SetEnvironmentWorking()
                        ' Result colors and fonts from a previous run are cleared before the new
                        ' run starts.
                        ResetItems()
                        'assign the selected names (if any)
                        Try
                            Dim worker As New AssignNamesDelegate(AddressOf AssignNames)
                            ' AssignNames runs on a thread-pool thread, and AssignComplete is
                            ' called on that same thread when it finishes. That is why the UI
                            ' updates below go through Invoke or BeginInvoke. The False fills the
                            ' ByRef CommitFail slot; the real value comes back through EndInvoke.
                            worker.BeginInvoke(Items, Prefix, StartNum, MinNumberLen, False, AddressOf AssignComplete, Nothing)
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                            SetEnvironmentNormal()
                            MsgBox("Names could not be assigned to the selected devices at this time.", vbExclamation + vbOKOnly, "Error")
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            If Not m_AreAssigning Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Dim i As ListViewItem
        Try
            'make sure we can uncheck all
            If Not m_AreAssigning AndAlso lv1.CheckedItems.Count > 0 Then
                Try
                    lv1.BeginUpdate()
                    For Each i In lv1.Items
                        If i.Checked Then
                            i.Checked = False
                        End If
                    Next i
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    lv1.EndUpdate()
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Try
            ' The worker checks this flag before each item. The current item finishes, and the
            ' remaining items are left unmarked.
            m_StopPressed = True
            ' This prevents repeated presses. SetEnvironmentNormal resets both the flag and the
            ' button.
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            If Not m_AreAssigning Then
                If e.Column = chAddr.Index Then
                    'use special sort for number-based columns
                    m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
                Else
                    m_ListSorter.SortOnColumnClick(lv1, e.Column)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
        Try
            ' FillList sets lv1.Enabled to False while it refills the list. That lets its own
            ' lvItem.Checked = True after a commit failure go through even though m_AreAssigning
            ' is still True. User clicks during an assignment happen while the list is enabled, so
            ' they are reverted.
            If m_AreAssigning And lv1.Enabled Then
                'user can not change selection state while checker is running
                'the change should Not be allowed
                e.NewValue = e.CurrentValue
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtPrefix_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrefix.KeyPress
        Try
            'allow only valid tool string input
            Dim nKey As Integer = AscW(e.KeyChar)
            ' A key value of zero after this call means the character is rejected.
            modUtility.Allow_ToolString_Only(nKey)
            If nKey = 0 Then
                'handled
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            'don't allow problem char to go through
            e.Handled = True
        End Try
    End Sub

    Private Sub txtStartNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStartNum.KeyPress
        Try
            'allow only digits to go through
            Dim nKey As Integer = AscW(e.KeyChar)
            ' A key value of zero after this call means the character is not a digit and is
            ' rejected.
            modUtility.Allow_Digits_Only(nKey)
            If nKey = 0 Then
                'handled
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            'don't allow problem char to go through
            e.Handled = True
        End Try
    End Sub

    Private Sub AssignComplete(ByVal ar As IAsyncResult)
        Dim CommitFail As Boolean

        Try
            'get result
            If Not DirectCast(DirectCast(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, AssignNamesDelegate).EndInvoke(CommitFail, ar) Then
                'notify user of the problem
                ShowFailure(CommitFail)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The form is returned to its normal state even if EndInvoke throws; otherwise Close
            ' and Assign would stay disabled.
            SetEnvironmentNormal()
        End Try
    End Sub

#Region "Assign Private Items"
    ''' <summary>
    ''' This is a snapshot of the checked rows taken on the UI thread before the worker starts.
    ''' </summary>
    Private Class AssignNameItem
        Public Property MacNum As String = ""
        Public Property lvItem As ListViewItem = Nothing
    End Class

    ''' <summary>
    ''' CommitFail is returned by reference and reaches AssignComplete through EndInvoke.
    ''' </summary>
    Private Delegate Function AssignNamesDelegate(ByVal AssignItems As List(Of AssignNameItem),
                                                  ByVal Prefix As String,
                                                  ByVal StartNum As Integer,
                                                  ByVal MinNumberLen As Integer,
                                                  ByRef CommitFail As Boolean) As Boolean

#End Region

    ''' <summary>
    ''' Assigns the names provided by the user
    ''' </summary>
    ''' <param name="AssignItems">List of items to assign names to</param>
    ''' <param name="Prefix">Prefix used for all assignments</param>
    ''' <param name="StartNum">Starting number to be used in name</param>
    ''' <param name="MinNumberLen">Min length for the number that is used in the name</param>
    ''' <param name="CommitFail">If there is a failure, provides indication if it was in the commit of the data</param>
    ''' <returns>True if all assignments could be made; otherwise false</returns>
    ''' <remarks></remarks>
    Private Function AssignNames(ByVal AssignItems As List(Of AssignNameItem),
                                 ByVal Prefix As String,
                                 ByVal StartNum As Integer,
                                 ByVal MinNumberLen As Integer,
                                 ByRef CommitFail As Boolean) As Boolean
        Dim ResultFinal As Boolean
        Dim MacNum As String
        Dim SetNum As Integer
        Dim SetNumStr As String
        Dim NewName As String = ""
        Dim TransactionID As String = ""
        Dim ItemOk As Boolean
        Dim HostSet As Boolean
        Dim RemoteSet As Boolean
        Dim PanelSet As Boolean
        Dim AssignedAny As Boolean
        Dim HostSetAny As Boolean
        Dim RemoteSetAny As Boolean
        Dim PanelSetAny As Boolean
        Dim anyfail As Boolean
        Dim AssignItem As AssignNameItem
        Dim FailItems As HashSet(Of String)

        Try
            'init the failure state
            anyfail = False
            CommitFail = False
            SetNum = StartNum
            'create the set of items that are successful, these should be the only ones left checked until the end of the assign so indexing is not a problem
            FailItems = New HashSet(Of String)
            'start the transaction
            If Not dbAccess.Transaction_MultiBegin() Then
                'failed to init multi transaction
                anyfail = True
            Else
                Try
                    'loop through the provided items
                    For Each AssignItem In AssignItems
                        ' Every selected item goes into FailItems before the stop check, including
                        ' items skipped after Stop. If Transaction_MultiEnd fails, FillList can
                        ' then re-check and mark all of them.
                        FailItems.Add(AssignItem.lvItem.Name)
                        If Not m_StopPressed Then
                            Try
                                'init variables used for each item 
                                TransactionID = ""
                                NewName = ""
                                SetNumStr = ""
                                ItemOk = True
                                AssignedAny = False
                                HostSet = False
                                RemoteSet = False
                                PanelSet = False
                                MacNum = AssignItem.MacNum
                                'create the number for this specific item
                                SetNumStr = SetNum
                                If SetNumStr.Length < MinNumberLen Then
                                    SetNumStr = modUtility.LeadingZeros(SetNumStr, MinNumberLen)
                                End If
                                ' The number can outgrow four digits part way through a batch. For
                                ' example, starting at 9999 with two items, the second gets 10000
                                ' (five digits) and fails. Every later item fails too, because
                                ' SetNum keeps increasing.
                                If SetNumStr.Length > MAX_NUMBER_LEN Then
                                    ItemOk = False
                                Else
                                    'create the new name
                                    NewName = Prefix & " " & SetNumStr
                                    'validate the new name
                                    If NewName.Length > m_MaxNameLength Then
                                        ItemOk = False
                                    Else
                                        'get the transaction started
                                        If Not dbAccess.Transaction_Begin(TransactionID) Then
                                            ItemOk = False
                                        Else
                                            If ItemOk Then
                                                'assign the name
                                                If Not dbAccess.Boxes_SetNameWithSynch(MacNum, NewName, HostSet, RemoteSet, PanelSet) Then
                                                    ItemOk = False
                                                End If
                                            End If
                                            If ItemOk Then
                                                'update the record
                                                If Not dbAccess.Boxes_SetUpdateRequired(True, MacNum) Then
                                                    ItemOk = False
                                                End If
                                            End If
                                            If Not ItemOk Then
                                                'rollback the transaction
                                                dbAccess.Transaction_Rollback()
                                            Else
                                                'commit the transaction
                                                If Not dbAccess.Transaction_Commit() Then
                                                    ItemOk = False
                                                Else
                                                    ' Cleared once committed, so the Catch below does
                                                    ' not pass this committed transaction's ID to
                                                    ' Transaction_Rollback.
                                                    TransactionID = ""
                                                    'success!
                                                    AssignedAny = True
                                                    ' True if at least one item committed. AnyAssigned
                                                    ' is set from it only when Transaction_MultiEnd also
                                                    ' succeeds.
                                                    ResultFinal = True
                                                    If HostSet Then
                                                        HostSetAny = True
                                                    End If
                                                    If RemoteSet Then
                                                        RemoteSetAny = True
                                                    End If
                                                    If PanelSet Then
                                                        PanelSetAny = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                anyfail = True
                                'if the transaction was started then roll it back
                                dbAccess.Transaction_Rollback(TransactionID)
                                Trace.WriteLine(ex.ToString)
                            Finally
                                ' This runs for every item that was attempted, whether it
                                ' succeeded, failed validation or threw. A failed item still uses
                                ' up its number. For example, with start 1, if the second item
                                ' fails, the others are named 1 and 3. Items skipped after Stop
                                ' get no number and no result mark.
                                If Not AssignedAny Then
                                    'failure on this item
                                    anyfail = True
                                End If
                                'increment the index for the next use of the name
                                SetNum += 1
                                'set the result of the item
                                SetItemResult(AssignItem.lvItem, AssignedAny, NewName)
                            End Try
                        End If 'check for stop pressed
                    Next AssignItem
                    'set for update once all items are done
                    If HostSetAny Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.BoxList)
                    End If
                    If RemoteSetAny Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.CodeList)
                    End If
                    If PanelSetAny Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList)
                    End If
                Catch ex As Exception
                    'a problem with the transaction
                    anyfail = True
                    Trace.WriteLine(ex.ToString)
                Finally
                    'End the multi transaction
                    If dbAccess.Transaction_MultiEnd() Then
                        If ResultFinal Then
                            AnyAssigned = True
                        End If
                    Else
                        anyfail = True
                        CommitFail = True
                        FillList(True, FailItems)
                    End If
                End Try
            End If
            ' True only if the multi transaction started and ended and every attempted item
            ' committed. Items skipped after Stop do not count as failures.
            Return Not anyfail
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Any unexpected error is reported as a failed batch, with CommitFail left as set so
            ' far.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the listview control with items
    ''' </summary>
    ''' <returns>true if successful; otherwise false</returns>
    ''' <remarks></remarks>
    Private Delegate Function FillListDelegate(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
    Private Function FillList(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
        Dim result As Boolean
        Dim Boxes As List(Of dbBox)
        Dim DevBox As dbBox
        Dim MacNum As String
        Dim IpNum As String
        Dim IpSeq As String
        Dim DevTypes As Dictionary(Of Integer, dbDevType)
        Dim TypeNum As Integer
        Dim TypeStr As String
        Dim Version As Version
        Dim lvItem As ListViewItem
        Dim BoxConditions As BoxConditions

        Try
            result = True
            If lv1.InvokeRequired Then
                ' The call is marshalled to the UI thread and waits for it, so the result reaches
                ' the worker thread that called it.
                If Not lv1.Invoke(New FillListDelegate(AddressOf FillList), CommitFail, FailItems) Then
                    result = False
                End If
            Else
                Try
                    'clear the items
                    lv1.Items.Clear()
                    lv1.BeginUpdate()
                    ' While lv1 is disabled, lv1_ItemCheck lets programmatic check changes
                    ' through.
                    lv1.Enabled = False
                    'temporarily disable the sorter
                    lv1.ListViewItemSorter = Nothing
                    If FailItems Is Nothing Then
                        FailItems = New HashSet(Of String)
                    End If
                    'only fill valid names from the records
                    BoxConditions = New VoipDataAccess.DataSupport.BoxConditions
                    BoxConditions.UseScanState = True
                    BoxConditions.ScanState = 4
                    If Not dbAccess.Boxes_GetAll(Boxes, BoxConditions) Then
                        result = False
                    Else
                        If Boxes.Count > 0 Then
                            'get the device types so we can get the type desc
                            dbAccess.DevTypes_GetAll(DevTypes)
                            For Each DevBox In Boxes
                                TypeStr = ""
                                TypeNum = DevBox.DevType
                                Version = DevBox.GetVersion
                                ' Only device types with a separate host name at this firmware
                                ' version, whose box name is not used as the host, are listed.
                                If DEVINFO(TypeNum).SeparateHost.HasFeature(Version) And Not DEVINFO(TypeNum).BoxNameAsHost Then
                                    'both items must not have exceeded the supported length
                                    If DEVINFO(TypeNum).BoxNameLen >= m_MaxNameLength Then
                                        MacNum = DevBox.MacNum
                                        IpNum = DevBox.IPAddr
                                        ' The sequence key is built from the stored address before
                                        ' an undefined address is blanked for display.
                                        IpSeq = DeviceSupport.BuildIPSeq(IpNum)
                                        If Not DeviceSupport.IsDefinedAddress(IpNum) Then
                                            IpNum = ""
                                        End If
                                        ' DevTypes may be Nothing if DevTypes_GetAll fails. The
                                        ' type column is then left blank rather than stopping the
                                        ' fill.
                                        If Not DevTypes Is Nothing Then
                                            If DevTypes.ContainsKey(TypeNum) Then
                                                TypeStr = DevTypes(TypeNum).Description
                                                TypeStr = DEVINFO.BuildDevTypeDesc(TypeStr, TypeNum, DevBox.OneWayFlag)
                                            End If
                                        End If
                                        lvItem = New ListViewItem(MacNum)
                                        ' The item key is the MAC number, which is what FailItems
                                        ' holds, so the Contains check below matches.
                                        lvItem.Name = MacNum
                                        ' This is needed so that per-cell color and font on the
                                        ' name column take effect.
                                        lvItem.UseItemStyleForSubItems = False
                                        lvItem.SubItems.Add(IpNum)
                                        lvItem.SubItems(chAddr.Index).Tag = IpSeq
                                        lvItem.SubItems.Add(TypeStr)
                                        lvItem.SubItems.Add(DevBox.BoxName)
                                        'for items that were assigned in the transaction but the commit failed, mark them as fail in gui
                                        If CommitFail And FailItems.Contains(MacNum) Then
                                            lvItem.Checked = True
                                            lvItem.SubItems(chName.Index).ForeColor = FAIL_COLOR
                                            lvItem.SubItems(chName.Index).Font = m_ResultFont
                                        End If
                                        lv1.Items.Add(lvItem)
                                    End If
                                End If
                            Next DevBox
                        End If
                    End If
                    'set the column size
                    lv1.Columns(chName.Index).Width = -2
                    'sort the listview
                    m_ListSorter.SortListView(lv1)
                Catch ex As Exception
                    result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' The list is re-enabled even if loading failed.
                    lv1.Enabled = True
                    lv1.EndUpdate()
                End Try
            End If
            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the color and font of all items
    ''' </summary>
    ''' <returns>true if successful; otherwise false</returns>
    ''' <remarks></remarks>
    Private Function ResetItems() As Boolean
        Dim Font As Font
        Dim Index As Integer

        Try
            lv1.BeginUpdate()
            'create the font
            Font = New Font(lv1.Font, FontStyle.Regular)
            Index = chName.Index
            For Each lvItem As ListViewItem In lv1.Items
                'color black
                lvItem.SubItems(Index).ForeColor = SystemColors.WindowText
                lvItem.SubItems(Index).Font = Font
            Next
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lv1.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Sets the environment to the proper state when work not in progress
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub SetEnvNormalDelegate()
    Private Sub SetEnvironmentNormal()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal))
            Else
                m_AreAssigning = False
                m_StopPressed = False
                gbFormat.Enabled = True
                cmdClose.Enabled = True
                ' With an empty list there is nothing to check or assign.
                If lv1.Items.Count = 0 Then
                    cmdAll.Enabled = False
                    cmdNone.Enabled = False
                    cmdAssign.Enabled = False
                Else
                    cmdAll.Enabled = True
                    cmdNone.Enabled = True
                    cmdAssign.Enabled = True
                End If
                cmdAssign.Visible = True
                cmdStop.Enabled = False
                cmdStop.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the environment to the proper state when work in progress
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetEnvironmentWorking()
        Try
            m_AreAssigning = True
            m_StopPressed = False
            gbFormat.Enabled = False
            cmdClose.Enabled = False
            cmdAll.Enabled = False
            cmdNone.Enabled = False
            cmdAssign.Enabled = False
            cmdAssign.Visible = False
            cmdStop.Enabled = True
            cmdStop.Visible = True
            lv1.SelectedItems.Clear()
            'temporarily disable the sorter
            lv1.ListViewItemSorter = Nothing
            ' Forces the swap from Assign to Stop to paint before the worker starts.
            Refresh()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the result in the proper color
    ''' </summary>
    ''' <param name="lvItem">listview item to set</param>
    ''' <param name="Result">result of the assignment, true if success; otherwise false</param>
    ''' <param name="NewName">the generated name for the item</param>
    ''' <remarks></remarks>
    Private Delegate Sub SetItemResultDelegate(ByVal lvItem As ListViewItem, ByVal Result As Boolean, ByVal NewName As String)
    Private Sub SetItemResult(ByVal lvItem As ListViewItem, ByVal Result As Boolean, ByVal NewName As String)
        Dim Index As Integer
        Try
            If lv1.InvokeRequired Then
                ' BeginInvoke does not wait for the UI thread, so the worker moves on to the next
                ' item while this row is being updated.
                lv1.BeginInvoke(New SetItemResultDelegate(AddressOf SetItemResult), lvItem, Result, NewName)
            Else
                If Not lvItem Is Nothing Then
                    Index = chName.Index
                    If Result Then
                        ' The name text only changes on success. A failed row keeps its old name,
                        ' shown in the failure color.
                        lvItem.SubItems(Index).Text = NewName
                        lvItem.SubItems(Index).ForeColor = GOOD_COLOR
                    Else
                        lvItem.SubItems(Index).ForeColor = FAIL_COLOR
                    End If
                    lvItem.SubItems(Index).Font = m_ResultFont
                    ' Scrolls so the row just processed is visible as the batch advances.
                    lvItem.EnsureVisible()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the failure indication for the assignments
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub ShowFailureDelegate(ByVal CommitFail As Boolean)
    Private Sub ShowFailure(ByVal CommitFail As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New ShowFailureDelegate(AddressOf ShowFailure), CommitFail)
            Else
                ' A commit failure means the whole multi transaction did not end, unlike
                ' individual items failing.
                If CommitFail Then
                    MsgBox("Commit Failure : Name assignments could not be finalized.",
                           vbExclamation + vbOKOnly, "Assignment Failed")
                Else
                    MsgBox("Names have not been assigned to all selected devices.",
                           vbExclamation + vbOKOnly, "Assignment Incomplete")
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
