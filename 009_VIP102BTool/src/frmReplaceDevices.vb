' Pairs existing device records (lvAvail) with replacement devices (lvReplace) and then swaps each
' pair in the database and on the network. Replacement devices come from the database or from a
' network scan. The user drags a replacement record onto an available row; this writes the new MAC
' into that row and removes the record from lvReplace. cmdReplace_Click queues one clsReplaceItem
' per assigned row and runs PerformReplace on a delegate thread, which checks devices through
' CheckPasswords unless the run is data-only, then replaces records in transactions, pushes
' network settings and resets devices. LoadAvailable must run before LoadReplacement, because the
' latter filters on the m_AllowedKeys and m_SingleBox that the former builds. Worker code reaches
' controls only through the Set* helpers, and m_AreWorking makes UI handlers ignore input during a
' scan or replace.
Imports Nortavio
Imports Nortavio.LogWriters
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipShell

''' <summary>
''' The owner reads ReplaceDataOnly, ReplaceMacs and UpdateAllChanged after the dialog closes.
''' SingleMac must be assigned before the form loads for it to limit the available list to one
''' device.
''' </summary>
Friend Class frmReplaceDevices
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Subitem indexes in lvAvail rows, matching the order LoadAvailable appends them: 7 holds the
    ''' numeric device type, 8 the version string and 9 the needs-dial-codes flag as Boolean text.
    ''' Several handlers read index 9 as a literal, so these must stay in step with LoadAvailable.
    ''' </summary>
    Private Const ColAvaDevType As Integer = 7
    Private Const ColAvaVersion As Integer = 8
    Private Const ColAvaCodes As Integer = 9

    ''' <summary>
    ''' Progress bar range. PerformReplace spreads items over 0 to 90 and sets 100 only when the
    ''' whole run ends; WaitForTimedReset uses the full range while closing.
    ''' </summary>
    Private Const ProgMin As Integer = 0
    Private Const ProgMax As Integer = 100

    ''' <summary>
    ''' Status texts written into an available row by lvAvail_DragDrop. lvAvail_SelectedIndexChanged
    ''' compares a row's status with these (case-insensitively) to show the matching message again,
    ''' so the strings must stay identical in both uses.
    ''' </summary>
    Private Const DIFF_TYPES_STATUS As String = "Different Types"
    Private Const DIFF_TYPES_MSG As String = "A different type of device was selected.  Some settings may need modification upon completion."
    Private Const EARLY_VERS_STATUS As String = "Earlier Version"
    Private Const EARLY_VERS_MSG As String = "An earlier version of the device was selected.  Unsupported features may be removed."

    ''' <summary>
    ''' Empty or whitespace means every available device is loaded. Otherwise only this MAC is
    ''' loaded, and m_SingleBox holds its record once LoadAvailable has found it.
    ''' </summary>
    Private m_SingleMac As String = ""
    Private m_SingleBox As dbBox
    ''' <summary>
    ''' Read from the database at load, or defaults when that read fails. Its MaxThreads value
    ''' bounds how many device checks CheckPasswords runs at once.
    ''' </summary>
    Private m_NetOps As dbNetOption
    Private m_ShellOps As ShellOptions

    ''' <summary>
    ''' Set only while cmdFind_Click is scanning, which lets cmdStopFind_Click reach the active
    ''' scan.
    ''' </summary>
    Private m_FindComm As VoipComm.clsUDPComm = Nothing
    ''' <summary>
    ''' Kept so ReplaceComplete can call EndInvoke on the same delegate instance that started
    ''' PerformReplace.
    ''' </summary>
    Private m_RepDeleg As PerformReplaceDelegate
    ''' <summary>
    ''' True while a scan or replace runs. Every UI handler checks it, and FormClosing cancels a
    ''' close while it is set.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Cancelled by cmdStopReplace_Click and polled by PerformReplace and CheckPasswords. Its token
    ''' is also given to each clsBoxFTP, so running transfers see the same cancellation.
    ''' </summary>
    Private m_Token As System.Threading.CancellationTokenSource = Nothing
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Set once a close is accepted. UI handlers then ignore input, and WaitForTimedReset may
    ''' finish only after seeing it.
    ''' </summary>
    Private m_FormClosing As Boolean = False

    ''' <summary>
    ''' Set by SetEnvironmentWaitForTimedReset, so a further close request during the DoEvents wait
    ''' loop does not start a second wait.
    ''' </summary>
    Private m_WaitingForReset As Boolean = False
    ''' <summary>
    ''' Half-second ticks counted by WaitForTimedReset, capped at 60. StartTimedResetThread sets it
    ''' back to 0 after each device reset, so closing waits about 30 seconds after the most recent
    ''' reset. Always read and written under m_ResetLock.
    ''' </summary>
    Private m_ResetCount As Integer = 0
    Private m_ResetThread As System.Threading.Thread = Nothing
    Private m_ResetLock As Object = New Object
    ''' <summary>
    ''' New MACs of devices reset during the current run. WaitForItemsReset hands them to
    ''' frmResetWait when waiting per item.
    ''' </summary>
    Private m_ResetMacs As HashSet(Of String)

    ''' <summary>
    ''' Read from the registry at the start of each replace. True shows a modal wait dialog for
    ''' reset devices after the run; False starts the background timed reset thread after each reset
    ''' instead.
    ''' </summary>
    Private m_WaitByItem As Boolean = False
    ''' <summary>
    ''' Row key and drag effect from the last DragOver evaluation. They let DragOver skip
    ''' CanBeUsedToReplace until the pointer reaches a different row.
    ''' </summary>
    Private m_LastItemKey As String = String.Empty
    Private m_LastEffect As DragDropEffects = DragDropEffects.None

    ''' <summary>
    ''' Copied from chkUpdateAll when the form closes, for the owner to read.
    ''' </summary>
    Private m_UpdateAllChanged As Boolean = False
    ''' <summary>
    ''' Set by PerformReplace to the run's DataOnly flag each time a replacement commits.
    ''' </summary>
    Private m_ReplaceDataOnly As Boolean = False
    ''' <summary>
    ''' New MACs of every device swapped in while this dialog was open. A non-empty set turns the
    ''' close button into Continue and locks the data-only option.
    ''' </summary>
    Private m_ReplaceMacs As HashSet(Of String) = Nothing
    ''' <summary>
    ''' Answers which device types may stand in for another type, and supplies the rules passed to
    ''' the database replace.
    ''' </summary>
    Private m_ReplaceInfo As ReplaceInfo

    ''' <summary>
    ''' The trackers wrap the two lists. Rows are added, found and removed through them by MAC,
    ''' which is also each row's Name.
    ''' </summary>
    Private m_AvailTracker As clsListItemTracker = Nothing
    Private m_ReplaceTracker As clsListItemTracker = Nothing
    Private m_AvailSorter As clsListViewSorter = Nothing
    Private m_ReplaceSorter As clsListViewSorter = Nothing
    ''' <summary>
    ''' Every MAC ever added to lvReplace by AddReplaceItem. Entries stay when a row is dragged
    ''' away, so a later scan does not list a device already assigned to an available row.
    ''' </summary>
    Private m_RepMacs As HashSet(Of String) = Nothing
    ''' <summary>
    ''' All non-sample box records keyed by MAC, as loaded by LoadReplacement, plus devices found by
    ''' scans. Drag data, replacement lookups and selection messages all resolve MACs through it.
    ''' </summary>
    Private m_RepRecs As Dictionary(Of String, dbBox) = Nothing
    ''' <summary>
    ''' Device type records keyed by type number. They supply type descriptions and minimum required
    ''' versions.
    ''' </summary>
    Private m_DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
    ''' <summary>
    ''' Keys of the form D&lt;type&gt;;C&lt;channels&gt;, built by LoadAvailable. When not working
    ''' on a single MAC, a replacement is shown only if its key is in this set.
    ''' </summary>
    Private m_AllowedKeys As HashSet(Of String)
    ''' <summary>
    ''' Replacements queued by cmdReplace_Click for PerformReplace. SetEnvironmentNormal clears the
    ''' list after every run.
    ''' </summary>
    Private m_RepItems As List(Of clsReplaceItem) = Nothing


    ''' <summary>
    ''' One device check in flight. It holds the async handle, the delegate that must finish it with
    ''' EndInvoke, the clsBoxFTP to dispose afterwards, and the queued item whose state receives the
    ''' result.
    ''' </summary>
    Private Class BOXITEM
        Public Property FilePath As String = ""
        Public Property IAsync As IAsyncResult = Nothing
        Public Property BoxFTP As clsBoxFTP = Nothing
        Public Property RepItem As clsReplaceItem = Nothing
        Public Property FTPDeleg As clsBoxFTP.GetFilesForVerifyDelegate = Nothing
    End Class

    ''' <summary>
    ''' One queued replacement. MacNum is the available (old) device's MAC and also names its
    ''' lvAvail row; BoxRec is the replacement record. DevType and Channels are copied from the
    ''' available row so PerformReplace can compare them with BoxRec.
    ''' </summary>
    Private Class clsReplaceItem
        Public Property MacNum As String = ""
        Public Property DevType As Integer = 0
        Public Property Channels As Integer = 0
        Public Property ErrorMsg As String = ""
        Public Property State As CheckStates = CheckStates.None
        Public Property BoxRec As dbBox = Nothing
    End Class

    ''' <summary>
    ''' Check state of a queued item. None still needs checking, Ready may be replaced and Failed is
    ''' abandoned. BadPasswd goes back to None if the user enters new passwords, and RequestUnsecure
    ''' is retried in the second pass when the user allows unsecured access. PerformReplace replaces
    ''' only Ready items.
    ''' </summary>
    Private Enum CheckStates
        None
        Ready
        Failed
        BadPasswd
        RequestUnsecure
    End Enum

    ''' <summary>
    ''' ByRef, so EndInvoke in ReplaceComplete hands back the DataOnly value that was passed in.
    ''' </summary>
    Private Delegate Function PerformReplaceDelegate(ByRef DataOnly As Boolean) As Boolean
    ''' <summary>
    ''' The remaining delegates let the Set* and wait helpers call themselves again on the UI thread
    ''' when PerformReplace or ReplaceComplete calls them.
    ''' </summary>
    Private Delegate Sub SetEnvNormalDelegate()
    Private Delegate Sub SetItemReplacedDelegate(ByVal ItemKey As String)
    Private Delegate Sub SetItemStatusDelegate(ByVal ItemKey As String, ByVal ItemText As String, ByVal ItemColor As Color)
    Private Delegate Sub SetProgressValueDelegate(ByVal ProgressValue As Integer)
    Private Delegate Sub SetStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    Private Delegate Sub WaitForItemsResetDelegate()

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes the same scale factor to both list views' columns, so column widths follow the form
    ''' when it scales.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lvAvail, factor)
            GuiScaler.ScaleListViewColumns(lvReplace, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here. Every collection and tracker must exist before LoadAvailable runs, and
    ''' LoadAvailable must run before LoadReplacement, which filters on m_AllowedKeys and
    ''' m_SingleBox.
    ''' </summary>
    Private Sub frmReplaceDevices_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            InitCancelToken(m_Token)

            ' These shell options are passed to every clsBoxFTP created during device checks.
            m_ShellOps = GetVoipShellOptions()
            m_AvailTracker = New clsListItemTracker(lvAvail)
            m_ReplaceTracker = New clsListItemTracker(lvReplace)
            m_AvailSorter = New clsListViewSorter()
            m_ReplaceSorter = New clsListViewSorter()
            m_ReplaceMacs = New HashSet(Of String)
            m_ResetMacs = New HashSet(Of String)
            m_RepItems = New List(Of clsReplaceItem)
            m_ReplaceInfo = New ReplaceInfo
            m_AllowedKeys = New HashSet(Of String)
            ' The tracker raises security automatically. If it did not already lower security
            ' automatically, it is set to do so but to ask first.
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True
            If Not m_SecureTracker.AutoSecureDown Then
                m_SecureTracker.AutoSecureDown = True
                m_SecureTracker.AskToUnsecure = True
            End If

            Call SetStatusMsg("", WORK_COLOR)
            pb1.Minimum = ProgMin
            pb1.Maximum = ProgMax

            ' If this leaves m_DevTypes Nothing or without a device's type, GetDevTypeReqVers
            ' fails for that type and ValidDeviceVersions rejects the device.
            dbAccess.DevTypes_GetAll(m_DevTypes)
            ' When the stored options cannot be read, defaults are used so MaxThreads and the
            ' other settings still have values.
            If Not dbAccess.NetOptions_GetOptions(m_NetOps) Then
                m_NetOps = New dbNetOption
                Call InitDefaults(m_NetOps)
            End If

            Dim reps As List(Of String) = GetReplaceStepStrings()
            StepList1.SetupControl(reps, 0)
            Call LoadAvailable()
            Call LoadReplacement()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even when loading fails, so the buttons match the list contents and the working
            ' and reset flags start cleared.
            Call SetEnvironmentNormal()
            m_WaitingForReset = False
            m_FormClosing = False
            m_ResetCount = 0
        End Try
    End Sub

    ''' <summary>
    ''' A close is refused during a scan or replace. Otherwise, if a timed reset thread is still
    ''' counting, the form shows the waiting state and pumps messages until the thread ends. The
    ''' thread ends only after m_FormClosing is set and its counter reaches 60, about 30 seconds
    ''' after the last reset.
    ''' </summary>
    Private Sub frmReplaceDevices_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If m_AreWorking Then
                e.Cancel = True
            Else
                ' Must be set before the wait starts, because WaitForTimedReset exits only after
                ' it sees this flag.
                m_FormClosing = True
                m_UpdateAllChanged = chkUpdateAll.Checked

                ' Skipped when a wait is already running or no reset thread was ever started.
                If Not m_WaitingForReset AndAlso Not m_ResetThread Is Nothing Then
                    If m_ResetThread.IsAlive Then
                        Call SetEnvironmentWaitForTimedReset()
                        While m_ResetThread.IsAlive
                            System.Threading.Thread.Sleep(10)
                            ' DoEvents keeps the form painting and lets the progress updates
                            ' posted by the reset thread through BeginInvoke run.
                            Application.DoEvents()
                        End While
                    End If
                    m_ResetThread = Nothing
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Disposal is done here rather than in FormClosing, because FormClosing can still be
    ''' cancelled.
    ''' </summary>
    Private Sub frmReplaceDevices_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            If Not m_Token Is Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If Not m_SecureTracker Is Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public ReadOnly Property ReplaceDataOnly As Boolean
        Get
            Return m_ReplaceDataOnly
        End Get
    End Property

    Public ReadOnly Property ReplaceMacs As HashSet(Of String)
        Get
            Return m_ReplaceMacs
        End Get
    End Property

    Public ReadOnly Property UpdateAllChanged As Boolean
        Get
            Return m_UpdateAllChanged
        End Get
    End Property

    ''' <summary>
    ''' True whenever SingleMac holds any non-whitespace text.
    ''' </summary>
    Public ReadOnly Property ForSingleMac As Boolean
        Get
            If String.IsNullOrWhiteSpace(m_SingleMac) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read during Load by LoadAvailable and by the replacement filters, so setting it after the
    ''' form is shown has no effect on the lists.
    ''' </summary>
    Public Property SingleMac As String
        Get
            Return m_SingleMac
        End Get
        Set(value As String)
            m_SingleMac = value
        End Set
    End Property

    ''' <summary>
    ''' Checking data-only forces update-all off and disables it, through SetUpdateAllState.
    ''' </summary>
    Private Sub chkDataOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDataOnly.CheckedChanged
        Try
            Call SetUpdateAllState()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Releases assignments on selected rows only; cmdClearAll_Click passes False to release every
    ''' row not yet replaced.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Call ClearAvailItems(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearAll.Click
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Call ClearAvailItems(False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The close still goes through FormClosing, which may wait for timed resets to finish.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the network using every cached encryption key, then adds usable devices to lvReplace
    ''' and refreshes their records in m_RepRecs. The event handler and comm object are removed on
    ''' both the normal path and in Finally, so a failed scan leaves no subscription behind.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim macStr As String
        Dim i As Integer
        Dim FoundNew As Boolean
        Dim CanUse As Boolean
        Dim SetCursor As Boolean = False
        Dim OldBox As dbBox = Nothing
        Dim NewBox As dbBox = Nothing
        Dim EncryptKeyList As List(Of String) = Nothing
        Dim AlreadyFound As HashSet(Of String) = Nothing
        Dim FoundBoxes As Dictionary(Of String, dbBox) = Nothing
        Dim CurState As Integer

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                SetCursor = True
                m_AreWorking = True
                Call SetButtonsForFind(m_AreWorking)
                Me.Cursor = Cursors.WaitCursor
                Call ClearARPTable()
                dbAccess.EncryptCache_GetAllKeys(EncryptKeyList)
                m_FindComm = New VoipComm.clsUDPComm(EncryptKeyList)
                AddHandler m_FindComm.ScanStatusChanged, AddressOf UpdateScanStatus
                AlreadyFound = New HashSet(Of String)
                ' Status events go to the status bar through UpdateScanStatus. cmdStopFind_Click
                ' can call StopActiveScan while m_FindComm is set.
                Call m_FindComm.ScanForDevices(USE_SECURE_COMM, True, AlreadyFound, FoundBoxes)
                RemoveHandler m_FindComm.ScanStatusChanged, AddressOf UpdateScanStatus
                m_FindComm.Dispose()
                m_FindComm = Nothing

                ' When the scan finds nothing, FoundBoxes is Nothing or empty and lvReplace is
                ' left unchanged.
                If Not FoundBoxes Is Nothing AndAlso FoundBoxes.Count > 0 Then
                    lvReplace.BeginUpdate()
                    ' The sorter is detached while rows are added so inserts do not re-sort;
                    ' SortListView restores the order at the end.
                    lvReplace.ListViewItemSorter = Nothing

                    For Each NewBox In FoundBoxes.Values
                        FoundNew = False
                        CanUse = False
                        macStr = NewBox.MacNum
                        CurState = NewBox.ScanState

                        ' Devices in a replace-allowing state are listed, and are draggable only
                        ' with valid versions. StateToolOld and StateFirmOld devices are listed but not
                        ' draggable, so selecting one shows the reason.
                        If DeviceInfo.StateAllowsReplace(CurState) Then
                            CanUse = True
                            If ValidDeviceVersions(NewBox) Then
                                FoundNew = True
                            End If
                        ElseIf CurState = DeviceEnums.ScanStates.StateToolOld Or CurState = DeviceEnums.ScanStates.StateFirmOld Then
                            CanUse = True
                        End If

                        ' A listed device must also fit the target. In single mode it must pass
                        ' the type and channel match against m_SingleBox; otherwise its
                        ' D<type>;C<channels> key must be allowed. Failing either check drops the
                        ' device entirely.
                        If CanUse Then
                            If ForSingleMac Then
                                If Not CanBeUsedForSingle(NewBox) Then
                                    CanUse = False
                                    FoundNew = False
                                End If
                            Else
                                If Not CanBeUsedForAny(NewBox) Then
                                    CanUse = False
                                    FoundNew = False
                                End If
                            End If
                        End If

                        If CanUse Then
                            ' A device already shown, or shown once and since dragged onto an
                            ' available row, is skipped.
                            If Not m_ReplaceTracker.ContainsItem(macStr) AndAlso Not m_RepMacs.Contains(macStr) Then
                                If Not m_RepRecs.ContainsKey(macStr) Then
                                    ' A device not yet in m_RepRecs is recorded and listed.
                                    m_RepRecs.Add(macStr, NewBox)
                                    Call AddReplaceItem(NewBox, FoundNew)
                                Else
                                    OldBox = m_RepRecs.Item(macStr)
                                    ' If the stored record is not in StateLoaded, its security
                                    ' choices are copied onto the newly scanned record.
                                    i = OldBox.ScanState
                                    If i <> DeviceEnums.ScanStates.StateLoaded Then
                                        NewBox.UseSecure = OldBox.UseSecure
                                        NewBox.AskedUnsecure = OldBox.AskedUnsecure
                                    End If

                                    ' The scanned record replaces the stored one only when the
                                    ' stored state allows replacement or is StateScanFound, StateLoaded
                                    ' or StateRescan. Otherwise the stored record stays and the
                                    ' device is not listed.
                                    If DeviceInfo.StateAllowsReplace(i) Then
                                        m_RepRecs(macStr) = NewBox
                                        Call AddReplaceItem(NewBox, FoundNew)
                                    ElseIf i = DeviceEnums.ScanStates.StateScanFound Or _
                                        i = DeviceEnums.ScanStates.StateLoaded Or _
                                        i = DeviceEnums.ScanStates.StateRescan Then
                                        m_RepRecs(macStr) = NewBox
                                        Call AddReplaceItem(NewBox, FoundNew)
                                    End If
                                End If
                            End If
                        End If
                    Next NewBox

                    ' A width of -2 sizes the version column to fit both its header and its
                    ' contents.
                    lvReplace.Columns(chRepVersion.Index).Width = -2
                    m_ReplaceSorter.SortListView(lvReplace)
                    lvReplace.EndUpdate()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleanup runs only if this call entered the working state, so a click ignored during
            ' other work does not reset that work.
            If SetCursor Then
                If Not m_FindComm Is Nothing Then
                    RemoveHandler m_FindComm.ScanStatusChanged, AddressOf UpdateScanStatus
                    m_FindComm.Dispose()
                    m_FindComm = Nothing
                End If
                lvReplace.EndUpdate()
                Call SetButtonsForFind(False)
                Me.Cursor = Cursors.Default
                Call SetStatusMsg("", WORK_COLOR)
                m_AreWorking = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds m_RepItems from available rows that have a replacement assigned, are not yet replaced
    ''' and need no dial codes, and decides which of them need a device check. It then asks for
    ''' confirmation and starts PerformReplace asynchronously; ReplaceComplete restores the form
    ''' when the run ends.
    ''' </summary>
    Private Sub cmdReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplace.Click
        Dim i As Integer
        Dim tmpItem As clsReplaceItem
        Dim DataOnly As Boolean
        Dim strMsg As String
        Dim StartIAsync As IAsyncResult = Nothing

        Dim NewMac As String
        Dim CurIP As String
        Dim CurType As Integer
        Dim WasHandled As Boolean
        Dim ItemChecks As Boolean
        Dim RepDev As dbBox = Nothing
        Dim RepMacs As HashSet(Of String)
        Dim CheckIPs As HashSet(Of String)
        Dim objItem As ListViewItem

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                ' Nothing happens when lvAvail has no rows.
                If lvAvail.Items.Count > 0 Then
                    Call SetStatusMsg("", WORK_COLOR)
                    DataOnly = chkDataOnly.Checked

                    CheckIPs = New HashSet(Of String)
                    RepMacs = New HashSet(Of String)
                    ' Per-run collections are cleared so resets and items from an earlier run do
                    ' not carry over.
                    m_ResetMacs.Clear()
                    If Not m_RepItems Is Nothing Then
                        m_RepItems.Clear()
                    Else
                        m_RepItems = New List(Of clsReplaceItem)
                    End If
                    ' The wait mode is fixed for the whole run and read again by ReplaceComplete
                    ' and PerformReplace.
                    m_WaitByItem = GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET)

                    For Each objItem In lvAvail.Items
                        RepDev = Nothing
                        ' A Tag of True means this row was already replaced in this dialog.
                        ' Subitem 9 is the needs-dial-codes flag.
                        WasHandled = CBool(objItem.Tag)
                        NewMac = objItem.SubItems(chAvaNewMac.Index).Text
                        ItemChecks = CBool(objItem.SubItems(9).Text)

                        If Not WasHandled And Len(NewMac) > 0 And Not ItemChecks Then
                            If m_RepRecs.ContainsKey(NewMac) Then
                                RepDev = m_RepRecs.Item(NewMac)
                            End If

                            ' An assigned MAC with no record in m_RepRecs cannot be replaced, so
                            ' the row shows an error and is not queued.
                            If RepDev Is Nothing Then
                                Call SetItemStatus(objItem.Name, "Replacement Error", FAIL_COLOR)
                            Else
                                Call SetItemStatus(objItem.Name, "", WORK_COLOR)
                                tmpItem = New clsReplaceItem
                                tmpItem.MacNum = objItem.Name
                                ' Val yields 0 for non-numeric text, so a bad hidden value becomes
                                ' type or channel count 0.
                                tmpItem.DevType = CInt(Val((objItem.SubItems(ColAvaDevType).Text)))
                                tmpItem.Channels = CInt(Val((objItem.SubItems(chAvaChannels.Index).Text)))
                                tmpItem.ErrorMsg = ""
                                tmpItem.State = CheckStates.None
                                tmpItem.BoxRec = RepDev

                                CurIP = RepDev.IPAddr
                                CurType = RepDev.DevType

                                ' Data-only runs and devices still at a default address need no
                                ' check. A device whose current IP already appeared earlier in
                                ' this loop is Ready, and that IP is recorded. The first device
                                ' seen with an IP is Ready only if its type has a fixed network;
                                ' otherwise it stays None for CheckPasswords. For example, with
                                ' two queued devices sharing one current IP, the first stays None,
                                ' the second becomes Ready, and the loop below then makes the
                                ' first Ready too.
                                If DataOnly Then
                                    tmpItem.State = CheckStates.Ready
                                ElseIf DeviceInfo.HasDefaultIPAddr(CurIP) Then
                                    tmpItem.State = CheckStates.Ready
                                ElseIf CheckIPs.Contains(CurIP) Then
                                    tmpItem.State = CheckStates.Ready
                                    ' RepMacs holds current IP addresses here, each one shared by
                                    ' at least two queued devices.
                                    RepMacs.Add(CurIP)
                                Else
                                    CheckIPs.Add(CurIP)
                                    If DEVINFO(CurType).FixedNetwork Then tmpItem.State = CheckStates.Ready
                                End If

                                m_RepItems.Add(tmpItem)
                            End If
                        End If
                    Next objItem

                    ' Reached when every row is already replaced, has no assignment, needs dial
                    ' codes, or points to a missing record.
                    If m_RepItems.Count = 0 Then
                        strMsg = "No new replacements have been selected at this time."
                        MsgBox(strMsg, vbExclamation, "Select Replacements")

                    Else
                        ' Second pass: any item not yet Ready whose IP is shared becomes Ready, so
                        ' no device behind a shared IP is checked.
                        If RepMacs.Count > 0 Then
                            For i = 0 To m_RepItems.Count - 1
                                tmpItem = m_RepItems.Item(i)
                                If tmpItem.State <> CheckStates.Ready Then
                                    CurIP = tmpItem.BoxRec.IPAddr
                                    If RepMacs.Contains(CurIP) Then
                                        tmpItem.State = CheckStates.Ready
                                    End If
                                End If
                            Next i
                        End If

                        If DataOnly Then
                            strMsg = "Selected replacements will be made.  Do you want to continue?"
                        Else
                            strMsg = "Selected replacements will be made at this time.  Please ensure that the available loaded devices that are being replaced are no longer present on the network or conflicts may prevent their replacement." & vbCrLf & vbCrLf & "Do you want to continue?"
                        End If

                        ' The flags combine Yes/No buttons with both the question and critical
                        ' icon bits.
                        If MsgBox(strMsg, vbYesNo + vbQuestion + vbCritical, "Replace Devices") = vbYes Then
                            m_RepDeleg = New PerformReplaceDelegate(AddressOf PerformReplace)

                            Call SetEnvironmentStart()
                            Try
                                ' BeginInvoke runs PerformReplace on a thread pool thread with
                                ' ReplaceComplete as its callback. If starting fails, StartIAsync
                                ' stays Nothing and the form is restored below instead.
                                StartIAsync = m_RepDeleg.BeginInvoke(DataOnly, AddressOf ReplaceComplete, Nothing)
                            Catch ex As Exception
                                System.Diagnostics.Trace.WriteLine(ex.ToString)
                            End Try

                            If StartIAsync Is Nothing Then
                                strMsg = "Errors occurred and replacements could not be made at this time."
                                SetStatusMsg(strMsg, FAIL_COLOR)
                            End If
                        End If

                        ' Also covers the user answering No, since no run was started and nothing
                        ' else would restore the controls.
                        If StartIAsync Is Nothing Then
                            SetEnvironmentNormal()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdStopFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopFind.Click
        Try
            If Not m_FindComm Is Nothing Then
                m_FindComm.StopActiveScan()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only requests cancellation. PerformReplace then marks the remaining items Canceled, and
    ''' CheckPasswords stops starting transfers. Disabling the button makes a second click do
    ''' nothing.
    ''' </summary>
    Private Sub cmdStopReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopReplace.Click
        Try
            m_Token.Cancel()
            cmdStopReplace.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The status column cannot be sorted. The channels column passes True as the sorter's third
    ''' argument; other columns pass False.
    ''' </summary>
    Private Sub lvAvail_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvAvail.ColumnClick
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                If e.Column <> chAvaStatus.Index Then
                    If e.Column = chAvaChannels.Index Then
                        m_AvailSorter.SortOnColumnClick(lvAvail, e.Column, True)
                    Else
                        m_AvailSorter.SortOnColumnClick(lvAvail, e.Column, False)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the DragOver cache so the next DragOver evaluates its row afresh.
    ''' </summary>
    Private Sub ResetLastDrag()
        m_LastItemKey = String.Empty
        m_LastEffect = DragDropEffects.None
    End Sub

    ''' <summary>
    ''' Assigns the dragged replacement record to the available row under the pointer. The
    ''' replacement row is removed from lvReplace first, and only then is its MAC written into the
    ''' available row, so a failed removal leaves both lists unchanged. A type mismatch needs the
    ''' user's confirmation; with matching types, the row is marked when the replacement's version
    ''' is earlier.
    ''' </summary>
    Private Sub lvAvail_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvAvail.DragDrop
        Dim CurMac As String
        Dim CurType As Integer
        Dim NewType As Integer
        Dim DiffTypes As Boolean
        Dim IsEarlier As Boolean = False
        Dim HasRepType As Boolean
        Dim DiffMsg As Boolean = False
        Dim CurVersion As System.Version = Nothing
        Dim NewVersion As System.Version = Nothing
        Dim lvItem As ListViewItem = Nothing
        Dim BoxRec As dbBox = Nothing
        Dim strMsg As String

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                ResetLastDrag()
                ' lvItem is passed as Nothing so CanBeUsedToReplace finds the row from the drop
                ' point and returns it, along with the dragged record.
                If CanBeUsedToReplace(e, DiffTypes, lvItem, BoxRec) Then
                    If Not lvItem Is Nothing And Not BoxRec Is Nothing Then
                        IsEarlier = False
                        DiffMsg = False
                        CurMac = BoxRec.MacNum
                        CurType = BoxRec.DevType
                        ' The available device's type, read from hidden subitem 7.
                        NewType = CInt(Val((lvItem.SubItems(ColAvaDevType).Text)))

                        ' Only a record still listed in lvReplace can be dropped, so one
                        ' replacement cannot be assigned to two rows.
                        If m_ReplaceTracker.ContainsItem(CurMac) Then
                            If NewType = CurType Then
                                HasRepType = True
                            Else
                                strMsg = "This device is not an exact replacement.  Some settings may need to be manually reconfigured upon completion.  Do you want to continue?"
                                If MsgBox(strMsg, vbYesNo + vbQuestion + vbCritical, "Different Device Types") = vbYes Then
                                    DiffMsg = True
                                    HasRepType = True
                                End If
                            End If

                            If HasRepType Then
                                If m_ReplaceTracker.RemoveItem(CurMac) Then
                                    ' Writing the MAC marks the row as assigned; cmdReplace_Click
                                    ' queues only rows that have a MAC here.
                                    lvItem.SubItems(chAvaNewMac.Index).Text = CurMac
                                    If DiffMsg Then
                                        Call SetItemStatus(lvItem.Name, DIFF_TYPES_STATUS, WORK_COLOR)
                                        Call SetStatusMsg(DIFF_TYPES_MSG, WORK_COLOR)

                                    Else
                                        ' The available row's version comes from hidden subitem 8.
                                        ' If it cannot be parsed, the row is treated as not
                                        ' earlier.
                                        If Version.TryParse(CStr(lvItem.SubItems(ColAvaVersion).Text), CurVersion) Then
                                            NewVersion = BoxRec.GetVersion
                                            ' IsEarlier is the result of VersionIsNewer, called
                                            ' with the available device's version first and the
                                            ' replacement's version second.
                                            IsEarlier = VersFuncs.VersionIsNewer(CurVersion, NewVersion)
                                        End If

                                        If IsEarlier Then
                                            Call SetItemStatus(lvItem.Name, EARLY_VERS_STATUS, WORK_COLOR)
                                            Call SetStatusMsg(EARLY_VERS_MSG, WORK_COLOR)
                                        Else
                                            Call SetItemStatus(lvItem.Name, "", WORK_COLOR)
                                            Call SetStatusMsg("", WORK_COLOR)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ResetLastDrag()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' DragEnter and DragLeave both clear the cached row, so an effect from an earlier drag is not
    ''' reused.
    ''' </summary>
    Private Sub lvAvail_DragInit(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvAvail.DragEnter, lvAvail.DragLeave
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Call ResetLastDrag()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The effect is Copy when CanBeUsedToReplace reports different but allowed types, Move when
    ''' the types match, and None otherwise. The cached effect is reused while the pointer stays on
    ''' the same row.
    ''' </summary>
    Private Sub lvAvail_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvAvail.DragOver
        Dim SameRep As Boolean
        Dim lvItem As ListViewItem
        Dim BoxRec As dbBox = Nothing

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                lvItem = GetDragOverItem(e)
                If lvItem Is Nothing Then
                    Call ResetLastDrag()

                ElseIf m_LastItemKey <> lvItem.Name Then
                    m_LastItemKey = lvItem.Name
                    If CanBeUsedToReplace(e, SameRep, lvItem, BoxRec) Then
                        m_LastEffect = If(SameRep, DragDropEffects.Copy, DragDropEffects.Move)
                    Else
                        m_LastEffect = DragDropEffects.None
                    End If
                End If

                e.Effect = m_LastEffect
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the selection handler again so the status bar shows the message for the focused list.
    ''' </summary>
    Private Sub lvAvail_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvAvail.GotFocus
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Call lvAvail_SelectedIndexChanged(sender, e)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With exactly one row selected, shows why that row cannot be replaced, or shows again the
    ''' type or version notice stored in its status. With any other selection count, clears the
    ''' status bar.
    ''' </summary>
    Private Sub lvAvail_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvAvail.SelectedIndexChanged
        Dim strMsg As String
        Dim strStatus As String

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                If lvAvail.SelectedItems.Count <> 1 Then
                    SetStatusMsg("", WORK_COLOR)
                Else
                    Dim objItem As ListViewItem = lvAvail.SelectedItems(0)
                    ' The dial-code flag in hidden subitem 9 takes priority over any stored status
                    ' notice.
                    If CBool(objItem.SubItems(9).Text) Then
                        strMsg = "Dial codes must be assigned to all channels on this device before it can be replaced."
                        Call SetStatusMsg(strMsg, FAIL_COLOR)

                    Else
                        strStatus = UCase(objItem.SubItems(chAvaStatus.Index).Text)
                        If strStatus = UCase(DIFF_TYPES_STATUS) Then
                            Call SetStatusMsg(DIFF_TYPES_MSG, WORK_COLOR)
                        ElseIf strStatus = UCase(EARLY_VERS_STATUS) Then
                            Call SetStatusMsg(EARLY_VERS_MSG, WORK_COLOR)
                        Else
                            Call SetStatusMsg("", WORK_COLOR)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The address column passes False and then True to the sorter, the channels column passes
    ''' True, and other columns use the sorter's defaults.
    ''' </summary>
    Private Sub lvReplace_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvReplace.ColumnClick
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                If e.Column = chRepAddress.Index Then
                    m_ReplaceSorter.SortOnColumnClick(lvReplace, e.Column, False, True)
                ElseIf e.Column = chRepChannels.Index Then
                    m_ReplaceSorter.SortOnColumnClick(lvReplace, e.Column, True)
                Else
                    m_ReplaceSorter.SortOnColumnClick(lvReplace, e.Column)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvReplace_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvReplace.GotFocus
        Try
            If Not m_AreWorking And Not m_FormClosing Then
                Call lvReplace_SelectedIndexChanged(sender, e)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only rows whose Tag is True (usable) start a drag. The drag data is the dbBox from
    ''' m_RepRecs, which CanBeUsedToReplace extracts by type.
    ''' </summary>
    Private Sub lvReplace_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvReplace.ItemDrag
        Dim CurMac As String
        Dim lvItem As ListViewItem
        Dim BoxRec As dbBox = Nothing

        Try
            If Not m_AreWorking And Not m_FormClosing AndAlso Not e.Item Is Nothing Then
                lvItem = CType(e.Item(), ListViewItem)
                If CBool(lvItem.Tag) Then
                    CurMac = lvItem.Name
                    Call SetStatusMsg("", WORK_COLOR)
                    If Len(CurMac) > 0 AndAlso Not m_RepRecs Is Nothing AndAlso m_RepRecs.ContainsKey(CurMac) Then
                        BoxRec = m_RepRecs.Item(CurMac)
                        lvReplace.DoDragDrop(BoxRec, DragDropEffects.All)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' For an unusable row, explains the first requirement it fails: tool version first, then
    ''' device software version. A StateToolOld or StateFirmOld scan state counts as failing without
    ''' any version comparison.
    ''' </summary>
    Private Sub lvReplace_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvReplace.SelectedIndexChanged
        Dim strMsg As String = ""
        Dim FoundMac As String
        Dim DevType As Integer
        Dim CurState As Integer
        Dim BadTool As Boolean
        Dim BadVers As Boolean
        Dim strVersion As String = ""
        Dim ToolVesion As System.Version
        Dim CurVersion As System.Version
        Dim ReqVersion As System.Version = Nothing
        Dim objItem As ListViewItem
        Dim BoxRec As dbBox

        Try
            If Not m_AreWorking And Not m_FormClosing Then
                If lvReplace.SelectedItems.Count = 1 Then
                    objItem = lvReplace.SelectedItems(0)
                    FoundMac = objItem.Name
                    ' Only rows marked unusable get an explanation; usable rows clear the message.
                    If CBool(objItem.Tag) = False AndAlso m_RepRecs.ContainsKey(FoundMac) Then
                        BoxRec = m_RepRecs.Item(FoundMac)
                        DevType = BoxRec.DevType
                        CurState = BoxRec.ScanState
                        CurVersion = BoxRec.GetVersion
                        ToolVesion = BoxRec.GetToolVersion
                        ' strVersion stays empty when the type has no requirement record, and that
                        ' selects the generic message below.
                        If GetDevTypeReqVers(DevType, ReqVersion) Then
                            strVersion = DEVINFO.FixSoftwareRev(ReqVersion, "", DevType)
                        Else
                            ReqVersion = VersFuncs.DefaultVersion()
                        End If

                        If CurState = DeviceEnums.ScanStates.StateToolOld Then
                            BadTool = True
                        Else
                            If Not VersFuncs.MeetsVersion(WhoAmIVers, ToolVesion, False) Then BadTool = True
                        End If

                        If CurState = DeviceEnums.ScanStates.StateFirmOld Then
                            BadVers = True
                        Else
                            If Not VersFuncs.MeetsVersion(CurVersion, ReqVersion) Then BadVers = True
                        End If

                        If BadTool Then
                            ' The message quotes the tool version recorded on the device.
                            strMsg = "This device requires tool version " & ToolVesion.ToString & " or greater"
                        ElseIf BadVers Then
                            If String.IsNullOrWhiteSpace(strVersion) Then
                                strMsg = "This device requires a greater software version before it can be used"
                            Else
                                strMsg = "This device requires software version " & strVersion & " or greater before it can be used"
                            End If
                        End If
                    End If
                End If

                If Len(strMsg) > 0 Then
                    Call SetStatusMsg(strMsg, FAIL_COLOR)
                Else
                    Call SetStatusMsg("", WORK_COLOR)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row to lvReplace for a record unless its MAC is already listed. Returns False only
    ''' when the tracker rejects the row or an exception occurs. Subitems follow the column order
    ''' name, MAC, address, type, channels, version. Tag holds CanBeUsed, which decides whether the
    ''' row can be dragged and whether selecting it shows a reason; unusable rows have their name
    ''' shown in FAIL_COLOR.
    ''' </summary>
    Private Function AddReplaceItem(ByVal BoxRec As dbBox, ByVal CanBeUsed As Boolean) As Boolean
        AddReplaceItem = True

        Dim CurMac As String
        Dim CurName As String
        Dim NewIP As String
        Dim OrigIP As String
        Dim CurType As Integer
        Dim NewTypeStr As String
        Dim NewVersStr As String
        Dim CurVersion As System.Version

        Try
            CurMac = BoxRec.MacNum
            ' Exit Try keeps the default True result, so an already-listed MAC counts as success.
            If m_ReplaceTracker.ContainsItem(CurMac) Then Exit Try

            CurName = BoxRec.BoxName
            If Len(CurName) = 0 Then CurName = CurMac
            OrigIP = BoxRec.IPAddr
            ' The value from BuildIPSeq is stored in the address subitem's Tag. The visible
            ' address is the current one, blanked when it is not a defined address.
            NewIP = DeviceSupport.BuildIPSeq(OrigIP)
            If Not DeviceSupport.IsDefinedAddress(OrigIP) Then OrigIP = ""

            CurType = BoxRec.DevType
            CurVersion = BoxRec.GetVersion
            NewTypeStr = GetDevTypeDesc(CurType, BoxRec.OneWayFlag)
            NewVersStr = DEVINFO.FixSoftwareRev(CurVersion, BoxRec.StartupRev, CurType)

            Dim objItem As New ListViewItem(CurName)
            objItem.Name = CurMac
            objItem.Tag = CanBeUsed
            objItem.UseItemStyleForSubItems = False
            objItem.SubItems.Add(CurMac)

            objItem.SubItems.Add(OrigIP)
            objItem.SubItems(chRepAddress.Index).Tag = NewIP

            objItem.SubItems.Add(NewTypeStr)
            objItem.SubItems.Add(CStr(BoxRec.Channels))
            objItem.SubItems.Add(NewVersStr)

            If Not CanBeUsed Then
                objItem.SubItems(chRepName.Index).ForeColor = FAIL_COLOR
            End If
            If Not m_ReplaceTracker.AddItem(objItem) Then AddReplaceItem = False

            ' Recording the MAC in m_RepMacs stops cmdFind_Click from adding it again later.
            If m_RepMacs Is Nothing Then m_RepMacs = New HashSet(Of String)
            If Not m_RepMacs.Contains(CurMac) Then
                m_RepMacs.Add(CurMac)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For example, type 12 with 4 channels gives D12;C4.
    ''' </summary>
    Private Function BuildAllowedKey(ByVal DevType As Integer, ByVal Channels As Integer) As String
        Return String.Format("D{0};C{1}", DevType, Channels)
    End Function

    ''' <summary>
    ''' A device is acceptable when its type and channel count match an available device's key, or a
    ''' key added for a type that ReplaceInfo allows in place of one.
    ''' </summary>
    Private Function CanBeUsedForAny(ByVal BoxRec As dbBox) As Boolean
        CanBeUsedForAny = False

        Dim CurKey As String

        Try
            ' Returns False when either the record or the key set is missing.
            If Not BoxRec Is Nothing And Not m_AllowedKeys Is Nothing Then
                CurKey = BuildAllowedKey(BoxRec.DevType, BoxRec.Channels)
                If m_AllowedKeys.Contains(CurKey) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Single-device mode: the candidate must have a different MAC from the device being replaced
    ''' and the same channel count, and must either share its type or be a type ReplaceAllowed
    ''' accepts for it. Returns False when m_SingleBox was not found during LoadAvailable.
    ''' </summary>
    Private Function CanBeUsedForSingle(ByVal BoxRec As dbBox) As Boolean
        CanBeUsedForSingle = False

        Try
            If ForSingleMac Then
                If Not BoxRec Is Nothing And Not m_SingleBox Is Nothing Then
                    If BoxRec.MacNum <> m_SingleBox.MacNum Then
                        If BoxRec.Channels = m_SingleBox.Channels Then
                            If BoxRec.DevType = m_SingleBox.DevType Then
                                Return True

                            ElseIf Not m_ReplaceInfo Is Nothing AndAlso
                                m_ReplaceInfo.ReplaceAllowed(m_SingleBox.DevType, BoxRec.DevType) Then
                                Return True
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the dragged data may land on the available row. The row must be unreplaced,
    ''' have no assignment and need no dial codes. The data must carry a dbBox with the same channel
    ''' count, and a different type must pass ReplaceAllowed with the available type first.
    ''' DiffTypes reports an allowed type mismatch, and lvItem and BoxRec are returned to the
    ''' caller.
    ''' </summary>
    Private Function CanBeUsedToReplace(ByVal e As System.Windows.Forms.DragEventArgs, ByRef DiffTypes As Boolean, ByRef lvItem As ListViewItem, ByRef BoxRec As dbBox) As Boolean
        Dim NewMac As String
        Dim NewType As Integer
        Dim NewChanns As Integer
        Dim ItemChecks As Boolean
        Dim WasHandled As Boolean

        CanBeUsedToReplace = False

        Try
            DiffTypes = False
            If e Is Nothing Then Exit Try
            If lvItem Is Nothing Then lvItem = GetDragOverItem(e)
            If lvItem Is Nothing Then Exit Try
            WasHandled = CBool(lvItem.Tag)
            NewMac = lvItem.SubItems(chAvaNewMac.Index).Text
            ItemChecks = CBool(lvItem.SubItems(9).Text)

            ' A non-empty assigned MAC means the row already has a replacement; it refuses drops
            ' until it is cleared.
            If WasHandled Or Len(NewMac) > 0 Or ItemChecks Then Exit Try
            If Not e.Data.GetDataPresent(GetType(dbBox)) Then Exit Try

            BoxRec = CType(e.Data.GetData(GetType(dbBox)), dbBox)
            NewType = CInt(Val((lvItem.SubItems(ColAvaDevType).Text)))
            NewChanns = CInt(Val((lvItem.SubItems(chAvaChannels.Index).Text)))

            ' Channel counts must match even when the types differ.
            If BoxRec.Channels <> NewChanns Then Exit Try
            If BoxRec.DevType <> NewType Then
                If m_ReplaceInfo Is Nothing OrElse
                    Not m_ReplaceInfo.ReplaceAllowed(NewType, BoxRec.DevType) Then
                    Exit Try
                End If
                DiffTypes = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return CanBeUsedToReplace
        End Try
    End Function

    ''' <summary>
    ''' Checks the devices of items still in state None by fetching verification files from them in
    ''' parallel, at most MaxThreads at once. Pass 1 checks None items; the user is then asked which
    ''' devices may go unsecured, and pass 2 checks again those still in RequestUnsecure. Next,
    ''' items with bad passwords are counted; if the user enters new passwords, those items return
    ''' to None and the whole cycle repeats. UnsecuredMacs returns the MACs the user allowed. The
    ''' result is False when a data directory, a transfer start or a transfer result failed.
    ''' </summary>
    Private Function CheckPasswords(ByRef UnsecuredMacs As HashSet(Of String)) As Boolean
        Dim j As Integer
        Dim curMac As String
        Dim errorMsg As String
        Dim IsGood As Boolean
        Dim Finished As Boolean
        Dim HasUnsecured As Boolean
        Dim NewMac As String
        Dim CurIP As String
        Dim PlatTag As String
        Dim DevType As Integer
        Dim VersObj As System.Version
        Dim StartFTP As Boolean
        Dim AlwaysSecure As Boolean
        Dim bItem As BOXITEM
        Dim tmpItem As clsReplaceItem
        Dim BoxFTP As clsBoxFTP
        Dim newPath As String
        Dim IAsync As IAsyncResult
        Dim DevDelegate As clsBoxFTP.GetFilesForVerifyDelegate = Nothing
        Dim GetBoxes As List(Of BOXITEM) = Nothing
        Dim DevParams As DeviceParams
        Dim secParams As SecureParams
        Dim BoxRec As dbBox = Nothing
        Dim BoxPasswds As List(Of clsPasswdItem) = Nothing
        Dim adapterIP As Net.IPAddress

        Try
            IsGood = True
            Finished = False
            HasUnsecured = False

            GetBoxes = New List(Of BOXITEM)
            UnsecuredMacs = New HashSet(Of String)

            ' With nothing queued, returns True with an empty UnsecuredMacs.
            If m_RepItems.Count <= 0 Then Exit Try

            While Not Finished
                For j = 1 To 2
                    GetBoxes.Clear()

                    ' The local adapter address is read once per pass and passed to every transfer
                    ' in that pass.
                    adapterIP = clsNetInterface.GetLocalIPAddress()
                    For Each tmpItem In m_RepItems
                        StartFTP = False
                        curMac = tmpItem.MacNum
                        NewMac = tmpItem.BoxRec.MacNum

                        If j = 1 Then
                            If tmpItem.State = CheckStates.Ready Then
                                Call SetItemStatus(curMac, "Waiting to Replace", WORK_COLOR)
                            ElseIf tmpItem.State = CheckStates.None Then
                                StartFTP = True
                            End If
                        ElseIf tmpItem.State = CheckStates.RequestUnsecure Then
                            ' Second pass: only RequestUnsecure items whose replacement MAC the
                            ' user agreed to unsecure are checked again.
                            If NewMac.Length > 0 AndAlso UnsecuredMacs.Contains(NewMac) Then
                                StartFTP = True
                            End If
                        End If

                        If StartFTP Then
                            ' Cancellation is checked both before and after waiting for a free
                            ' slot, because that wait can last as long as a transfer.
                            If m_Token.IsCancellationRequested Then
                                Finished = True
                                Exit For
                            End If

                            ' When MaxThreads transfers are running, one is collected before
                            ' another starts. With MaxThreads 4, for example, the fifth item waits
                            ' until one of the first four finishes.
                            If GetBoxes.Count >= m_NetOps.MaxThreads AndAlso Not WaitForAndProcessThread(GetBoxes) Then
                                IsGood = False
                            End If

                            If m_Token.IsCancellationRequested Then
                                Finished = True
                                Exit For
                            End If

                            ' The item goes back to None before its check, so a second-pass retry
                            ' starts clean.
                            tmpItem.ErrorMsg = ""
                            tmpItem.State = CheckStates.None
                            Call SetItemStatus(curMac, "Checking Device", WORK_COLOR)
                            BoxRec = tmpItem.BoxRec
                            NewMac = BoxRec.MacNum
                            CurIP = BoxRec.IPAddr
                            DevType = BoxRec.DevType
                            VersObj = BoxRec.GetVersion
                            PlatTag = BoxRec.PlatformTag
                            ' Registering the record lets the tracker supply its secure parameters
                            ' and later receive a RequestUnsecure result for it.
                            m_SecureTracker.AddItem(BoxRec, True)

                            ' Each replacement device gets its own data directory under the shared
                            ' data path. An empty path means it could not be created.
                            newPath = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, NewMac)
                            If Len(newPath) = 0 Then
                                IsGood = False
                                errorMsg = "File System Error"
                                tmpItem.ErrorMsg = errorMsg
                                tmpItem.State = CheckStates.Failed
                                Call SetItemStatus(curMac, errorMsg, FAIL_COLOR)
                                Continue For
                            End If

                            IAsync = Nothing
                            BoxFTP = New clsBoxFTP(m_ShellOps)
                            AlwaysSecure = DEVINFO(DevType).AlwaysSecureComm(PlatTag)
                            secParams = m_SecureTracker.GetSecureParams(NewMac, AlwaysSecure)
                            DevParams = New DeviceParams(NewMac, CurIP, DevType, VersObj)
                            BoxPasswds = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd)
                            Call BoxFTP.Initialize(DevParams, secParams, m_NetOps, BoxPasswds, m_Token.Token, adapterIP)

                            DevDelegate = New clsBoxFTP.GetFilesForVerifyDelegate(AddressOf BoxFTP.GetFilesForVerify)
                            Try
                                ' Runs GetFilesForVerify on a thread pool thread. Its result is
                                ' collected by WaitForAndProcessThread.
                                IAsync = DevDelegate.BeginInvoke(newPath, True, Nothing, Nothing)

                            Catch ex As Exception
                                IsGood = False
                                Trace.WriteLine(ex.ToString)
                            End Try

                            ' A transfer that could not start fails at once, and its clsBoxFTP is
                            ' disposed here because no BOXITEM holds it.
                            If IAsync Is Nothing Then
                                IsGood = False
                                errorMsg = "Transfer Error"
                                tmpItem.ErrorMsg = errorMsg
                                tmpItem.State = CheckStates.Failed
                                Call SetItemStatus(curMac, errorMsg, FAIL_COLOR)
                                DevDelegate = Nothing
                                BoxFTP.Dispose()
                                BoxFTP = Nothing

                            Else
                                bItem = New BOXITEM
                                bItem.RepItem = tmpItem
                                bItem.FilePath = newPath
                                bItem.IAsync = IAsync
                                bItem.BoxFTP = BoxFTP
                                bItem.FTPDeleg = DevDelegate
                                GetBoxes.Add(bItem)
                                Call milliseconds(125)
                            End If
                        End If
                    Next tmpItem

                    Dim reduce As Integer
                    ' Collects the remaining transfers. If a call removes nothing, collecting
                    ' stops and the cycle ends as failed rather than looping forever.
                    While GetBoxes.Count > 0
                        reduce = GetBoxes.Count
                        If Not WaitForAndProcessThread(GetBoxes) Then
                            IsGood = False
                        End If
                        If GetBoxes.Count > 0 AndAlso GetBoxes.Count = reduce Then
                            Finished = True
                            IsGood = False
                            Exit While
                        End If
                    End While

                    ' The user is asked only after a clean pass 1. HasUnsecured stays True for
                    ' later cycles, so the prompt appears at most once. An empty answer skips pass
                    ' 2.
                    If j = 2 OrElse Finished OrElse HasUnsecured OrElse m_Token.IsCancellationRequested OrElse GetBoxes.Count > 0 Then
                        Exit For
                    Else
                        HasUnsecured = True
                        UnsecuredMacs = m_SecureTracker.PromptForUnsecure(True, True)
                        If UnsecuredMacs.Count = 0 Then Exit For
                    End If
                Next j

                Call PASS_TRACK.RemoveExtraPasswdNotUsed()
                If m_Token.IsCancellationRequested Then
                    Finished = True
                ElseIf Not Finished Then
                    ' Bad-password items go back to None before the password form is shown, so the
                    ' next cycle checks them with the new passwords. The loop ends when there are
                    ' none, when the run is cancelled, or when the form is declined.
                    Dim badPass As Integer = 0
                    For Each tmpItem In m_RepItems
                        If tmpItem.State = CheckStates.BadPasswd Then
                            badPass += 1
                            tmpItem.State = CheckStates.None
                        End If
                    Next tmpItem
                    If badPass = 0 OrElse m_Token.IsCancellationRequested OrElse Not PASS_TRACK.ShowPasswordForm(False, False, badPass, False, Me) Then
                        Finished = True
                    End If
                End If
            End While
            Call PASS_TRACK.RemoveExtraPasswdNotUsed()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            IsGood = False
        End Try

        Return IsGood
    End Function

    ''' <summary>
    ''' Releases replacements assigned to available rows, either the selected rows or all rows,
    ''' skipping rows already replaced. Each released record goes back into lvReplace as usable
    ''' through AddReplaceItem. Status text is cleared except on rows that need dial codes, so their
    ''' notice stays. Returns False when an assigned MAC has no record in m_RepRecs or a row could
    ''' not be added back.
    ''' </summary>
    Private Function ClearAvailItems(ByVal SelectedOnly As Boolean) As Boolean
        Dim HasItems As Boolean
        Dim replaceMac As String
        Dim IsGood As Boolean
        Dim WasHandled As Boolean
        Dim objItem As ListViewItem
        Dim objRec As dbBox = Nothing

        Try
            IsGood = True
            If SelectedOnly Then
                If lvAvail.SelectedItems.Count > 0 Then HasItems = True
            Else
                If lvAvail.Items.Count > 0 Then HasItems = True
            End If

            If HasItems Then
                lvAvail.BeginUpdate()
                lvReplace.BeginUpdate()
                lvReplace.ListViewItemSorter = Nothing

                For Each objItem In lvAvail.Items
                    WasHandled = CBool(objItem.Tag)
                    If SelectedOnly Then
                        HasItems = objItem.Selected
                    Else
                        HasItems = True
                    End If

                    ' Replaced rows keep their assignment; only pending assignments are released.
                    If HasItems AndAlso Not WasHandled Then
                        replaceMac = objItem.SubItems(chAvaNewMac.Index).Text

                        Dim ItemChecks As Boolean = CBool(objItem.SubItems(9).Text)
                        objItem.SubItems(chAvaNewMac.Index).Text = ""
                        If Not ItemChecks Then
                            objItem.SubItems(chAvaStatus.Index).Text = ""
                        End If

                        If Len(replaceMac) > 0 Then
                            If Not m_RepRecs.ContainsKey(replaceMac) Then
                                IsGood = False
                            Else
                                objRec = m_RepRecs.Item(replaceMac)
                                If Not AddReplaceItem(objRec, True) Then
                                    IsGood = False
                                End If
                            End If
                        End If
                    End If
                Next objItem
            End If

            Return IsGood

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lvAvail.EndUpdate()
            ' Sorting and EndUpdate run in Finally so both lists are redrawn even after an
            ' exception.
            m_ReplaceSorter.SortListView(lvReplace)
            lvReplace.EndUpdate()
            Call SetStatusMsg("", WORK_COLOR)
        End Try
    End Function

    ''' <summary>
    ''' Returns empty text when the type is unknown; otherwise the stored description is passed
    ''' through BuildDevTypeDesc with the one-way flag.
    ''' </summary>
    Private Function GetDevTypeDesc(ByVal DevType As Integer, ByVal OneWayFlag As Boolean) As String
        GetDevTypeDesc = ""

        Try
            If Not m_DevTypes Is Nothing AndAlso m_DevTypes.ContainsKey(DevType) Then
                GetDevTypeDesc = m_DevTypes.Item(DevType).Description
                GetDevTypeDesc = DEVINFO.BuildDevTypeDesc(GetDevTypeDesc, DevType, OneWayFlag)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the type has a record; VersObj is then that type's required version.
    ''' Otherwise VersObj is the default version, so callers always get an object.
    ''' </summary>
    Private Function GetDevTypeReqVers(ByVal DevType As Integer, ByRef VersObj As System.Version) As Boolean
        Dim gotReq As Boolean = False

        Try
            If Not m_DevTypes Is Nothing AndAlso m_DevTypes.ContainsKey(DevType) Then
                VersObj = m_DevTypes.Item(DevType).GetReqVersion
                gotReq = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not gotReq Then
                VersObj = VersFuncs.DefaultVersion()
            End If
        End Try

        Return gotReq
    End Function

    ''' <summary>
    ''' Drag coordinates are in screen space and are converted to lvAvail client space before hit
    ''' testing. Any failure returns Nothing.
    ''' </summary>
    Private Function GetDragOverItem(ByVal e As System.Windows.Forms.DragEventArgs) As ListViewItem
        GetDragOverItem = Nothing

        Try
            If Not e Is Nothing Then
                Dim pt As Point = lvAvail.PointToClient(New Point(e.X, e.Y))
                Return lvAvail.GetItemAt(pt.X, pt.Y)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Fills lvAvail with database devices in the chosen scan state whose tool and firmware
    ''' versions are valid, limited to m_SingleMac when it is set, and rebuilds m_AllowedKeys from
    ''' them. Each row carries hidden subitems for type, version and the dial-code flag, which other
    ''' handlers read. Returns False when a read or row insertion fails; rows loaded before the
    ''' failure stay in the list.
    ''' </summary>
    Private Function LoadAvailable() As Boolean
        Dim BoxName As String
        Dim macVal As String
        Dim newTypeStr As String
        Dim newVersStr As String
        Dim newChanns As Integer
        Dim newType As Integer
        Dim LoadChecks As Boolean = False
        Dim NeedsCodes As Boolean

        Dim IsGood As Boolean
        Dim strKey As String
        Dim j As Integer
        Dim newRec As dbBox
        Dim NewVersion As System.Version
        Dim newItem As ListViewItem
        Dim CanUpType As HashSet(Of DeviceEnums.DeviceTypes)

        Dim Criteria As BoxConditions = Nothing
        Dim FoundBoxes As List(Of dbBox) = Nothing
        Dim HasCodes As HashSet(Of String) = Nothing

        Try
            IsGood = True
            ' Reset first, so single mode holds no stale record if the device is missing from the
            ' database.
            m_SingleBox = Nothing
            lvAvail.BeginUpdate()
            lvAvail.ListViewItemSorter = Nothing
            If Not m_AvailTracker.ClearList Then
                IsGood = False
            End If
            If Not m_AllowedKeys Is Nothing Then
                m_AllowedKeys.Clear()
            Else
                m_AllowedKeys = New HashSet(Of String)
            End If

            ' Only records whose scan state equals this criterion value are returned.
            Criteria = New BoxConditions
            Criteria.UseScanState = True
            Criteria.ScanState = 4
            If ForSingleMac Then
                Criteria.SelectedMacs = New HashSet(Of String)
                Criteria.SelectedMacs.Add(m_SingleMac)
            End If

            If Not dbAccess.Boxes_GetAll(FoundBoxes, Criteria) Then
                IsGood = False
            ElseIf FoundBoxes.Count > 0 Then

                ' HasCodes holds the MACs whose channels still need dial codes. If the query
                ' fails, every device without serial cards is flagged as needing codes.
                If Not dbAccess.Channels_GetNeedsCodeMacs(HasCodes) Then
                    IsGood = False
                    LoadChecks = True
                End If

                For Each newRec In FoundBoxes
                    Dim WasDefined As Boolean = False
                    ' Devices whose versions are not valid for this tool are not offered.
                    If ValidDeviceVersions(newRec) Then
                        NeedsCodes = False
                        macVal = newRec.MacNum

                        If Not ForSingleMac Then
                            WasDefined = True
                        ElseIf m_SingleMac = macVal Then
                            WasDefined = True
                            m_SingleBox = newRec
                        End If

                        If WasDefined Then
                            newType = newRec.DevType
                            newChanns = newRec.Channels
                            NewVersion = newRec.GetVersion
                            newTypeStr = GetDevTypeDesc(newType, newRec.OneWayFlag)
                            newVersStr = DEVINFO.FixSoftwareRev(NewVersion, newRec.StartupRev, newType)
                            BoxName = newRec.BoxName
                            If Len(BoxName) = 0 Then BoxName = macVal

                            If Not DEVINFO(newType).HasSerialCards Then
                                If LoadChecks Then
                                    NeedsCodes = True
                                ElseIf HasCodes IsNot Nothing AndAlso HasCodes.Contains(macVal) Then
                                    NeedsCodes = True
                                End If
                            End If

                            newItem = New ListViewItem(BoxName)
                            newItem.UseItemStyleForSubItems = False
                            newItem.Name = macVal
                            ' Tag False marks the row as not yet replaced; SetItemReplaced sets it
                            ' to True.
                            newItem.Tag = CType(False, Object)
                            newItem.SubItems.Add(macVal)
                            newItem.SubItems.Add(newTypeStr)
                            newItem.SubItems.Add(CStr(newChanns))
                            newItem.SubItems.Add(newVersStr)
                            ' Placeholders that other handlers fill with the assigned MAC and the
                            ' status.
                            newItem.SubItems.Add("")
                            newItem.SubItems.Add("")
                            newItem.SubItems.Add(CStr(newType))
                            newItem.SubItems.Add(NewVersion.ToString)
                            newItem.SubItems.Add(CStr(NeedsCodes))

                            If NeedsCodes Then
                                newItem.SubItems(chAvaStatus.Index).Text = "Dialcodes Required"
                                newItem.SubItems(chAvaStatus.Index).ForeColor = FAIL_COLOR
                            End If

                            If Not m_AvailTracker.AddItem(newItem) Then
                                IsGood = False
                            End If


                            ' A device that still needs dial codes cannot be replaced, so it adds
                            ' no keys. A device with a new key also admits, with the same channel
                            ' count, every type that ReplaceInfo lists for its type. For example,
                            ' type 12 with 4 channels adds D12;C4 and, if type 15 may replace it,
                            ' also D15;C4.
                            If Not NeedsCodes Then
                                strKey = BuildAllowedKey(newType, newChanns)
                                If Not m_AllowedKeys.Contains(strKey) Then
                                    m_AllowedKeys.Add(strKey)
                                    If Not m_ReplaceInfo Is Nothing Then
                                        CanUpType = m_ReplaceInfo.GetReplaceTypes(newType)

                                        If Not CanUpType Is Nothing AndAlso CanUpType.Count > 0 Then
                                            For Each j In CanUpType
                                                strKey = BuildAllowedKey(j, newChanns)
                                                If Not m_AllowedKeys.Contains(strKey) Then
                                                    m_AllowedKeys.Add(strKey)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next newRec
            End If

            ' A width of -2 fits the status column to its header and contents.
            lvAvail.Columns(chAvaStatus.Index).Width = -2
            Return IsGood

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lvAvail.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Reloads every non-sample box record into m_RepRecs and lists those that are in a
    ''' replace-allowing scan state, verified, valid in version and fit the current target. Records
    ''' that are not listed stay in m_RepRecs, so later scans and drops can still find them.
    ''' </summary>
    Private Function LoadReplacement() As Boolean
        Dim newRec As dbBox = Nothing
        Dim CanBeUsed As Boolean
        Dim IsGood As Boolean
        Dim Criteria As BoxConditions = Nothing

        Try
            IsGood = True
            lvReplace.BeginUpdate()
            lvReplace.ListViewItemSorter = Nothing
            If Not m_ReplaceTracker.ClearList Then IsGood = False
            If Not m_RepRecs Is Nothing Then
                m_RepRecs.Clear()
            Else
                m_RepRecs = New Dictionary(Of String, dbBox)
            End If
            If Not m_RepMacs Is Nothing Then
                m_RepMacs.Clear()
            Else
                m_RepMacs = New HashSet(Of String)
            End If

            Criteria = New BoxConditions
            Criteria.ExcludeSample = True
            ' Boxes_GetAll fills m_RepRecs itself, keyed by the MAC that every other lookup uses.
            If Not dbAccess.Boxes_GetAll(m_RepRecs, Criteria) Then
                IsGood = False
            ElseIf (Not m_RepRecs Is Nothing) AndAlso m_RepRecs.Count > 0 Then

                For Each newRec In m_RepRecs.Values
                    CanBeUsed = False

                    ' Only database devices that were verified and are in a replace-allowing scan
                    ' state are offered here; devices found on the network come in through
                    ' cmdFind_Click.
                    If DeviceInfo.StateAllowsReplace(newRec.ScanState) AndAlso
                        newRec.WasVerified AndAlso ValidDeviceVersions(newRec) Then

                        If ForSingleMac Then
                            CanBeUsed = CanBeUsedForSingle(newRec)
                        Else
                            CanBeUsed = CanBeUsedForAny(newRec)
                        End If

                        If CanBeUsed Then
                            If Not AddReplaceItem(newRec, True) Then
                                IsGood = False
                            End If
                        End If
                    End If
                Next

            End If
            lvReplace.Columns(chRepVersion.Index).Width = -2

            Return IsGood

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvReplace.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Runs on a thread pool thread. For each queued item it checks state and data, looks up the
    ''' encryption key for the device's group, then checks and pushes network settings. Inside a
    ''' database transaction it then replaces the old record with a clone of the new one, pushes the
    ''' settings again and resets the device. A failure at any step rolls back only that item and
    ''' marks its row, and the loop moves on to the next item. Returns True only when no item
    ''' failed.
    ''' </summary>
    Private Function PerformReplace(ByRef DataOnly As Boolean) As Boolean
        Dim PerformItem As Integer
        Dim curMac As String = ""
        Dim newMac As String = ""
        Dim newType As Integer
        Dim newChanns As Integer
        Dim DHCPo As Boolean
        Dim NewIP As String
        Dim NewMask As String
        Dim NewGateway As String
        Dim NewDNS1 As String
        Dim NewDNS2 As String
        Dim NetErrMsg As String
        Dim HadErrors As Boolean
        Dim IsGood As Boolean = False
        Dim StartedTrans As String = ""
        Dim PassKey As String
        Dim GroupKey As String
        Dim SynchNet As Boolean
        Dim NewPercent As Integer
        Dim ResetData As Boolean
        Dim OneDone As Boolean
        Dim DoUpdateAll As Boolean
        Dim repItem As clsReplaceItem = Nothing
        Dim cSynchItem As VoipComm.IPDataItem = Nothing
        Dim cSynch As VoipComm.clsUDPComm = Nothing
        Dim objDBc As dbBox = Nothing
        Dim objNewc As dbBox = Nothing
        Dim NetObj As dbNetwork = Nothing
        Dim UnsecuredMacs As HashSet(Of String) = Nothing
        Dim PassKeys As Dictionary(Of String, String)
        Dim repInfo As ReplaceRules = Nothing

        Try
            HadErrors = False
            Call SetProgressValue(ProgMin)
            PASS_TRACK.StartPasswordPrompts()

            ' Earlier secure results are cleared; CheckPasswords registers each device again.
            m_SecureTracker.ClearItems()

            m_ResetMacs.Clear()
            If Not m_RepItems Is Nothing AndAlso m_RepItems.Count > 0 Then
                PassKeys = New Dictionary(Of String, String)

                ' Data-only runs skip the device check and never create the UDP connection, so no
                ' network work happens.
                If Not DataOnly Then
                    ' Its Boolean result is not used; the state each item received during the
                    ' check decides whether it is replaced.
                    CheckPasswords(UnsecuredMacs)
                    cSynch = New VoipComm.clsUDPComm
                End If

                For PerformItem = 0 To m_RepItems.Count - 1
                    Try
                        StartedTrans = ""
                        curMac = ""
                        newMac = ""
                        IsGood = True
                        SynchNet = False
                        ResetData = False
                        DoUpdateAll = False
                        repItem = m_RepItems.Item(PerformItem)
                        curMac = repItem.MacNum
                        PassKey = String.Empty
                        repInfo = Nothing

                        ' Items fill 0 to 90 percent. With 3 items the bar shows 30, 60 and 90;
                        ' with 7 items the first shows Int(1/7*90) = 12.
                        NewPercent = CInt(Int((PerformItem + 1) / m_RepItems.Count * 90))
                        Call SetProgressValue(NewPercent)

                        ' Items not Ready fail here without a message of their own, keeping any
                        ' error the check recorded.
                        If repItem.State <> CheckStates.Ready Then
                            IsGood = False
                        ElseIf m_Token.IsCancellationRequested Then
                            repItem.ErrorMsg = "Canceled"
                            IsGood = False
                        Else
                            Call SetItemStatus(curMac, "Preparing device", WORK_COLOR)
                            newType = repItem.DevType
                            newChanns = repItem.Channels
                            objNewc = repItem.BoxRec
                            If Not objNewc Is Nothing Then
                                newMac = objNewc.MacNum
                            End If

                            If IsGood AndAlso (Len(curMac) = 0 Or Len(newMac) = 0 Or objNewc Is Nothing) Then
                                repItem.ErrorMsg = "Invalid Data"
                                IsGood = False
                            End If

                            ' A different replacement type needs replace rules from ReplaceInfo.
                            ' From then on, newType is the replacement's type, so FixedNetwork,
                            ' IgnoresDNS and IgnoresDHCP are looked up for that type.
                            If IsGood AndAlso newType <> objNewc.DevType Then
                                repInfo = m_ReplaceInfo.GetReplaceRules(newType, objNewc.DevType)
                                If repInfo Is Nothing Then
                                    repItem.ErrorMsg = "Invalid Type"
                                    IsGood = False
                                Else
                                    newType = objNewc.DevType
                                End If
                            End If

                            ' Channel counts must match exactly; no conversion between counts
                            ' exists.
                            If IsGood AndAlso newChanns <> objNewc.Channels Then
                                repItem.ErrorMsg = "Invalid Channels"
                                IsGood = False
                            End If

                            If IsGood AndAlso Not DataOnly Then
                                GroupKey = objNewc.EncryptGroup
                                ' Keys are cached per encryption group for the run, so each group
                                ' is read from the database once. An empty result is not cached
                                ' and is read again for the next device in that group.
                                If Not String.IsNullOrWhiteSpace(GroupKey) Then
                                    If PassKeys.ContainsKey(GroupKey) Then
                                        PassKey = PassKeys.Item(GroupKey)
                                    Else
                                        PassKey = dbAccess.EncryptCache_GetKeyFromGroup(GroupKey)
                                        If Not String.IsNullOrWhiteSpace(PassKey) Then
                                            PassKeys.Add(GroupKey, PassKey)
                                        End If
                                    End If
                                End If
                            End If

                            ' Fixed-network types skip all network work and are replaced in the
                            ' database only.
                            If IsGood AndAlso Not DataOnly AndAlso Not DEVINFO(newType).FixedNetwork Then
                                Call SetItemStatus(curMac, "Checking network", WORK_COLOR)
                                ' Network settings are read from the old device's record (curMac)
                                ' and applied to the new device.
                                If Not dbAccess.Network_GetItem(NetObj, curMac) Then
                                    repItem.ErrorMsg = "Network Error"
                                    IsGood = False
                                Else
                                    DHCPo = NetObj.EditDHCP
                                    NewIP = NetObj.EditIP
                                    NewMask = NetObj.NetMask
                                    NewGateway = NetObj.Gateway
                                    If DEVINFO(newType).IgnoresDNS Then
                                        NewDNS1 = ""
                                        NewDNS2 = ""
                                    Else
                                        NewDNS1 = NetObj.DNS1
                                        NewDNS2 = NetObj.DNS2
                                    End If

                                    ' With DHCP, only type support is checked. Static settings are
                                    ' checked in this order: mask, gateway, the two DNS servers,
                                    ' IP, then the combined configuration, stopping at the first
                                    ' failure. Empty gateway and DNS values are allowed.
                                    If DHCPo Then
                                        If DEVINFO(newType).IgnoresDHCP Then
                                            repItem.ErrorMsg = "DHCP Unsupported"
                                            IsGood = False
                                        End If
                                    Else
                                        If IsGood AndAlso Not ValidSubnetMask(NewMask) Then
                                            repItem.ErrorMsg = "Invalid Netmask"
                                            IsGood = False
                                        End If
                                        If IsGood AndAlso Len(NewGateway) > 0 AndAlso Not ValidIPString(NewGateway) Then
                                            repItem.ErrorMsg = "Invalid Gateway"
                                            IsGood = False
                                        End If
                                        If IsGood AndAlso Len(NewDNS1) > 0 AndAlso Not ValidIPString(NewDNS1) Then
                                            repItem.ErrorMsg = "Invalid Pre DNS"
                                            IsGood = False
                                        End If
                                        If IsGood AndAlso Len(NewDNS2) > 0 AndAlso Not ValidIPString(NewDNS2) Then
                                            repItem.ErrorMsg = "Invalid Alt DNS"
                                            IsGood = False
                                        End If
                                        If IsGood AndAlso Not ValidIPString(NewIP) Then
                                            repItem.ErrorMsg = "Invalid IP"
                                            IsGood = False
                                        End If
                                        If IsGood Then
                                            NetErrMsg = String.Empty
                                            If Not IPSupport.ValidNetworkConfig(NewIP, NewMask, NewGateway, NetErrMsg) Then
                                                repItem.ErrorMsg = "Invalid Network"
                                                IsGood = False
                                            End If
                                        End If
                                    End If

                                    If IsGood Then
                                        SynchNet = True
                                        cSynchItem = New VoipComm.IPDataItem
                                        cSynchItem.MacNum = newMac
                                        cSynchItem.DevType = objNewc.DevType
                                        cSynchItem.CurrentIP = objNewc.IPAddr
                                        cSynchItem.DHCP = DHCPo
                                        cSynchItem.IPAddr = NewIP
                                        cSynchItem.NetMask = NewMask
                                        cSynchItem.Gateway = NewGateway
                                        cSynchItem.DNS1 = NewDNS1
                                        cSynchItem.DNS2 = NewDNS2
                                        ' The first push happens before any database change, so a
                                        ' device that cannot take the settings fails without
                                        ' touching the database.
                                        If Not cSynch.SetDeviceIPData(cSynchItem, PassKey) Then
                                            repItem.ErrorMsg = If(DHCPo, "DHCP Synch Error", "Synch Error")
                                            IsGood = False
                                        End If
                                    End If
                                End If
                            End If


                            If IsGood Then
                                Call SetItemStatus(curMac, "Replacing data", WORK_COLOR)
                                ' StartedTrans receives the transaction identifier, which the
                                ' exception handler's rollback uses.
                                If Not dbAccess.Transaction_Begin(StartedTrans) Then
                                    IsGood = False
                                Else
                                    If IsGood Then
                                        ' A clone is written to the database. UseSecure is cleared
                                        ' on it when the user allowed this device to run
                                        ' unsecured.
                                        objDBc = objNewc.Clone
                                        If objDBc Is Nothing Then
                                            repItem.ErrorMsg = "Data Replace Error"
                                            IsGood = False
                                        Else
                                            If Not UnsecuredMacs Is Nothing AndAlso UnsecuredMacs.Contains(objDBc.MacNum) Then
                                                objDBc.UseSecure = False
                                            End If

                                            ' DoUpdateAll starts False for each item and can
                                            ' change only through this call. A True result for any
                                            ' item triggers the security synchronization after the
                                            ' loop.
                                            If Not dbAccess.Devices_ReplaceDevice(curMac, objDBc, repInfo, SynchNet, DoUpdateAll) Then
                                                repItem.ErrorMsg = "Data Replace Error"
                                                IsGood = False
                                            End If
                                        End If
                                    End If


                                    If IsGood Then
                                        If SynchNet Then
                                            Call SetItemStatus(curMac, "Synching network", WORK_COLOR)
                                            ' The second push and the reset happen inside the
                                            ' transaction, so a synch or reset failure rolls back
                                            ' the record change.
                                            If Not cSynch.SetDeviceIPData(cSynchItem, PassKey) Then
                                                repItem.ErrorMsg = If(DHCPo, "DHCP Synch Error", "Synch Error")
                                                IsGood = False
                                            Else
                                                Call SetItemStatus(curMac, "Resetting", WORK_COLOR)
                                                If Not cSynch.ResetDevice(newMac, cSynchItem.DevType, cSynchItem.CurrentIP, PassKey, False) Then
                                                    repItem.ErrorMsg = "Reset Error"
                                                    IsGood = False
                                                Else
                                                    ResetData = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    If Not IsGood Then
                                        Call dbAccess.Transaction_Rollback()
                                    ElseIf Not dbAccess.Transaction_Commit() Then
                                        repItem.ErrorMsg = "Data Commit Error"
                                        IsGood = False
                                    Else
                                        ' Cleared after the commit so the exception handler's
                                        ' rollback never targets a committed transaction.
                                        StartedTrans = ""
                                        m_ReplaceDataOnly = DataOnly
                                        If DoUpdateAll Then
                                            OneDone = True
                                        End If
                                        If Not m_ReplaceMacs.Contains(newMac) Then
                                            m_ReplaceMacs.Add(newMac)
                                        End If
                                        Call SetItemReplaced(curMac)
                                        If DataOnly Then
                                            Call SetItemStatus(curMac, "Replace Complete", GOOD_COLOR)
                                        Else
                                            Call SetItemStatus(curMac, "Data Update Required", GOOD_COLOR)
                                        End If

                                        Call VOL_STATES.RemoveDevice(curMac)
                                        Call VOL_STATES.RemoveDevice(newMac)

                                        ' Reset devices are recorded. In timed mode each reset
                                        ' restarts the reset thread's counter.
                                        If ResetData Then
                                            m_ResetMacs.Add(newMac)
                                            If Not m_WaitByItem Then
                                                Call StartTimedResetThread()
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' An exception rolls back by transaction identifier, which is empty when
                        ' no transaction was opened or the commit already happened.
                        IsGood = False
                        Call dbAccess.Transaction_Rollback(StartedTrans)
                        Trace.WriteLine(ex.ToString)

                    Finally
                        ' A failure with no recorded message shows a generic Failed status.
                        If Not IsGood Then
                            HadErrors = True
                            If Len(repItem.ErrorMsg) = 0 Then
                                Call SetItemStatus(curMac, "Failed", FAIL_COLOR)
                            Else
                                Call SetItemStatus(curMac, repItem.ErrorMsg, FAIL_COLOR)
                            End If
                        End If
                    End Try
                Next PerformItem

                ' Security data is synchronized once, in its own transaction, after all items. If
                ' this fails, the run reports errors but the replacements already committed stay.
                If OneDone Then
                    Dim SyncGood As Boolean = False
                    Try
                        StartedTrans = ""
                        If Not dbAccess.Transaction_Begin(StartedTrans) Then
                            HadErrors = True
                        ElseIf Not dbAccess.Security_Synchronize("", True) Then
                            HadErrors = True
                        Else
                            SyncGood = True
                        End If
                    Catch ex As Exception
                        HadErrors = True
                        Trace.WriteLine(ex.ToString)
                    Finally
                        If Not SyncGood Then
                            Call dbAccess.Transaction_Rollback(StartedTrans)
                        ElseIf Not dbAccess.Transaction_Commit(StartedTrans) Then
                            HadErrors = True
                        End If
                    End Try
                End If
            End If

            Call SetProgressValue(ProgMax)
            Return Not HadErrors

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The UDP connection created for non-data-only runs is disposed whatever happens.
            If Not cSynch Is Nothing Then
                cSynch.Dispose()
                cSynch = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Callback on the worker thread after PerformReplace ends. EndInvoke returns PerformReplace's
    ''' result and, through the ByRef parameter, the DataOnly flag that was passed in, held here in
    ''' DoUpdateAll. A successful data-only run therefore shows the all-replacements message, and a
    ''' successful full run shows the continue-to-transfer message. If EndInvoke throws, Perform
    ''' stays False and the failure message shows. SetEnvironmentNormal always runs last, so the
    ''' form leaves the working state.
    ''' </summary>
    Private Sub ReplaceComplete(ByVal ar As IAsyncResult)
        Dim StatStr As String
        Dim Perform As Boolean
        Dim DoUpdateAll As Boolean

        Try
            Try
                Perform = m_RepDeleg.EndInvoke(DoUpdateAll, ar)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            If Perform Then
                If DoUpdateAll Then
                    StatStr = "All selected data replacements have been made at this time"
                Else
                    StatStr = "Initial replacements were made.  Continue to transfer user data."
                End If
                Call SetStatusMsg(StatStr, GOOD_COLOR)
            Else
                StatStr = "The selected data replacements could not be fully completed"
                Call SetStatusMsg(StatStr, FAIL_COLOR)
            End If

            ' In wait-per-item mode the bar is cleared and the modal reset dialog is shown before
            ' the controls are enabled again.
            If m_WaitByItem Then
                Call SetProgressValue(0)
                Call WaitForItemsReset()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Call SetEnvironmentNormal()
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the Find and Stop buttons; focus moves to Stop while scanning.
    ''' </summary>
    Private Sub SetButtonsForFind(ByVal AreFinding As Boolean)
        Try
            cmdFind.Visible = Not AreFinding
            cmdStopFind.Visible = AreFinding
            cmdStopFind.Enabled = AreFinding
            If AreFinding Then
                cmdStopFind.Focus()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the controls after load, scan or replace. Called from the worker thread, it runs
    ''' itself synchronously on the UI thread, and only that UI-thread run clears m_AreWorking,
    ''' through DoWork. Action buttons are enabled only if at least one available row is not yet
    ''' replaced. Data-only can be changed only before any replacement succeeds, so runs in one
    ''' dialog session never mix modes.
    ''' </summary>
    Private Sub SetEnvironmentNormal()
        Dim DoWork As Boolean = False
        Dim CanChange As Boolean

        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal))
            Else
                DoWork = True
                Call SetProgressValue(ProgMin)
                StepList1.ListDisabled = False
                If Not m_RepItems Is Nothing Then
                    m_RepItems.Clear()
                End If
                cmdContinue.Enabled = True
                ' Shows Close while nothing has been replaced and Continue once something has.
                cmdContinue.Text = If(m_ReplaceMacs.Count = 0, "&Close", "&Continue")

                cmdStopReplace.Visible = False
                cmdStopReplace.Enabled = False
                cmdStopFind.Visible = False
                cmdStopFind.Enabled = False

                If lvAvail.Items.Count = 0 Then
                    cmdReplace.Visible = True
                    cmdReplace.Enabled = False
                    cmdFind.Visible = True
                    cmdFind.Enabled = False
                    cmdClear.Enabled = False
                    cmdClearAll.Enabled = False
                    chkDataOnly.Enabled = False
                    chkUpdateAll.Enabled = False

                Else
                    CanChange = False
                    For Each objItem As ListViewItem In lvAvail.Items
                        If CBool(objItem.Tag) = False Then
                            CanChange = True
                            Exit For
                        End If
                    Next

                    cmdReplace.Visible = True
                    cmdReplace.Enabled = CanChange
                    cmdFind.Visible = True
                    cmdFind.Enabled = CanChange
                    cmdClear.Enabled = CanChange
                    cmdClearAll.Enabled = CanChange

                    If m_ReplaceMacs.Count = 0 Then
                        chkDataOnly.Enabled = True
                    Else
                        chkDataOnly.Enabled = False
                    End If

                    Call SetUpdateAllState()

                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If DoWork Then
                m_AreWorking = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Locks the form for a replace run: only Stop stays active, selections are cleared, and the
    ''' cancellation source is set up for this run.
    ''' </summary>
    Private Sub SetEnvironmentStart()
        Try
            m_AreWorking = True

            cmdContinue.Enabled = False

            cmdStopReplace.Visible = True
            cmdStopReplace.Enabled = True
            cmdReplace.Visible = False
            cmdReplace.Enabled = False
            cmdFind.Enabled = False
            cmdStopFind.Visible = False
            cmdStopFind.Enabled = False
            cmdClear.Enabled = False
            cmdClearAll.Enabled = False
            chkDataOnly.Enabled = False
            chkUpdateAll.Enabled = False
            InitCancelToken(m_Token)

            lvAvail.SelectedItems.Clear()
            lvReplace.SelectedItems.Clear()

            Call SetStatusMsg("Replacing devices.  Please wait...", WORK_COLOR)
            StepList1.ListDisabled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Locks every action while closing waits for reset devices; the message uses WAIT_COLOR.
    ''' </summary>
    Private Sub SetEnvironmentWaitForTimedReset()
        Try
            m_WaitingForReset = True
            cmdContinue.Enabled = False

            cmdStopReplace.Visible = False
            cmdStopReplace.Enabled = False
            cmdReplace.Visible = True
            cmdReplace.Enabled = False
            cmdFind.Enabled = False
            cmdStopFind.Visible = False
            cmdStopFind.Enabled = False
            cmdClear.Enabled = False
            cmdClearAll.Enabled = False
            chkDataOnly.Enabled = False
            chkUpdateAll.Enabled = False

            Call SetStatusMsg("Please wait while replaced devices finish resetting...", WAIT_COLOR)
            StepList1.ListDisabled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the available row as replaced by setting its Tag to True, which excludes it from later
    ''' runs, drops and clears. The synchronous Invoke means the flag is set before PerformReplace
    ''' continues.
    ''' </summary>
    Private Sub SetItemReplaced(ByVal ItemKey As String)
        Try
            If lvAvail.InvokeRequired Then
                lvAvail.Invoke(New SetItemReplacedDelegate(AddressOf SetItemReplaced), New Object() {ItemKey})
            Else
                Dim lvItem As ListViewItem = m_AvailTracker.GetItem(ItemKey)
                If Not lvItem Is Nothing Then
                    lvItem.Tag = CType(True, Object)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses BeginInvoke, so worker status updates do not wait for the UI thread. A key with no
    ''' matching row is ignored.
    ''' </summary>
    Private Sub SetItemStatus(ByVal ItemKey As String, ByVal ItemText As String, ByVal ItemColor As Color)
        Try
            If lvAvail.InvokeRequired Then
                lvAvail.BeginInvoke(New SetItemStatusDelegate(AddressOf SetItemStatus), New Object() {ItemKey, ItemText, ItemColor})
            Else
                Dim lvItem As ListViewItem = m_AvailTracker.GetItem(ItemKey)
                If Not lvItem Is Nothing Then
                    lvItem.SubItems(chAvaStatus.Index).Text = ItemText
                    lvItem.SubItems(chAvaStatus.Index).ForeColor = ItemColor
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Values above the maximum are ignored. The bar is visible only while its value is above the
    ''' minimum, so setting 0 hides it.
    ''' </summary>
    Private Sub SetProgressValue(ByVal ProgressValue As Integer)
        Try
            If StatusStrip1.InvokeRequired Then
                StatusStrip1.BeginInvoke(New SetProgressValueDelegate(AddressOf SetProgressValue), New Object() {ProgressValue})
            Else
                If ProgressValue <= pb1.Maximum Then pb1.Value = ProgressValue

                If pb1.Value > pb1.Minimum Then
                    pb1.Visible = True
                Else
                    pb1.Visible = False
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Empty or whitespace text is shown as a single space.
    ''' </summary>
    Private Sub SetStatusMsg(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
        Try
            If StatusStrip1.InvokeRequired Then
                StatusStrip1.BeginInvoke(New SetStatusMsgDelegate(AddressOf SetStatusMsg), New Object() {msgStr, msgColor})
            Else
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
                StatusLabelMsg.ForeColor = msgColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called both from the data-only checkbox and from SetEnvironmentNormal, so update-all stays
    ''' off and disabled whenever data-only is checked.
    ''' </summary>
    Private Sub SetUpdateAllState()
        Try
            If chkDataOnly.Checked Then
                chkUpdateAll.Checked = False
                chkUpdateAll.Enabled = False
            Else
                chkUpdateAll.Enabled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the 30-second countdown and keeps at most one reset thread running: a finished
    ''' thread is replaced, and a running one carries on with the zeroed counter. IsBackground keeps
    ''' the thread from holding the process open.
    ''' </summary>
    Private Sub StartTimedResetThread()
        Try
            SyncLock m_ResetLock
                m_ResetCount = 0
            End SyncLock

            If m_ResetThread Is Nothing Then
                m_ResetThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf WaitForTimedReset))
                m_ResetThread.IsBackground = True
                m_ResetThread.Start()
            ElseIf Not m_ResetThread.IsAlive Then
                m_ResetThread = Nothing
                m_ResetThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf WaitForTimedReset))
                m_ResetThread.IsBackground = True
                m_ResetThread.Start()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Raised during ScanForDevices and passed on to the status bar, which switches threads when
    ''' needed.
    ''' </summary>
    Private Sub UpdateScanStatus(ByVal sender As Object, ByVal e As VoipComm.ScanEventArgs)
        Try
            Call SetStatusMsg(e.ScanStatus, WORK_COLOR)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Valid only when WhoAmIVers meets the tool version recorded on the device, the type has a
    ''' requirement record, and the device's version meets that requirement. A device of unknown
    ''' type is therefore invalid.
    ''' </summary>
    Private Function ValidDeviceVersions(ByVal BoxRec As dbBox) As Boolean
        Dim DevType As Integer
        Dim deviceVers As System.Version
        Dim toolVers As System.Version
        Dim reqVers As System.Version = Nothing
        Dim IsValid As Boolean = False

        Try
            IsValid = False
            DevType = BoxRec.DevType
            deviceVers = BoxRec.GetVersion
            toolVers = BoxRec.GetToolVersion

            If VersFuncs.MeetsVersion(WhoAmIVers, toolVers, False) AndAlso GetDevTypeReqVers(DevType, reqVers) AndAlso VersFuncs.MeetsVersion(deviceVers, reqVers) Then
                IsValid = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return IsValid
    End Function

    ''' <summary>
    ''' Blocks until one of the listed transfers finishes, removes it from the list, collects its
    ''' result and releases its resources. The result is then mapped onto the item's state: success
    ''' or an unclassified result becomes Ready, a request for unsecured access becomes
    ''' RequestUnsecure and is also passed to the secure tracker, and a bad password becomes
    ''' BadPasswd. Returns False only when EndInvoke or the method itself threw; a failed transfer
    ''' shows only in the item's state.
    ''' </summary>
    Private Function WaitForAndProcessThread(ByRef boxAL As List(Of BOXITEM)) As Boolean
        Dim i As Integer
        Dim IsGood As Boolean
        Dim MACa As String
        Dim tmpMac As String
        Dim FoundIndex As Integer
        Dim errorMsg As String

        Dim bItem As BOXITEM
        Dim repItem As clsReplaceItem
        Dim FTPresult As FTPResult = Nothing
        Dim WH() As System.Threading.WaitHandle

        Try
            IsGood = True
            If boxAL.Count > 0 Then
                ReDim WH(boxAL.Count - 1)
                For i = 0 To boxAL.Count - 1
                    WH(i) = boxAL.Item(i).IAsync.AsyncWaitHandle
                Next i

                ' The value WaitForDoneHandle returns is used as the list index of the finished
                ' transfer.
                FoundIndex = WaitForDoneHandle(WH)
                bItem = boxAL.Item(FoundIndex)
                boxAL.RemoveAt(FoundIndex)

                Try
                    FTPresult = bItem.FTPDeleg.EndInvoke(bItem.IAsync)
                Catch ex As Exception
                    IsGood = False
                    Trace.WriteLine(ex.ToString)
                End Try

                ' Once EndInvoke has been called, the wait handle is disposed and the delegate and
                ' transfer object references are dropped.
                bItem.IAsync.AsyncWaitHandle.Dispose()
                bItem.IAsync = Nothing
                bItem.FTPDeleg = Nothing
                bItem.BoxFTP.Dispose() : bItem.BoxFTP = Nothing

                repItem = bItem.RepItem
                MACa = repItem.MacNum
                tmpMac = repItem.BoxRec.MacNum

                If Not IsGood OrElse FTPresult Is Nothing Then
                    errorMsg = "Transfer Error"
                    repItem.ErrorMsg = errorMsg
                    repItem.State = CheckStates.Failed
                    Call SetItemStatus(MACa, errorMsg, FAIL_COLOR)
                ElseIf FTPresult.Success Then
                    repItem.ErrorMsg = ""
                    repItem.State = CheckStates.Ready
                    Call SetItemStatus(MACa, "Waiting to Replace", WORK_COLOR)
                    ' Records with PASS_TRACK the password that succeeded and whether it was the
                    ' default.
                    PASS_TRACK.SetPasswdUsed(FTPresult.PasswdWasDefault, FTPresult.PasswdUsed)
                ElseIf FTPresult.RequestUnsecure Then
                    errorMsg = "Security Error"
                    repItem.ErrorMsg = errorMsg
                    repItem.State = CheckStates.RequestUnsecure
                    Call SetItemStatus(MACa, errorMsg, FAIL_COLOR)
                    Call m_SecureTracker.SetItemResult(tmpMac, FTPresult)
                ElseIf FTPresult.BadPasswd Then
                    errorMsg = "Invalid Password"
                    repItem.ErrorMsg = errorMsg
                    repItem.State = CheckStates.BadPasswd
                    Call SetItemStatus(MACa, errorMsg, FAIL_COLOR)
                Else
                    repItem.ErrorMsg = ""
                    repItem.State = CheckStates.Ready
                    Call SetItemStatus(MACa, "Waiting to Replace", WORK_COLOR)
                End If
            End If

            Return IsGood
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows frmResetWait modally for the MACs reset during the run. ReplaceComplete calls this on
    ''' the worker thread, so it switches to the UI thread with a blocking Invoke.
    ''' </summary>
    Private Sub WaitForItemsReset()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New WaitForItemsResetDelegate(AddressOf WaitForItemsReset))
            Else
                If Not m_ResetMacs Is Nothing AndAlso m_ResetMacs.Count > 0 Then
                    Dim waitFrm As frmResetWait = New frmResetWait
                    waitFrm.WaitMacs = m_ResetMacs
                    waitFrm.ShowDialog(Me)
                    waitFrm.Dispose()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Background loop that ticks every 500 ms. The count rises to 60 and stays there, and the loop
    ''' exits only when the count is 60 and the form is closing, so without a close the thread keeps
    ''' ticking. While closing, progress shows count out of 60; for example, 45 ticks gives 75
    ''' percent. A negative count is reset to 0, and interrupt or abort exceptions end the thread
    ''' quietly.
    ''' </summary>
    Private Sub WaitForTimedReset()
        Dim maxCount As Integer
        Dim PctCount As Integer
        Dim bCancel As Boolean

        Try
            maxCount = 60
            While Not bCancel
                System.Threading.Thread.Sleep(500)

                SyncLock m_ResetLock
                    If m_ResetCount < 0 Then
                        m_ResetCount = 0
                    Else
                        If m_ResetCount < maxCount Then
                            m_ResetCount += 1
                        End If

                        If m_ResetCount >= maxCount And m_FormClosing Then
                            bCancel = True
                        End If
                    End If

                    If m_FormClosing And Not bCancel Then
                        ' Int truncates the percentage; for example, 30 ticks gives Int(30/60*100)
                        ' = 50.
                        PctCount = CInt(Int((m_ResetCount / maxCount) * 100))
                        Call SetProgressValue(PctCount)
                    End If
                End SyncLock
            End While

        Catch ex As System.Threading.ThreadInterruptedException

        Catch ex As System.Threading.ThreadAbortException

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
