' Lets the user review SIP addresses that conflict with entered parameters or with each other,
' check some of them and clear them through dbAccess. The caller sets ConfType, EntryType, the
' Entered values, HadDetectError and ConflictItems before showing the form, and Load builds the
' message and ListView from them. Clearing runs PerformClearItems on a thread-pool thread through
' a delegate's BeginInvoke. ClearComplete then re-runs conflict detection, rebuilds the list and
' refreshes the main form, sending UI work back to the form's thread through Invoke. While the
' background clear runs, m_Active locks the buttons, checkboxes, sorting and closing, and
' afterwards AllowContinue and AnyCleared report the outcome to the caller.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmSIPConflicts
    'Form for allowing the user to select SIP Addresses that conflict with entered parameters

    Public Enum ConfTypes As Integer
        ''' <summary>
        ''' Chooses both the message text and the re-detection call used after a clear.
        ''' NumberEntered checks all entered values, AddressEntered only the MAC and proxy address,
        ''' and AllConflicts everything. After a successful clear, only the first two close the form
        ''' automatically.
        ''' </summary>
        NumberEntered
        AddressEntered
        AllConflicts
    End Enum

    ''' <summary>
    ''' Only chooses the word used in the NumberEntered message: "Extension" or "Phone Number".
    ''' </summary>
    Public Enum EntryTypes As Integer
        PhoneNumber
        Extension
    End Enum

    ''' <summary>
    ''' True while a background clear runs. The Close, Clear, All, None, column sort, item check and
    ''' form closing handlers all refuse to act while it is set, and only SetEnvironmentNormal
    ''' resets it.
    ''' </summary>
    Private m_Active As Boolean = False
    ''' <summary>
    ''' Set when a clear changes data and never reset afterwards, so the caller can tell that
    ''' removed values may need restoring.
    ''' </summary>
    Private m_AnyCleared As Boolean = False
    ''' <summary>
    ''' Set only in ClearComplete when the clear and the re-check succeeded and no conflicts remain;
    ''' SetEnvironmentActive resets it at the start of each clear.
    ''' </summary>
    Private m_AllowContinue As Boolean = False
    ''' <summary>
    ''' Written by the Stop button on the UI thread and read between items by PerformClearItems on
    ''' the worker thread; items already processed keep their result.
    ''' </summary>
    Private m_StopPressed As Boolean = False
    Private m_ListSorter As clsListViewSorter

    '------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        'Constructor specific to VB.NET

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Private m_ConflictItems As List(Of dbSIPAddress)

    Property ConfType As ConfTypes
    Property EntryType As EntryTypes

    ''' <summary>
    ''' Set by the caller when its own detection failed, which makes Load report an error;
    ''' ClearComplete overwrites it with the result of its re-detection.
    ''' </summary>
    Property HadDetectError As Boolean = False
    ''' <summary>
    ''' Chooses which main-form refresh ClearComplete requests after a clear: RefreshUpdateRequired
    ''' when True, otherwise the full RefreshDisplay.
    ''' </summary>
    Property AvoidFullRefresh As Boolean = False

    'Entered parameters (only one should be used at a time)
    Property EnteredMacNum As String = ""
    ''' <summary>
    ''' These values feed the re-detection in ClearComplete; EnteredBaseAddress and
    ''' EnteredProxyAddress also appear in the message text.
    ''' </summary>
    Property EnteredChannel As Integer = 0
    Property EnteredExtensionNum As Integer = 0
    Property EnteredBaseAddress As String = ""
    Property EnteredProxyAddress As String = ""

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        'Overrides the default control scaling to also scale the width of the listview columns
        Try
            ' The base scaling runs first, then the ListView column widths are scaled by the same
            ' factor.
            Call MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lvItems, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Private Sub frmSIPConflicts_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim AnyErrors As Boolean

        Try
            Me.Icon = My.Resources.BoxGray

            ' The sorter is created before FillList runs; the column click handler still checks it
            ' for Nothing in case Load threw before this line.
            m_ListSorter = New clsListViewSorter()

            AnyErrors = Me.HadDetectError 'These should already be set before the form is shown

            ' A helper returning False only marks an error, and later steps still run, so the list
            ' is filled even when the message could not be set.
            If Not SetMainMessage() Then AnyErrors = True

            If Not FillList() Then AnyErrors = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even after an exception, so the buttons match the list and m_Active is cleared;
            ' an exception by itself does not set AnyErrors.
            If AnyErrors Then
                SetEnvironmentNormal("Errors occurred while detecting or displaying SIP Conflicts", modVIPTool.FAIL_COLOR)
            Else
                SetEnvironmentNormal(String.Empty, modVIPTool.WORK_COLOR)
            End If
        End Try
    End Sub

    Private Sub frmSIPConflicts_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Prevent form from closing during an autmated process
        Try
            ' Cancelling here blocks every close request, including the title-bar button, while a
            ' clear is running.
            If m_Active Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    ReadOnly Property AllowContinue As Boolean
        'Flags that settings were changed and the Address/Phone change can now continue
        Get
            Return m_AllowContinue
        End Get
    End Property

    ReadOnly Property AnyCleared As Boolean
        'Flags that at least one SIP Address was cleared for the ConflictItems list (may need to be restored)
        Get
            Return m_AnyCleared
        End Get
    End Property

    Property ConflictItems As List(Of dbSIPAddress)
        'Set by the calling form to pass in a list of conflicts, accessed by calling form if cleared values may need to be restored
        Get
            Return m_ConflictItems
        End Get
        Set(value As List(Of dbSIPAddress))
            m_ConflictItems = value
        End Set
    End Property
    '------------------------------------------------------------------------------------------------------------------------
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            If Not m_Active Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click

        Dim lvItem As ListViewItem
        Dim ClearItem As dbSIPAddress
        Dim ClearItems As List(Of dbSIPAddress)

        Try
            If m_Active Then Exit Sub

            SetStatusMsg(String.Empty, modVIPTool.WORK_COLOR)

            'Clear selected item first so color returns to normal
            Call lvItems.SelectedItems.Clear()

            'Get a list of selected SIP Addresses
            ClearItems = New List(Of dbSIPAddress)

            ' Only checked rows with a Tag are collected; FillList stores the row's dbSIPAddress
            ' in its Tag.
            For Each lvItem In lvItems.Items
                If lvItem.Checked AndAlso lvItem.Tag IsNot Nothing Then
                    ClearItem = CType(lvItem.Tag, dbSIPAddress)
                    Call ClearItems.Add(ClearItem)
                End If
            Next

            ' With no checked rows nothing starts, so m_Active stays False.
            If ClearItems.Count = 0 Then
                MsgBox("No SIP addresses have been selected.", MsgBoxStyle.Exclamation, "Selection Required")
                Exit Sub
            End If

            'Prompt user to clear all
            If MsgBox("All selected SIP addresses will be cleared.  Do you want to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Clear SIP Addresses") <> MsgBoxResult.Yes Then Exit Sub

            Try
                'Start removal of SIP Addresses for each device
                Call SetEnvironmentActive()

                ' BeginInvoke runs PerformClearItems on a thread-pool thread and returns at once.
                ' The ByRef AnyChanged result is read back through EndInvoke in ClearComplete, not
                ' from the False passed here.
                Dim asyncArgs As New PerformClearItemsDelegate(AddressOf PerformClearItems)

                'call the method asynchronously
                asyncArgs.BeginInvoke(ClearItems, False, New AsyncCallback(AddressOf ClearComplete), Nothing)
            Catch ex As Exception
                ' If the async call cannot start, ClearComplete never runs, so the form must be
                ' returned to normal here.
                Call Trace.WriteLine(ex.ToString)
                Call SetEnvironmentNormal("Tool Error : SIP Addresses could not be cleared at this time.", modVIPTool.FAIL_COLOR)
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdStop_Click(sender As Object, e As EventArgs) Handles cmdStop.Click
        'Stop button only appears when an automated process is running
        Try
            ' Only sets a flag; the worker stops before its next item, and disabling the button
            ' makes further clicks do nothing.
            m_StopPressed = True
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(sender As Object, e As EventArgs) Handles cmdAll.Click
        Try
            If Not m_Active Then Call ToggleAllChecks(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(sender As Object, e As EventArgs) Handles cmdNone.Click
        Try
            If Not m_Active Then Call ToggleAllChecks(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvItems_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvItems.ColumnClick
        'Sort columns individually when clicked
        Try
            If Not m_Active AndAlso m_ListSorter IsNot Nothing Then Call m_ListSorter.SortOnColumnClick(lvItems, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvItems_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lvItems.ItemCheck
        Try
            'Block updating the item while an automated process is active
            If m_Active Then
                ' Setting NewValue back to CurrentValue cancels the user's check change, so the
                ' set of checked rows cannot change while a clear is in progress.
                e.NewValue = e.CurrentValue
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Private Sub ClearComplete(ByVal ar As IAsyncResult)
        'Asynchronous "callback" when SIP Address removal is completed
        Dim AsyncMsg As String = ""
        Dim AsyncColor As Color = modVIPTool.WORK_COLOR

        Dim ClearV As Boolean
        Dim Success As Boolean
        Dim DetectSuccess As Boolean

        Try
            ' Runs on a thread-pool thread. EndInvoke returns PerformClearItems' result and copies
            ' its ByRef AnyChanged into ClearV; the delegate is recovered from the AsyncResult
            ' because no state object was passed to BeginInvoke.
            Success = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, PerformClearItemsDelegate).EndInvoke(ClearV, ar)

            Dim RefreshSuccess As Boolean

            ' When nothing changed, the old list is still valid, so re-detection and refresh are
            ' skipped and treated as successful.
            If Not ClearV Then
                'Nothing was cleared
                DetectSuccess = True
                RefreshSuccess = True

            Else
                m_AnyCleared = True

                ' Re-detection passes m_ConflictItems and the form's Entered values to the
                ' dbAccess check matching ConfType, and the list is then rebuilt from
                ' m_ConflictItems.
                Select Case Me.ConfType
                    Case ConfTypes.AllConflicts
                        DetectSuccess = dbAccess.SIPAddress_GetAllConflicts(m_ConflictItems)

                    Case ConfTypes.NumberEntered
                        DetectSuccess = dbAccess.SIPAddress_CheckForConflicts(Me.EnteredMacNum, Me.EnteredChannel, Me.EnteredExtensionNum, Me.EnteredBaseAddress, Me.EnteredProxyAddress, m_ConflictItems)

                    Case ConfTypes.AddressEntered
                        DetectSuccess = dbAccess.SIPAddress_CheckForTrunkConflicts(Me.EnteredMacNum, Me.EnteredProxyAddress, m_ConflictItems)
                End Select

                Me.HadDetectError = Not DetectSuccess 'Since we just reset the list, don't have it show the contents from before

                ' RefreshAfterClear moves to the UI thread to redo the message and the ListView.
                RefreshSuccess = RefreshAfterClear()

                If Me.AvoidFullRefresh Then
                    frmMaine.DefInstance.RefreshUpdateRequired()
                Else
                    frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                End If

                ' For example, if Success, DetectSuccess and RefreshSuccess are all True and
                ' re-detection leaves no conflicts, the caller may continue; any remaining
                ' conflict or failed step keeps it blocked.
                If Success And DetectSuccess And RefreshSuccess AndAlso Not Me.HasAnyConflicts Then
                    'If no errors and conflicts were resolved, allow validation & save of parent form
                    m_AllowContinue = True
                End If
            End If

            ' Success with a clean re-check gives "Clear has been completed" in GOOD_COLOR.
            ' Success with a failed re-check appends the warning and switches to FAIL_COLOR, and a
            ' failed clear always uses FAIL_COLOR. When nothing was cleared, both re-check flags
            ' are True, so no suffix is added.
            If Success Then
                AsyncMsg = "Clear has been completed"
                AsyncColor = modVIPTool.GOOD_COLOR

                If Not DetectSuccess Or Not RefreshSuccess Then
                    AsyncMsg += ", but errors occurred while re-checking conflicts"
                    AsyncColor = modVIPTool.FAIL_COLOR
                End If
            Else
                AsyncMsg = "Clear could not be completed"
                AsyncColor = modVIPTool.FAIL_COLOR

                If Not DetectSuccess Or Not RefreshSuccess Then
                    AsyncMsg += ", and errors occurred while re-checking conflicts"
                End If
            End If

        Catch ex As Exception
            m_AllowContinue = False
            Trace.WriteLine(ex.ToString)

            ' A message built before the exception is kept rather than replaced.
            If String.IsNullOrWhiteSpace(AsyncMsg) Then
                AsyncMsg = "Tool Error : List of SIP Address conflicts may be incomplete"
                AsyncColor = modVIPTool.FAIL_COLOR
            End If
        Finally
            ' Always runs, so m_Active is cleared and the buttons are restored even after an
            ' exception. Afterwards the form closes itself only for NumberEntered and
            ' AddressEntered; AllConflicts stays open to show the rebuilt list.
            Call SetEnvironmentNormal(AsyncMsg, AsyncColor)

            'Close this window if no more conflicts are left
            If m_AllowContinue AndAlso (ConfType = ConfTypes.NumberEntered Or ConfType = ConfTypes.AddressEntered) Then CloseThisForm()
        End Try
    End Sub

    ''' <summary>
    ''' Called from ClearComplete on a worker thread. When InvokeRequired is True, it calls itself
    ''' again on the UI thread through Invoke, which waits for the close to finish.
    ''' </summary>
    Private Sub CloseThisForm()
        'Closes this form from another thread if conflicts have been cleared by the user and no more conflicts exist
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New CloseThisFormDelegate(AddressOf CloseThisForm))
            Else
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub CloseThisFormDelegate()

    ''' <summary>
    ''' Rebuilds every row from m_ConflictItems and returns False if anything throws; the Finally
    ''' block always ends the batch update begun by BeginUpdate.
    ''' </summary>
    Private Function FillList() As Boolean
        'Populate ListView with all current conflicts that were found
        Dim lvCount As Integer
        Dim MacNum As String = ""
        Dim MacName As String = ""
        Dim lvItem As ListViewItem
        Dim SIPAddress As dbSIPAddress
        Dim BoxNames As Dictionary(Of String, String) = Nothing

        Try
            lvItems.BeginUpdate()

            'Stop any column sorting
            lvItems.ListViewItemSorter = Nothing

            'Clear all entries
            lvItems.Items.Clear()

            ' With no conflicts the list stays empty, and SetEnvironmentNormal then disables All,
            ' None and Clear because no rows exist.
            If Me.HasAnyConflicts Then
                'Get a list of device names to display instead of MAC numbers
                Call dbAccess.Boxes_GetAllNames(BoxNames)

                For Each SIPAddress In m_ConflictItems
                    MacName = String.Empty
                    MacNum = SIPAddress.MacNum

                    ' The name falls back to the MAC number when the dictionary is Nothing, lacks
                    ' the key or holds a blank name; the return value of Boxes_GetAllNames is not
                    ' checked.
                    If BoxNames IsNot Nothing AndAlso BoxNames.ContainsKey(MacNum) Then MacName = BoxNames(MacNum)
                    If String.IsNullOrWhiteSpace(MacName) Then MacName = MacNum

                    lvItem = New ListViewItem(MacName)

                    ' The second column shows "Extension" for trunk extensions, "Trunk" for the
                    ' SIP_TRUNK_CHANNEL value, and otherwise the channel plus one, so Channel 0
                    ' shows as "1".
                    If SIPAddress.IsTrunkExtension Then
                        lvItem.SubItems.Add("Extension")
                    ElseIf SIPAddress.Channel = SIP_TRUNK_CHANNEL Then
                        lvItem.SubItems.Add("Trunk")
                    Else
                        lvItem.SubItems.Add(CStr(SIPAddress.Channel + 1))
                    End If

                    lvItem.SubItems.Add(SIPAddress.BaseAddress)
                    lvItem.SubItems.Add(SIPAddress.ProxyAddress)
                    lvItem.SubItems.Add(SIPAddress.Description)
                    ' cmdClear_Click reads this Tag back to build the list of addresses to clear.
                    lvItem.Tag = SIPAddress

                    Call lvItems.Items.Add(lvItem)
                Next SIPAddress
            End If

            'Autosize the last column to fix the blank space
            lvCount = lvItems.Columns.Count

            ' A width of -2 autosizes the last column, so it fills the ListView's remaining width.
            If lvCount > 0 Then lvItems.Columns(lvCount - 1).Width = -2

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvItems.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Returns False both for a Nothing list and for an empty one, because a VB function with no
    ''' executed Return yields its type's default, False.
    ''' </summary>
    Private Function HasAnyConflicts() As Boolean
        If m_ConflictItems IsNot Nothing AndAlso m_ConflictItems.Count > 0 Then Return True
    End Function

    ''' <summary>
    ''' The ByRef parameter lets EndInvoke pass AnyChanged back to ClearComplete.
    ''' </summary>
    Private Delegate Function PerformClearItemsDelegate(ByVal ClearItems As List(Of dbSIPAddress), ByRef AnyChanged As Boolean) As Boolean

    ''' <summary>
    ''' Runs on the worker thread. Each item is cleared by PerformClearSingle in its own transaction
    ''' between Transaction_MultiBegin and Transaction_MultiEnd, and a failed item sets Success
    ''' False while later items are still tried. For example, three items where only the second
    ''' fails give Success False and AnyChanged True, provided MultiEnd succeeds.
    ''' </summary>
    Private Function PerformClearItems(ByVal ClearItems As List(Of dbSIPAddress), ByRef AnyChanged As Boolean) As Boolean
        'Clear all selected SIP Addresses
        Dim Success As Boolean
        Dim RecChange As Boolean
        ' Shared across items, so the device-condition update is requested at most once per clear
        ' once an item commits with it.
        Dim ClearFullRefresh As Boolean
        Dim ClearItem As dbSIPAddress

        Try
            Success = True
            AnyChanged = False
            ClearFullRefresh = False

            If ClearItems Is Nothing Then
                Success = False
            ElseIf Not dbAccess.Transaction_MultiBegin() Then
                Success = False
            Else
                Try
                    'Validate settings in each row
                    For Each ClearItem In ClearItems
                        ' Stop is honoured only between items: the remaining items are skipped and
                        ' the result becomes False.
                        If m_StopPressed Then
                            Success = False
                            Exit For
                        End If

                        If PerformClearSingle(ClearItem, ClearFullRefresh) Then
                            RecChange = True
                        Else
                            Success = False
                        End If
                    Next
                Catch ex As Exception
                    Success = False
                    Call Trace.WriteLine(ex.ToString)
                Finally
                    ' MultiEnd runs even after an exception; if it fails, AnyChanged stays False
                    ' even when items were cleared.
                    If Not dbAccess.Transaction_MultiEnd() Then
                        Success = False
                    Else
                        AnyChanged = RecChange
                    End If
                End Try
            End If
        Catch ex As Exception
            Success = False
            Call Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Clears one address inside its own transaction. Each step runs only while Success is still
    ''' True, and the first failure rolls the transaction back. FullListFlagged is shared with the
    ''' caller and is set only after a commit whose address deletion reported DeviceFullRefresh.
    ''' </summary>
    Private Function PerformClearSingle(ByVal Item As dbSIPAddress, ByRef FullListFlagged As Boolean) As Boolean
        'Clear a single SIP Address

        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim Channel As Integer
        Dim BaseAddress As String
        Dim ExtensionNum As Integer
        Dim HasData As Boolean
        Dim DeviceFullRefresh As Boolean
        Dim ErrStr As String = ""
        Dim DeviceConditions As List(Of String) = Nothing

        Try
            Success = True

            'Start a transaction
            If Not dbAccess.Transaction_Begin(ErrStr) Then
                Success = False
            Else

                'Get SIP Parameters
                MacNum = Item.MacNum
                Channel = Item.Channel
                ExtensionNum = Item.ExtensionNum
                BaseAddress = Item.BaseAddress

                'Remove Extension #
                If Item.IsTrunkExtension Then
                    ' The trunk extension path removes the extension from audio groups, deletes
                    ' the extension, resets the channel's control timers once no extensions
                    ' remain, then deletes the TrunkExt address matching BaseAddress.
                    If Success Then
                        If Not dbAccess.SIPAudioGroups_DeleteExt(MacNum, Channel, ExtensionNum, HasData) Then
                            Success = False
                        End If
                    End If

                    If Success Then
                        If Not dbAccess.SIPExtensions_Delete(MacNum, Channel, ExtensionNum) Then
                            Success = False
                        End If
                    End If

                    'Delete trunk data that's no longer needed
                    If Success Then
                        ' Timers are reset only when this was the channel's last extension, and
                        ' only when Boxes_GetDeviceType returns a non-negative type.
                        If dbAccess.SIPExtensions_GetNumExtensions(MacNum, Channel) = 0 Then
                            DevType = dbAccess.Boxes_GetDeviceType(MacNum)

                            If DevType >= 0 Then
                                If Not dbAccess.SIPChannels_ResetCtrlTimers(MacNum, DevType, Channel, HasData) Then
                                    Success = False
                                End If
                            End If
                        End If
                    End If

                    'Remove the address for this channel
                    If Success Then
                        If Not dbAccess.SIPAddressList_Delete(MacNum, DeviceEnums.SIPAddressType.TrunkExt, Channel, BaseAddress, DeviceFullRefresh) Then
                            Success = False
                        End If
                    End If
                Else
                    'Reset registration for this extension
                    If Success Then
                        ' For an identity address, the channel registration is reset and its
                        ' Identity entry removed; BaseAddress is not passed on this path.
                        If Not dbAccess.SIPChannels_ResetRegistration(MacNum, Channel) Then
                            Success = False
                        End If
                    End If

                    'Remove the address for this channel
                    If Success Then
                        If Not dbAccess.SIPAddressList_Delete(MacNum, DeviceEnums.SIPAddressType.Identity, Channel, DeviceFullRefresh) Then
                            Success = False
                        End If
                    End If
                End If

                'Flag Device as Changed
                If Success Then
                    ' The owning device is marked as needing an update on either path once the
                    ' deletion has worked.
                    If Not dbAccess.Boxes_SetUpdateRequired(True, MacNum) Then
                        Success = False
                    End If
                End If

                'Only needed when the address change affects other devices
                If Success AndAlso DeviceFullRefresh AndAlso Not FullListFlagged Then
                    ' Requested only for the first committed item whose deletion set
                    ' DeviceFullRefresh. For example, with two such items in one clear, only the
                    ' first calls this, because FullListFlagged is set after its commit.
                    If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList, DeviceConditions) Then
                        Success = False
                    End If
                End If

                If Not Success Then
                    dbAccess.Transaction_Rollback()
                Else
                    'End the transaction 
                    If Not dbAccess.Transaction_Commit() Then
                        Success = False
                    Else
                        ErrStr = ""

                        ' Set only after a commit, so a rolled-back item never suppresses this
                        ' update for a later item.
                        If DeviceFullRefresh Then FullListFlagged = True
                    End If
                End If
            End If
        Catch ex As Exception
            Success = False
            ' The exception path also rolls back, here through the overload taking ErrStr.
            Call dbAccess.Transaction_Rollback(ErrStr)

            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Called from the worker thread by ClearComplete. It calls itself again on the UI thread
    ''' through Invoke and returns the Boolean produced there, which is False if the message or the
    ''' list could not be rebuilt.
    ''' </summary>
    Private Function RefreshAfterClear() As Boolean
        Try

            Dim AllOK As Boolean = True

            If Me.InvokeRequired Then
                'Switch the thread back to the edit dialog's GUI thread 
                If Not Me.Invoke(New RefreshAfterClearDelegate(AddressOf RefreshAfterClear)) Then AllOK = False
            Else
                If Not SetMainMessage() Then AllOK = False

                If Not FillList() Then AllOK = False
            End If

            Return AllOK
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Delegate Function RefreshAfterClearDelegate() As Boolean

    ''' <summary>
    ''' Called on the UI thread before the worker starts. It sets m_Active, resets the stop and
    ''' continue flags, swaps Clear for Stop and disables All, None and Close.
    ''' </summary>
    Private Sub SetEnvironmentActive()
        'Prepare form for when automated processes become active
        Try
            m_Active = True
            m_StopPressed = False
            m_AllowContinue = False

            cmdAll.Enabled = False
            cmdNone.Enabled = False
            cmdClose.Enabled = False

            cmdStop.Enabled = True
            cmdStop.Visible = True

            cmdClear.Enabled = False
            cmdClear.Visible = False

            Me.Cursor = Cursors.WaitCursor

            Call SetStatusMsg("Please wait while addresses are cleared...", modVIPTool.WORK_COLOR)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetEnvironmentNormal(ByVal msgStr As String, ByVal msgColor As Color)
        'Prepare form for when all automated processes are complete (or before any start)

        Try
            ' Can be called from either thread. Invoke waits for the UI thread, so the controls
            ' and flags are restored before ClearComplete goes on to close the form.
            If Me.InvokeRequired Then
                'Call in same thread to prevent timing problems
                Call Me.Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal), msgStr, msgColor)
            Else

                Try
                    Dim ListExists As Boolean

                    'Just in case sub is aborted
                    Me.Cursor = Cursors.Default

                    SetStatusMsg(msgStr, msgColor)

                    ' All, None and Clear are enabled only when the rebuilt list has rows.
                    ListExists = lvItems.Items.Count > 0

                    cmdAll.Enabled = ListExists
                    cmdNone.Enabled = ListExists
                    cmdClose.Enabled = True

                    cmdStop.Enabled = False
                    cmdStop.Visible = False

                    cmdClear.Visible = True
                    cmdClear.Enabled = ListExists

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' Cleared in Finally so the form is unlocked even if a control update throws.
                    m_StopPressed = False
                    m_Active = False
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub SetEnvNormalDelegate(ByVal msgStr As String, ByVal msgColor As Color)

    Private Function SetMainMessage() As Boolean
        'Set a message above the ListView indicating if conflicts still need to be resolved or not, depending on what should be displayed at this time

        Dim UseStr As String
        Dim AllOK As Boolean

        Try
            AllOK = True

            ' The text is chosen first by whether conflicts remain, then by ConfType and, for
            ' NumberEntered, by EntryType.
            If Not Me.HasAnyConflicts Then
                lblMsg.ForeColor = modVIPTool.GOOD_COLOR
                lblMsg.Text = "No SIP Address Conflicts have been detected."
            Else
                lblMsg.ForeColor = modVIPTool.FAIL_COLOR

                Select Case Me.ConfType
                    Case ConfTypes.NumberEntered
                        If Me.EntryType = EntryTypes.Extension Then
                            UseStr = "Extension"
                        Else
                            UseStr = "Phone Number"
                        End If

                        lblMsg.Text = "The " & UseStr & " '" & Me.EnteredBaseAddress & "' conflicts with the following addresses for the server '" & Me.EnteredProxyAddress & "'.  Please clear the conflicting values or change the " & UseStr & " or SIP Server so the address is unique."

                    Case ConfTypes.AddressEntered
                        lblMsg.Text = "Using the SIP Server '" & Me.EnteredProxyAddress & "' will cause extensions on this device to conflict with the following addresses.  Please clear the conflicting values, change the SIP Server, or modify the extensions as needed."

                    Case ConfTypes.AllConflicts
                        lblMsg.Text = "The following SIP Address Conflicts have been detected:"

                End Select
            End If
        Catch ex As Exception
            AllOK = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return AllOK
    End Function

    Private Sub SetStatusMsg(ByVal msgStr As String, ByVal msgColor As Color)
        'Updates the "Message" on the status bar 
        Try
            If StatusStrip1.InvokeRequired Then
                ' BeginInvoke does not wait, so a message posted from the worker thread may appear
                ' after the caller has moved on.
                StatusStrip1.BeginInvoke(New SetStatusMsgDelegate(AddressOf SetStatusMsg), msgStr, msgColor)
            Else
                ' A blank or Nothing message is shown as a single space.
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
                StatusLabelMsg.ForeColor = msgColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub SetStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)

    ''' <summary>
    ''' Sets every row to the same checked state, changing only rows whose state differs; returns
    ''' False if anything throws, and always ends the batch update.
    ''' </summary>
    Private Function ToggleAllChecks(ByVal CheckedState As Boolean) As Boolean
        Try
            Dim lvItem As ListViewItem

            lvItems.BeginUpdate()

            For Each lvItem In lvItems.Items
                If lvItem.Checked <> CheckedState Then lvItem.Checked = CheckedState
            Next

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvItems.EndUpdate()
        End Try
    End Function

End Class
