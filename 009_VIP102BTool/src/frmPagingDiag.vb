Option Strict On
Option Explicit On
Option Infer Off
Imports VIP102BTool.VoipComm
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports Nortavio.Common
''' <summary>
''' The form lists paging start and stop messages and keeps a map from SSRC to the start row so
''' packet counts can be updated live. All list and map changes happen on the UI thread under
''' m_ListLock.
''' </summary>
Friend Class frmPagingDiag
    Inherits System.Windows.Forms.Form
    'Represents the number of characters used as the spacer when
    '  creating data lines for the log file.
    Private Const LOG_COL_SPACE As Integer = 3
    'Represents the maximum number of items that will be displayed
    '  in the list.  This number will not be passed for a timed page
    '  length (multicast addresses are reused).  However, if a number
    '  of devices are paged in a short sequence then these items can
    '  build quickly.  This will keep the list snappy and prevent any
    '  long-term memory hogging.
    Private Const MAX_LIST_ITEMS As Integer = 500
    'Just a place holder for translating paging conflicts.  However,
    '  this string can appear in the source name text box, hence
    '  when the user looks in the logs if they see "Conflict" then
    '  there was a conflict.  Do not depend on a translation for this
    '  string for translation.  Use a custom translation.
    Private Const ConflictStr As String = "Conflict"
    'VoIP message data indexes.  These must be updated if there are
    '  any changes to the message to the VoIP transmission
    '  specifications.
    Private Index_SSRC As Integer = 9
    ''' <summary>
    ''' Index_SSRC and Index_TrackID are sub-item positions, not header columns. The list has nine
    ''' header columns (Date through Data Received), and each row carries two more sub-items: the
    ''' SSRC at 9 and the track ID at 10. Both values drop by one when LoadIPNames removes the
    ''' Source Name column, giving 8 and 9, because every later sub-item then shifts left.
    ''' </summary>
    Private Index_TrackID As Integer = 10
    ''Have a lock variable to lock the main list for text insertion.
    Private m_ListLock As New Object
    'Have a lock variable to restrict file writing when multiple messages
    '  are being processed simultaneously.
    Private m_FileLock As New Object
    'Represents if the user wants to ignore multiple messages from 
    '  the same group and/or SSRC value.
    Private m_IgnoreDups As Boolean = False
    'Represents if source names should be attempted to be found for
    '  each source IP.
    Private m_ShowIPNames As Boolean = True
    'Control the listening state of the voice, etc. line.
    Private m_AreListening As Boolean = False
    'Object references for the reception.
    Private m_UDPComm As clsUDPComm = Nothing
    Private m_AudioTrack As clsAudioTracker = Nothing
    Private m_Scaler As New GuiScaler
    Private m_SampleForm As frmSamplePage = Nothing
    ''' <summary>
    ''' Produces the per-row track IDs.
    ''' </summary>
    Private m_rng As Random
    'Represents the list of IP addresses that will be ignored for
    '  the current listening session.
    Private m_IgnoreIP As HashSet(Of String)
    'Represents a collection of clsIPNames items to correlate
    '  source IP addresses look to devices.  Note that in some cases
    '  there could be more than one device with the same IP address
    '  (in some cases they dont turn on DHCP on network units).  In
    '  this case, if either a local PC and/or more than one device
    '  with the same IP is found on the network then the ItemName
    '  attribute will be set to "conflict".
    Private m_IPNames As Dictionary(Of String, clsIPNames) = Nothing
    'Represents all of the track items in the list.  The key is the SSRC
    '  packet value and the collection item is the actual ListViewItem
    '  instance.
    Private m_TrackItems As Dictionary(Of String, ListViewItem) = Nothing
    'Represents all of the colors associated with the various paging
    '  actions.
    Private ReadOnly AUDIO_START_COLOR As Color = Color.ForestGreen
    Private ReadOnly AUDIO_STOP_COLOR As Color = Color.RoyalBlue
    Private ReadOnly TEXT_START_COLOR As Color = Color.DarkViolet
    Private ReadOnly TEXT_STOP_COLOR As Color = Color.Crimson
    '*************************************************
    '               *** CONSTRUCTOR ***
    '*************************************************
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows form designer.
        InitializeComponent()
    End Sub
    '*************************************************
    '           *** PROTECTED METHODS/EVENTS***
    '*************************************************
    'This routine is overridden so that specific controls can have
    '  scrollbars added to them.  The original routine automatically
    '  removed custom added scrollbars.
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' The base scaling runs first. Then the stored factor is updated so SetupButtonImages
            ' picks image sizes from the new scale, and the column widths are scaled by the same
            ' factor.
            Call MyBase.ScaleControl(factor, specified)
            'Keep track of any scaling that may have
            '  occured.
            m_Scaler.AdjustCurrentFactor(factor)
            'Adjust the buttons.
            Call SetupButtonImages()
            'Adjust the column widths according to the new
            '  form scalings.
            Call GuiScaler.ScaleListViewColumns(lv1, factor)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine sets up the main form for presentation.
    Private Sub frmPagingDiag_Load _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            'Create the random number generator.  This is done
            '  simply to add some encouragement for a level of
            '  camoflauge within the SSRC "random" number field.
            '  These values tend to be based on time and this
            '  can cause contention if any packet optimizers are
            '  enabled.  So, we are introducing randomization to
            '  mitigate this possibility.
            m_IgnoreIP = New HashSet(Of String)
            m_TrackItems = New Dictionary(Of String, ListViewItem)
            ' "And Integer.MaxValue" keeps only the low 31 bits of the tick count, so the seed is
            ' 0 to 2147483647 and CInt cannot overflow.
            m_rng = New Random(CInt(Date.Now.Ticks And Integer.MaxValue))
            'Setup the cache of source IP names.
            Call LoadIPNames()
            'Setup the form.
            Call SetupForm()
            'NOTE:  Need to have this regardless to minimize
            '  the default form design without affecting
            '  text magnification settings.
            Me.MinimumSize = New Size(Me.Width, PanelControls.Height * 3)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even when loading fails, so Start is enabled and Stop disabled with
            ' m_AreListening False.
            Call SetEnvironmentNormal()
        End Try
    End Sub
    'This routine provides cleanup for the main form when it stops
    '  being used.
    Private Sub frmPagingDiag_FormClosing _
        (ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        Try
            ' Stops first so both event handlers are detached before the objects they belong to
            ' are disposed.
            Call StopListening()
            If (m_UDPComm IsNot Nothing) Then
                Call m_UDPComm.Dispose()
                m_UDPComm = Nothing
            End If
            If (m_AudioTrack IsNot Nothing) Then
                Call m_AudioTrack.Dispose()
                m_AudioTrack = Nothing
            End If
            If (m_SampleForm IsNot Nothing) Then
                ' The sample form's FormClosed handler disposes it and sets m_SampleForm to
                ' Nothing.
                Call m_SampleForm.Close()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*************************************************
    '           *** GUI EVENT HANDLERS ***
    '*************************************************
    'This routine handles controls for when the scope combobox
    '  selected item changes.
    Private Sub cboScope_SelectedIndexChanged _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cboScope.SelectedIndexChanged
        Dim TmpScopeItem As dbScopeItem
        Try
            If (cboScope.SelectedItem IsNot Nothing) Then
                'Cache each scope item as it gets selected.
                TmpScopeItem = CType(cboScope.SelectedItem, dbScopeItem)
                txtAudioAddr.Text = TmpScopeItem.Address1
                txtAudioPort.Text = CStr(TmpScopeItem.Port1)
                txtControlAddr.Text = TmpScopeItem.Address2
                txtControlPort.Text = CStr(TmpScopeItem.Port2)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine caches the ignore duplicates check box state.
    Private Sub chkIgnore_CheckedChanged _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles chkIgnore.CheckedChanged
        Try
            'Cache the state and realize it.
            m_IgnoreDups = chkIgnore.Checked
            'Save the state to the registry.
            Call SaveBoolToReg(REG_KEY_PAGE_IGNORE_DUPS, m_IgnoreDups)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine allows the user to select a file that the log items
    '  will be appended onto.
    Private Sub cmdBrowse_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdBrowse.Click
        'Store the current and newly selected file names.
        Dim CurDir As String = ""
        Dim CurFile As String = ""
        Dim SelFile As String = ""
        Dim SelResult As Integer
        Try
            'Get the current log file.
            CurFile = txtLogFile.Text
            'Get the current directory if one exists.
            If (Len(CurFile) > 0) Then
                CurDir = IO.Path.GetDirectoryName(CurFile)
                If (Len(CurDir) > 0) Then
                    CurDir = FileControl.FixPath(CurDir)
                End If
            End If
            'Get the current file path. If the required folder
            '             exists then use it 
            If (Len(CurDir) = 0) Then
                CurDir = GetFilePathFromReg(REG_KEY_PAGE_LOG_PATH, PATH_DOCS)
            Else
                If (Not System.IO.Directory.Exists(CurDir)) Then
                    CurDir = GetFilePathFromReg(REG_KEY_PAGE_LOG_PATH, PATH_DOCS)
                End If
            End If
            SFD1.ShowHelp = False
            ' The dialog's own overwrite prompt is off because the Yes/No/Cancel prompt below
            ' decides between append, overwrite and cancel.
            SFD1.OverwritePrompt = False
            SFD1.Filter = "Log Files (*.log)|*.log"
            SFD1.FileName = ""
            SFD1.InitialDirectory = CurDir
            'Display the dialog.
            If SFD1.ShowDialog = Windows.Forms.DialogResult.OK Then
                SelFile = SFD1.FileName
            End If
            'Some file name was selected.
            If (SelFile.Length > 0 AndAlso IO.File.Exists(SelFile)) Then
                ' Re-selecting the current file (compared case-insensitively) skips the prompt. A
                ' file that does not exist yet is used without asking.
                If (UCase(SelFile) <> UCase(CurFile)) Then
                    SelResult = CInt(MsgBox("The selected file already exists.  Do you want to append all new logging information onto the end of this file?" & vbCrLf & vbCrLf & _
                        "Note:  Clicking 'No' will overwrite the selected file with new messages.", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Append To File"))
                    'Do not use this file.
                    If (SelResult = CInt(vbCancel)) Then
                        'Cancel the selection effort.
                        SelFile = ""
                    ElseIf (SelResult = CInt(vbNo)) Then
                        'Delete the file and overwrite.
                        SyncLock m_FileLock
                            If (Not FileControl.RemoveFile(SelFile, False)) Then
                                SelFile = ""
                            End If
                        End SyncLock
                        If (SelFile.Length = 0) Then
                            MsgBox("The selected file is locked and cannot be overwritten at this time.", MsgBoxStyle.Exclamation, "File Error")
                        End If
                    End If
                End If
            End If
            'Display the log file if needed.
            If (SelFile.Length > 0) Then
                txtLogFile.Text = SelFile
                Call SaveFilePathToReg(REG_KEY_PAGE_LOG_PATH, SelFile)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Runs in every case, so Browse stays disabled while a log file is set and the file
            ' must be cleared before another can be chosen.
            Call SetupLogControls()
        End Try
    End Sub
    'This routine handles clearing the ignored IP address list.
    Private Sub cmdClearIgnore_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdClearIgnore.Click
        Try
            'Lock access to the IP list and then ignore.
            SyncLock m_ListLock
                ' Rows already removed for ignored sources do not return. Only later messages are
                ' listed again.
                m_IgnoreIP.Clear()
                Call SetClearIgnoreState()
            End SyncLock
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine clears all items from the list.  No confirmation
    '  requests are processed.
    Private Sub cmdClearList_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
          Handles cmdClearList.Click
        Try
            'Lock access to the listview so we do not miss anything.
            SyncLock m_ListLock
                ' Tracker counts, rows and the SSRC map are cleared together under the lock, so no
                ' count update can point at a removed row. The ignore list is left as it is.
                If (m_AudioTrack IsNot Nothing) Then
                    Call m_AudioTrack.ClearAll()
                End If
                Call lv1.Items.Clear()
                Call m_TrackItems.Clear()
                Call SetClearState()
            End SyncLock
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine handles clearing the log file full name text box and
    '  the log buttons.
    Private Sub cmdClearLog_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdClearLog.Click
        Try
            txtLogFile.Text = ""
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Call SetupLogControls()
        End Try
    End Sub
    'This routine handles the close button in this form.
    Private Sub cmdClose_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdClose.Click
        Try
            Call Me.Close()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine allows the user to add the selected IP address to the
    '  ignore list so that all future addresses will be ignored.
    Private Sub cmdIgnoreIP_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdIgnoreIP.Click
        Dim ItemIP As String
        Dim TmpIP As String
        Dim TmpItem As ListViewItem
        Dim lvItem As ListViewItem
        Try
            'Determine if anything is selected.
            If (lv1.SelectedItems.Count > 0) Then
                'Get the selected item.
                lvItem = lv1.SelectedItems(0)
                If (lvItem IsNot Nothing) Then
                    'Get the selected IP.
                    ItemIP = lvItem.SubItems(chSourceIP.Index).Text
                    If (Len(ItemIP) > 0) Then
                        'Prompt the user before adding this IP to the 
                        '  ignore list.
                        If (MsgBox(("Ignore paging messages from " & ItemIP & "?"), _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "Ignore IP") = MsgBoxResult.Yes) Then
                            'Need to lock everything else out.
                            SyncLock m_ListLock
                                Try
                                    'Not adding if already in the list.
                                    If (Not m_IgnoreIP.Contains(ItemIP)) Then
                                        Call m_IgnoreIP.Add(ItemIP)
                                    End If
                                    'Start processing.
                                    Call lv1.BeginUpdate()
                                    'Step through and find messages for that IP.
                                    'Iterate through all items in the list.
                                    For Each TmpItem In lv1.Items
                                        'Cache the IP.
                                        TmpIP = TmpItem.SubItems(chSourceIP.Index).Text
                                        'If the IP matches the selected IP then
                                        '  remove the item from the list.
                                        If (StrComp(ItemIP, TmpIP) = 0) Then
                                            Call RemoveListItem(TmpItem)
                                        End If
                                    Next TmpItem
                                Catch ex As Exception
                                    System.Diagnostics.Trace.WriteLine(ex.ToString)
                                Finally
                                    ' Always paired with BeginUpdate, even if a removal throws, so
                                    ' the list keeps redrawing.
                                    Call lv1.EndUpdate()
                                    Call SetClearState()
                                    Call SetClearIgnoreState()
                                End Try
                            End SyncLock
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine loads the sample page form with all of the scope 
    '  selection options.
    Private Sub cmdSample_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdSample.Click
        Dim SelScopeItem As dbScopeItem
        Dim NewItem As dbScopeItem
        Try
            ' Only one sample form exists at a time. SampleFormClosed resets the field so a later
            ' click can create a new one.
            If (m_SampleForm Is Nothing) Then
                'Create the new item to pass to the sample page.
                If (cboScope.SelectedItem Is Nothing) Then
                    'Values not selected yet, just set to local.
                    SelScopeItem = New dbScopeItem
                    SelScopeItem.MacNum = "00-00-00-00-00-00"
                    SelScopeItem.ScopeID = 0
                    SelScopeItem.ScopeType = VoipDeviceInfo.DeviceEnums.ScopeTypes.AudioCtrl
                    SelScopeItem.Description = "Local"
                Else
                    SelScopeItem = CType(cboScope.SelectedItem, dbScopeItem)
                End If
                ' A copy is passed so the combo box item is never changed. It carries the
                ' addresses and ports currently in the text boxes, which cannot be edited while
                ' listening. Val returns 0 for an empty port.
                NewItem = New dbScopeItem
                NewItem.MacNum = SelScopeItem.MacNum
                NewItem.ScopeID = SelScopeItem.ScopeID
                NewItem.ScopeType = SelScopeItem.ScopeType
                NewItem.Description = SelScopeItem.Description
                NewItem.Address1 = txtAudioAddr.Text
                NewItem.Port1 = CInt(Val(txtAudioPort.Text))
                NewItem.Address2 = txtControlAddr.Text
                NewItem.Port2 = CInt(Val(txtControlPort.Text))
                'Even though the scope is checked at a lower level,
                '  the subsequent code for the tool actually checks
                '  the scope before loading a page layout and for
                '  auto-groups.
                'Prevent the button from being clicked more than
                '  once and display the wait cursor.
                cmdSample.Enabled = False
                Me.Cursor = Cursors.WaitCursor
                'Always create a new instance to prevent this form
                '  from being modal to the rest of the application.
                m_SampleForm = New frmSamplePage
                m_SampleForm.ShowInTaskbar = True
                m_SampleForm.ForceScope = True
                m_SampleForm.UseGroupPriority = True
                m_SampleForm.AllowAutoGroup = False
                m_SampleForm.SingleAutoChannel = False
                m_SampleForm.SingleAutoMacNum = ""
                m_SampleForm.ForcedItem = NewItem
                AddHandler m_SampleForm.FormClosed, AddressOf Me.SampleFormClosed
                'Shows the sample form.
                Call m_SampleForm.Show(Me)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            'Set the cursor back.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    'This routine handles events that correspond to the closing of the 
    '  sample page form.
    Private Sub SampleFormClosed _
        (ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Try
            ' The handler is detached before Dispose. m_SampleForm is set to Nothing so the
            ' controls below see no sample form.
            RemoveHandler m_SampleForm.FormClosed, AddressOf Me.SampleFormClosed
            Call m_SampleForm.Dispose()
            m_SampleForm = Nothing
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' This re-enables the Sample button while listening, or the address inputs when idle.
            Call SetupControlsForListen()
        End Try
    End Sub
    'This routine handles clicking the start button and starts listening
    '  for paging messages.
    Private Sub cmdStart_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdStart.Click
        Dim ExitFuncPrompted As Boolean
        Dim TestOK As Boolean
        Dim ExitFuncOK As Boolean
        Dim AudioAddr As String = ""
        Dim AudioPort As Integer = 0
        Dim ControlAddr As String = ""
        Dim ControlPort As Integer = 0
        Dim LocalIP As Net.IPAddress
        Dim KeyList As List(Of String) = Nothing
        Try
            'If already being processed, simply cancel this click event.
            If (m_AreListening) Then Exit Sub
            'Verify that the settings are OK.
            If (Not VerifySettings(ExitFuncPrompted)) Then
                'If the user did not cancel in the function...
                If (Not ExitFuncPrompted) Then
                    MsgBox(("The settings that were entered for listening are not valid."), MsgBoxStyle.Exclamation, "Invalid Settings")
                End If
                Exit Sub
            End If
            'Cache whether or not to start listening.
            ExitFuncOK = True
            'Set state so that we do not get any additional clicks while
            '  the form is being acted on.
            'Get the current cursor and set to wait.
            Me.Cursor = Cursors.WaitCursor
            'Not listening at this time, start it now.
            'Cache the individual values.
            AudioAddr = Me.txtAudioAddr.Text
            AudioPort = CInt(Val(Me.txtAudioPort.Text))
            ControlAddr = Me.txtControlAddr.Text
            ControlPort = CInt(Val(Me.txtControlPort.Text))
            'Create the object that will monitor all incoming audio
            '  packets so we do not cause local port conflicts.
            If (m_AudioTrack Is Nothing) Then
                m_AudioTrack = New clsAudioTracker
            End If
            If (m_UDPComm Is Nothing) Then
                'Get the current list of all decryption keys.
                If (Not dbAccess.EncryptCache_GetAllKeys(KeyList)) Then
                    ExitFuncOK = False
                Else
                    'Create a new communication object.
                    m_UDPComm = New clsUDPComm(KeyList)
                End If
            End If
            'Start tracking at this time.
            If (ExitFuncOK) Then
                LocalIP = clsNetInterface.GetLocalIPAddress
                If (Not m_AudioTrack.StartTracking(LocalIP, AudioAddr, AudioPort)) Then
                    ExitFuncOK = False
                End If
            End If
            If (ExitFuncOK) Then
                'Start listening on the control port.
                If (Not m_UDPComm.StartPagingDiag(TestOK, ControlAddr, ControlPort)) Then
                    ExitFuncOK = False
                ElseIf (TestOK) Then
                    'Do not want to disconnect in this case if the user
                    '  was told they needed to.
                    ExitFuncOK = False
                End If
            End If
            'Now, check to see if processing is desired.
            If (ExitFuncOK) Then
                'Setup for user selection.
                Call SetEnvironmentStart()
                'Now, add the processor handler.
                AddHandler m_AudioTrack.PacketCountChanged, AddressOf Me.ProcessPacketCount
                AddHandler m_UDPComm.PageMsgReceived, AddressOf Me.ProcessPagingItem
            Else
                'Close the connection(s) and flush all information.
                If (m_UDPComm IsNot Nothing) Then Call m_UDPComm.CloseCommunications()
                Call m_AudioTrack.StopTracking()
                Dim ErrorStr As String
                ErrorStr = "Paging Diagnositics could " & _
                    "not be started at this time.  Please " & _
                    "ensure that there are no other " & _
                    "applications running on this PC that " & _
                    "listen to Nortavio VoIP messages on the given " & _
                    "port."
                Me.Cursor = Cursors.Default
                MsgBox(ErrorStr, MsgBoxStyle.Exclamation, "Initialization Error")
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            'Set the cursor to normal.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    'This routine handles stopping the listening.
    Private Sub cmdStop_Click _
        (ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdStop.Click
        Try
            Call StopListening()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine restricts keys to numeric digits and a single decimal 
    '  point for ip address entries.  It also does not restrict the 
    '  addresses by class.
    Private Sub AddressBoxKeyPress _
        (ByVal eventSender As System.Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtAudioAddr.KeyPress, txtControlAddr.KeyPress
        Dim KeyAscii As Integer
        Try
            KeyAscii = AscW(e.KeyChar)
            Call Allow_IPDigits_Only(KeyAscii)
            ' A zero returned by Allow_IPDigits_Only marks the key as rejected. Any exception also
            ' rejects the key.
            If (KeyAscii = 0) Then
                e.Handled = True
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    'This routine enables only certain keys when the number boxes have
    '  focus.
    Private Sub NumBoxKeyPress _
        (ByVal eventSender As System.Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtAudioPort.KeyPress, txtControlPort.KeyPress
        Dim KeyAscii As Integer
        Try
            KeyAscii = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            ' A zero returned by Allow_Digits_Only marks the key as rejected.
            If (KeyAscii = 0) Then
                e.Handled = True
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    '*************************************************
    '            *** PRIVATE METHODS/EVENTS***
    '*************************************************
    'This routine allows for enumerating a string to a certain
    '  length.  If the source string is nothing then spaces will
    '  be created.
    Private Function BuildLenString _
        (ByVal SourceStr As String, _
        ByVal LenForStr As Integer) As String
        Dim RetStr As String
        Try
            'Set the initial value.
            RetStr = ""
            If (LenForStr > 0) Then
                'The length is greater than zero.
                If (SourceStr Is Nothing) Then
                    'Build the space portion.
                    RetStr = RetStr.PadRight(LenForStr, " "c)
                Else
                    'Build the address portion and pad to the appropriate
                    '  length.
                    RetStr = SourceStr.PadRight(LenForStr, " "c)
                    'Cut the string to the appropriate length.
                    RetStr = Mid(RetStr, 1, LenForStr)
                End If
            End If
            'Assign the return value.
            BuildLenString = RetStr
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            BuildLenString = SourceStr
        End Try
    End Function
    'Load the cache of IP names so that we can correlate
    '  the IP address of the paging message to a device name.
    Private Function LoadIPNames() As Boolean
        Dim Cnt As Integer
        Dim ItemAddr As String
        Dim ItemName As String
        Dim Success As Boolean
        Dim DupeAddr As Boolean
        Dim IPNameItem As clsIPNames
        Dim LocalIP As Net.IPAddress
        Dim BoxSearch As BoxConditions = Nothing
        Dim BoxList As List(Of dbBox) = Nothing
        Try
            'Initialize as passed.
            Success = True
            m_ShowIPNames = True
            'Initialize the cache for IP items.
            m_IPNames = New Dictionary(Of String, clsIPNames)
            'Get the local PC name.
            ItemName = System.Net.Dns.GetHostName
            'Try to get the local IP address.
            LocalIP = clsNetInterface.GetLocalIPAddress
            'Use to store the DupeAddr status of the adding process.
            'If we have a valid IP, then add it as the local item.
            If (LocalIP.ToString <> Net.IPAddress.Any.ToString()) Then
                ItemAddr = LocalIP.ToString
                'Create the new class and store.
                IPNameItem = New clsIPNames
                IPNameItem.IsLocal = True
                IPNameItem.IPAddr = ItemAddr
                ' Falls back to "( local )" when the host name is empty.
                IPNameItem.ItemName = If(Len(ItemName) > 0, ItemName, "( local )")
                Call m_IPNames.Add(ItemAddr, IPNameItem)
                DupeAddr = True
            End If
            'Create a new search and load everything from the database.
            BoxSearch = New BoxConditions()
            BoxSearch.IncludeIgnored = True
            BoxSearch.ExcludeSample = True
            'Make the call to the database and determine if the call
            '  was successful.
            If (Not dbAccess.Boxes_GetAll(BoxList, BoxSearch)) Then
                ' On a failed query, names already cached (the local one) are still used. The
                ' column-removal rule below is applied to whatever was loaded.
                Success = False
            ElseIf (BoxList.Count > 0) Then
                'Currently, search for duplicate addresses.
                For Cnt = 0 To BoxList.Count - 1
                    'Cache the current item.
                    ItemAddr = BoxList(Cnt).IPAddr
                    ItemName = BoxList(Cnt).BoxName
                    'Use the MAC address as the name.
                    If (Len(ItemName) = 0) Then
                        ' Boxes without a name are shown by their MAC text.
                        ItemName = BoxList(Cnt).MacNum
                    End If
                    'If the name already exists, then there is a conflict.
                    If (m_IPNames.ContainsKey(ItemAddr)) Then
                        'Do not flag it as a conflict if that entry represents
                        '  a local instance.
                        If (Not m_IPNames(ItemAddr).IsLocal) Then
                            m_IPNames(ItemAddr).ItemName = ConflictStr
                            m_IPNames(ItemAddr).HasConflicts = True
                        End If
                    Else
                        'Create the new class.
                        IPNameItem = New clsIPNames
                        IPNameItem.IPAddr = ItemAddr
                        IPNameItem.ItemName = ItemName
                        'Add the new item to the dictionary.
                        Call m_IPNames.Add(ItemAddr, IPNameItem)
                    End If
                Next Cnt
            End If
            'Remove the source name if no names exist.  This will
            '  prevent a blank column.
            If ((m_IPNames.Count = 0) Or _
                (m_IPNames.Count = 1 And DupeAddr)) Then
                Call lv1.Columns.RemoveAt(chSourceName.Index)
                ' This must run before any row is added. RemoveListItem reads rows through these
                ' indexes, and ProcessPagingItem leaves out the Source Name sub-item whenever
                ' m_ShowIPNames is False.
                Index_SSRC -= 1
                Index_TrackID -= 1
                m_ShowIPNames = False
            End If
            'Return the current action value.
            LoadIPNames = Success
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            LoadIPNames = False
        End Try
    End Function
    'This routine updates the received packet count of a tracked
    '  audio page in the list.
    Private Sub ProcessPacketCount _
        (ByVal sender As Object, _
        ByVal e As clsAudioTracker.PacketEventArgs)
        Dim SSRC As String
        Try
            ' Posted to the UI thread without waiting, in the same way as ProcessPagingItem.
            If (lv1.InvokeRequired) Then
                lv1.BeginInvoke(New ProcessPacketCountDelegate(AddressOf Me.ProcessPacketCount), _
                      New Object() {sender, e})
            Else
                'Store the SSRC for searching.
                SSRC = CStr(e.SSRC)
                'Move the packet if 1 or more are found.  This should only be
                '  a concern if a page starts and a packet is lost or misplaced
                '  on the stop.
                If (e.PacketCount > 0) Then
                    'Get the item that corresponds to the current SSRC.  The reason 
                    '  for doing this is that each SSRC is a globally random value.
                    '  On receiving each MSRP START message a new random value is
                    '  created.  Based on this, we simply map each SSRC to each
                    '  row in the ListView.  I know we could map pointers but
                    '  any type of bug introduced could then lead to a nasty 
                    '  random memory access violation.
                    'Lock everything up until done processing.
                    SyncLock m_ListLock
                        ' Only rows that were started and not yet stopped, removed or cleared are
                        ' in m_TrackItems. Counts for any other SSRC are dropped.
                        If (m_TrackItems.ContainsKey(SSRC)) Then
                            m_TrackItems(SSRC).SubItems(chData.Index).Text = CStr(e.PacketCount)
                        End If
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'Represents a safe operation on the GUI thread.
    Private Delegate Sub ProcessPacketCountDelegate _
        (ByVal sender As Object, _
        ByVal e As clsAudioTracker.PacketEventArgs)
    'This routine processes paging messages coming off the network
    '  and filters out those that should not be listed.
    Private Sub ProcessPagingItem _
        (ByVal sender As Object, _
        ByVal e As PageEventArgs)
        Dim TmpIndex As Integer
        Dim TmpDateString As String
        Dim ItemHash As String
        Dim TmpText As String
        Dim SSRC As String
        Dim TmpSource As String
        Dim SourceIP As String
        Dim TmpStr1 As String = ""
        Dim TmpCodec As String
        Dim TmpCodecName As String
        Dim TmpPriority As Integer
        Dim TrackID As Integer
        Dim CurFile As String
        Dim AddItem As Boolean
        Dim HasConflict As Boolean
        Dim GoodToWrite As Boolean = False
        Dim PacketCount As Integer = 0
        Dim TmpListItem As ListViewItem
        Dim DeleteItem As ListViewItem
        Try
            ' Network events are posted to the UI thread with BeginInvoke, which returns without
            ' waiting. The handler then runs again on the UI thread, where the list and the
            ' dictionaries are changed.
            If (lv1.InvokeRequired) Then
                lv1.BeginInvoke(New ProcessPagingItemDelegate(AddressOf Me.ProcessPagingItem), _
                      New Object() {sender, e})
            Else
                'Cache the page item.
                Dim PageItem As VoipPageItem = e.PageItem
                'Get a pointer to the local item for convenience.
                SSRC = PageItem.SSRC_String
                SourceIP = PageItem.SourceIP
                Dim ItemTime As DateTime
                Dim HashBuffer As System.Text.StringBuilder
                'Handle stop items.
                Select Case PageItem.MsgType
                    ' The stop is processed before the ignore-IP and duplicate filters. The audio
                    ' tracking for this SSRC is therefore closed, and its start row updated, even
                    ' when the stop row itself is never listed.
                    Case CommEnums.PageMsgTypes.AudioPageStop
                        'Stop the audio track for this SSRC.
                        PacketCount = m_AudioTrack.StopTrackSSRC(SSRC)
                        SyncLock m_ListLock
                            'If the item is currently in the dictionary
                            '  then update the value.
                            If (m_TrackItems.ContainsKey(SSRC)) Then
                                'Update the text if anything exists.
                                If (PacketCount > 0) Then
                                    m_TrackItems(SSRC).SubItems(chData.Index).Text = CStr(PacketCount)
                                End If
                                'Remove this item from the tracking list to
                                '  prevent any memory leakage due to old items.
                                Call m_TrackItems.Remove(SSRC)
                            End If
                        End SyncLock
                End Select
                'Only apply the filtering if desired.
                If (Not m_IgnoreIP.Contains(SourceIP)) Then
                    TmpSource = PageItem.GroupID
                    TmpPriority = CInt(PageItem.Priority)
                    TmpCodec = PageItem.CodecTag
                    TmpCodecName = PageItem.CodecName
                    'Create a new listview item to add to the collection.
                    ItemTime = PageItem.PageDateTime
                    HashBuffer = New System.Text.StringBuilder(100)
                    ' The escaped "\/" and "\:" force literal separators, so the text does not
                    ' follow the culture's date and time separators. The log file uses the same
                    ' patterns.
                    TmpDateString = String.Format("{0:MM\/dd\/yyyy}", ItemTime)
                    ' Sub-items are added in exactly the column order: date, time, action, group,
                    ' source name (only when m_ShowIPNames), source IP, priority, codec name,
                    ' data, then SSRC and track ID. Reordering or skipping an Add shifts every
                    ' index used by chXxx.Index, Index_SSRC and Index_TrackID.
                    TmpListItem = New ListViewItem(TmpDateString)
                    ' Without this, the ForeColor set on individual sub-items (action colors,
                    ' conflict color) would be ignored and the row style used instead.
                    TmpListItem.UseItemStyleForSubItems = False
                    'Display using full precision.
                    HashBuffer.Append(String.Format("{0:MMddyyyy}", ItemTime))
                    'Display using full precision.
                    TmpDateString = String.Format("{0:hh\:mm\:ss tt}", ItemTime)
                    TmpListItem.SubItems.Add(TmpDateString)
                    'Display with full precision.
                    HashBuffer.Append(String.Format("{0:HHmmss}", ItemTime))
                    'Add the action.
                    Select Case PageItem.MsgType
                        Case CommEnums.PageMsgTypes.AudioPageStart
                            TmpListItem.SubItems.Add("Page Start")
                            TmpListItem.SubItems(chAction.Index).ForeColor = AUDIO_START_COLOR
                        Case CommEnums.PageMsgTypes.AudioPageStop
                            TmpListItem.SubItems.Add("Page Stop")
                            TmpListItem.SubItems(chAction.Index).ForeColor = AUDIO_STOP_COLOR
                        Case CommEnums.PageMsgTypes.TextPageStart
                            TmpListItem.SubItems.Add("Text Start")
                            TmpListItem.SubItems(chAction.Index).ForeColor = TEXT_START_COLOR
                        Case CommEnums.PageMsgTypes.TextPageStop
                            TmpListItem.SubItems.Add("Text Stop")
                            TmpListItem.SubItems(chAction.Index).ForeColor = TEXT_STOP_COLOR
                        Case Else
                            TmpListItem.SubItems.Add("")
                    End Select
                    HashBuffer.Append(";")
                    HashBuffer.Append(CStr(CInt(PageItem.MsgType)))
                    TmpListItem.SubItems.Add(TmpSource)
                    HashBuffer.Append(";")
                    HashBuffer.Append(TmpSource)
                    If (m_ShowIPNames) Then
                        'Cache the IP name if it exists.
                        HasConflict = False
                        'Check to see if the names have been filled and contains the
                        '  search address.
                        If (m_IPNames IsNot Nothing AndAlso _
                            m_IPNames.ContainsKey(SourceIP)) Then
                            ' TmpStr1 starts as "" on every call. It stays empty when names are
                            ' hidden or the IP is unknown, and that empty value is also what the
                            ' log's Source Name column receives.
                            TmpStr1 = m_IPNames(SourceIP).ItemName
                            HasConflict = m_IPNames(SourceIP).HasConflicts
                        End If
                        'Manipulate the name/address/information accordingly.
                        If (HasConflict) Then
                            TmpStr1 = ConflictStr
                            TmpListItem.SubItems.Add(TmpStr1)
                            TmpListItem.SubItems(chSourceName.Index).ForeColor = CONF_COLOR
                        Else
                            TmpListItem.SubItems.Add(TmpStr1)
                        End If
                    End If
                    TmpListItem.SubItems.Add(SourceIP)
                    HashBuffer.Append(";")
                    HashBuffer.Append(SourceIP)
                    TmpListItem.SubItems.Add(CStr(TmpPriority))
                    HashBuffer.Append(";")
                    HashBuffer.Append(CStr(TmpPriority))
                    TmpListItem.SubItems.Add(TmpCodecName)
                    HashBuffer.Append(";")
                    HashBuffer.Append(TmpCodec)
                    'Display the text.
                    Select Case PageItem.MsgType
                        Case CommEnums.PageMsgTypes.AudioPageStop
                            If (PacketCount > 0) Then
                                TmpListItem.SubItems.Add(CStr(PacketCount))
                            Else
                                TmpListItem.SubItems.Add("")
                            End If
                        Case CommEnums.PageMsgTypes.TextPageStart
                            ' Only the first area whose trimmed text is not empty is shown. If
                            ' every area is blank, or there are no settings, the column stays
                            ' empty.
                            TmpText = ""
                            If (PageItem.TextSettings IsNot Nothing AndAlso _
                                PageItem.TextSettings.AreaValues.Count > 0) Then
                                For TmpIndex = 0 To PageItem.TextSettings.AreaValues.Count - 1
                                    TmpText = Trim(PageItem.TextSettings.AreaValues(TmpIndex).AreaText)
                                    If (TmpText.Length > 0) Then Exit For
                                Next TmpIndex
                            End If
                            'Add the text.
                            TmpListItem.SubItems.Add(TmpText)
                        Case Else
                            TmpListItem.SubItems.Add("")
                    End Select
                    TmpListItem.SubItems.Add(SSRC)
                    HashBuffer.Append(";")
                    HashBuffer.Append(SSRC)
                    'Generate a random integer to true up the packets in the listview.
                    TrackID = m_rng.Next(1, Integer.MaxValue)
                    TmpListItem.SubItems.Add(CStr(TrackID))
                    'Lock everything up until done adding (we don't want the main thread to query
                    '  the listview while items are being added due to a transfer of the control
                    '  to the GUI thread after the lock is in place).
                    SyncLock m_ListLock
                        'Add the item to the list.
                        ItemHash = HashBuffer.ToString
                        TmpListItem.Name = ItemHash
                        AddItem = True
                        'Do not add if specified and it already exists.
                        If (m_IgnoreDups) Then
                            ' Items.ContainsKey matches on ListViewItem.Name, which holds the
                            ' hash. Only rows still in the list count, so once the original row is
                            ' cleared or rotated out, the same message is listed again.
                            If (lv1.Items.ContainsKey(ItemHash)) Then
                                AddItem = False
                            End If
                        End If
                        'Do not add if the IP is in the ignore list.
                        If (m_IgnoreIP.Contains(SourceIP)) Then
                            AddItem = False
                        End If
                        'Add the new item to the list.
                        If (AddItem) Then
                            'Display the last item in the list and prevent unneeded
                            '  text changed events.
                            If (lv1.Items.Count >= MAX_LIST_ITEMS) Then
                                'NOTE:  This routine can actually be
                                '  implemented when messages scroll off taking the total message count
                                '  to MAX_LIST_ITEMS - 1.  Hence the value check is MAX_LIST_ITEMS and
                                '  not MAX_LIST_ITEMS + 1 and items essentially scroll off faster due
                                '  to the number of messages received each the page start/stop
                                '  design.
                                '  Hence, all items at pos = MAX_LIST_ITEMS and greater will be removed.
                                'Remove the oldest item.
                                DeleteItem = lv1.Items(0)
                                Call RemoveListItem(DeleteItem)
                            End If
                            Call lv1.Items.Add(TmpListItem)
                            GoodToWrite = True
                            ' Tracking starts only for a start row that was actually added. An
                            ' ignored or duplicate start is never tracked, and only the first row
                            ' for an SSRC is mapped.
                            If (PageItem.MsgType = CommEnums.PageMsgTypes.AudioPageStart) Then
                                'Start tracking.
                                m_AudioTrack.StartTrackSSRC(SSRC)
                                'Add this item to the collection.
                                If (Not m_TrackItems.ContainsKey(SSRC)) Then
                                    m_TrackItems.Add(SSRC, TmpListItem)
                                End If
                            End If
                            'Ensure the new item is visible.
                            TmpListItem.EnsureVisible()
                            'Set the clear state to be true.
                            Call SetClearState()
                        End If
                    End SyncLock
                    'Write the item to the file if desired.
                    If (GoodToWrite) Then
                        CurFile = txtLogFile.Text
                        If (Len(CurFile) > 0) Then
                            'A file exists, therefore log the information to it.
                            Call WriteItemToLog(CurFile, PageItem, TmpStr1)
                        End If
                    End If
                End If
            End If
        Catch ex As System.Threading.ThreadInterruptedException
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'Represents a safe operation on the GUI thread.
    Private Delegate Sub ProcessPagingItemDelegate _
        (ByVal sender As Object, _
        ByVal e As PageEventArgs)
    'This routine removes an item from the list and does all needed
    '  processing while the item is being removed.
    Private Function RemoveListItem _
        (ByVal lvItem As ListViewItem) As Boolean
        Dim SSRC As String
        Dim TrackID As String
        Try
            If (lvItem IsNot Nothing) Then
                ' Both values are read before Remove. The indexes depend on whether the Source
                ' Name column is present.
                SSRC = lvItem.SubItems(Index_SSRC).Text
                TrackID = lvItem.SubItems(Index_TrackID).Text
                'Remove the item from the list.
                Call lvItem.Remove()
                'Remove the item from the track item dictionary.
                If (m_TrackItems.ContainsKey(SSRC)) Then
                    ' A stop row or a later duplicate start has the same SSRC but a different
                    ' track ID. Removing such a row must leave the start row's mapping in place.
                    If (m_TrackItems(SSRC).SubItems(Index_TrackID).Text = TrackID) Then
                        Call m_TrackItems.Remove(SSRC)
                    End If
                End If
            End If
            RemoveListItem = True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            'Return the current action value.
            RemoveListItem = False
        End Try
    End Function
    'This enables or disables buttons on the form based on the IP 
    '  ignore state.
    Private Sub SetClearIgnoreState()
        Dim ButtonEn As Boolean
        Try
            ButtonEn = False
            If (m_IgnoreIP IsNot Nothing) Then
                If (m_IgnoreIP.Count > 0) Then
                    ButtonEn = True
                End If
            End If
            cmdClearIgnore.Enabled = ButtonEn
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine handles setting all messages to clear if there
    '  are items in the list.
    Private Sub SetClearState()
        Try
            If (lv1.Items.Count > 0) Then
                cmdClearList.Enabled = True
                cmdIgnoreIP.Enabled = True
            Else
                cmdClearList.Enabled = False
                cmdIgnoreIP.Enabled = False
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine sets up the environment normally within the left buttons 
    '  on the form.
    Private Sub SetEnvironmentNormal()
        Try
            m_AreListening = False
            cmdStart.Enabled = True
            cmdStop.Enabled = False
            Call SetupControlsForListen()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine setups the environment accordingly when the start button
    '  is clicked.
    Private Sub SetEnvironmentStart()
        Try
            m_AreListening = True
            cmdStop.Enabled = True
            cmdStart.Enabled = False
            Call SetupControlsForListen()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine sets up the images for the form.
    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages) Then
                cmdBrowse.Image = My.Resources.OpenFolderLarge
                cmdClearLog.Image = My.Resources.BlackXLarge
            Else
                cmdBrowse.Image = My.Resources.OpenFolderSmall
                cmdClearLog.Image = My.Resources.BlackXSmall
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine handles setting control availability once the listen button
    '  has been clicked.
    Private Sub SetupControlsForListen()
        Dim TmpEn As Boolean
        Try
            If (m_AreListening) Then
                ' While listening, the address inputs are locked and the sample page may be opened
                ' once. When idle, the sample button is disabled and the inputs are locked only
                ' while a sample form is still open.
                cmdSample.Enabled = (m_SampleForm Is Nothing)
                lblScope.Enabled = False
                cboScope.Enabled = False
                txtAudioAddr.Enabled = False
                txtAudioPort.Enabled = False
                lblAudioAddr.Enabled = False
                lblAudioPort.Enabled = False
                txtControlAddr.Enabled = False
                txtControlPort.Enabled = False
                lblControlAddr.Enabled = False
                lblControlPort.Enabled = False
            Else
                cmdSample.Enabled = False
                TmpEn = (m_SampleForm Is Nothing)
                lblScope.Enabled = TmpEn
                cboScope.Enabled = TmpEn
                txtAudioAddr.Enabled = TmpEn
                txtAudioPort.Enabled = TmpEn
                lblAudioAddr.Enabled = TmpEn
                lblAudioPort.Enabled = TmpEn
                txtControlAddr.Enabled = TmpEn
                txtControlPort.Enabled = TmpEn
                lblControlAddr.Enabled = TmpEn
                lblControlPort.Enabled = TmpEn
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine sets up the form based on previous user settings.
    Private Function SetupForm() As Boolean
        Dim Success As Boolean
        Try
            Success = True
            Me.lv1.MultiSelect = False
            Me.lv1.FullRowSelect = True
            txtAudioAddr.MaxLength = 15
            txtControlAddr.MaxLength = 15
            txtAudioPort.MaxLength = Len(CStr(PORT_MAX))
            txtControlPort.MaxLength = Len(CStr(PORT_MAX))
            'Setup the combobox with scope information.
            If (Not SetupForScope()) Then
                'An error occurred.
                Success = False
            End If
            ' The Sample Page button is shown only when the database holds at least one StateGotFiles
            ' device.
            If (dbAccess.Boxes_GetNumState(VoipDeviceInfo.DeviceEnums.ScanStates.StateGotFiles, True) > 0) Then
                cmdSample.Visible = True
            Else
                cmdSample.Visible = False
            End If
            'Setup the check ignore box.
            If (GetBoolFromReg(REG_KEY_PAGE_IGNORE_DUPS, REG_DEF_PAGE_IGNORE_DUPS)) Then
                ' Setting Checked raises chkIgnore_CheckedChanged, which writes the same value
                ' back to the registry.
                chkIgnore.Checked = True
                m_IgnoreDups = True
            Else
                chkIgnore.Checked = False
                m_IgnoreDups = False
            End If
            SetupForm = Success
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SetupForm = False
        Finally
            'Reset the enabled/disabled state of the controls.
            Call SetClearState()
            Call SetClearIgnoreState()
            Call SetupLogControls()
        End Try
    End Function
    'This routine sets up the scope list control and appropriate
    '  groupbox on this screen and controls whether or not multicast
    '  address entries are enabled.
    Private Function SetupForScope() As Boolean
        Dim Success As Boolean
        Dim ShowScope As Boolean
        Dim AudioAddr As String = ""
        Dim AudioPort As Integer = 0
        Dim ControlAddr As String = ""
        Dim ControlPort As Integer = 0
        Dim ListVal As dbScopeItem
        Dim NewItems As List(Of dbScopeItem) = Nothing
        Try
            Success = True
            ShowScope = False
            'Get the current IP - Port to use for both messages
            '  simply for convenience.
            dbAccess.Network_GetAudioAddrToUse(AudioAddr, AudioPort)
            dbAccess.Network_GetControlAddrToUse(ControlAddr, ControlPort)
            'Always insert the local scope item into the first
            '  index position even though it may not be displayed.
            'Create the local scope item manually.
            ListVal = New dbScopeItem
            ListVal.MacNum = "00-00-00-00-00-00"
            ListVal.ScopeID = 0
            ListVal.ScopeType = VoipDeviceInfo.DeviceEnums.ScopeTypes.AudioCtrl
            ListVal.Description = "Local"
            ListVal.Address1 = AudioAddr
            ListVal.Port1 = AudioPort
            ListVal.Address2 = ControlAddr
            ListVal.Port2 = ControlPort
            'Add to the combobox and the item to the list.
            cboScope.Items.Clear()
            cboScope.Items.Add(ListVal)
            cboScope.SelectedIndex = 0
            If (dbAccess.ScopeItems_GetAllAvail(VoipDeviceInfo.DeviceEnums.ScopeTypes.AudioCtrl, NewItems)) Then
                If (NewItems IsNot Nothing AndAlso _
                    NewItems.Count > 0) Then
                    ShowScope = True
                End If
            Else
                Success = False
            End If
            If (ShowScope) Then
                'Control for the scope drop down.
                'Set up the display for the scope list.
                lblScope.Visible = True
                cboScope.Visible = True
                'Add each scope item to the appropriate list.
                For Each ListVal In NewItems
                    'Add the new item to the combobox.
                    cboScope.Items.Add(ListVal)
                Next
            Else
                'No Scope items available, hide the controls.
                lblScope.Visible = False
                cboScope.Visible = False
                'Determine the difference between the top of the
                '  cboScope control and the txtAudioAddr textbox.
                Dim YTrans As Integer
                ' With the scope row hidden, every panel control moves up and the panel shrinks by
                ' the gap. At design size this is 37 - 10 = 27 pixels, taking the panel from 160
                ' to 133.
                YTrans = txtAudioAddr.Top - cboScope.Top
                If (YTrans > 0) Then
                    For Each Ctl As Control In PanelControls.Controls
                        Ctl.Top -= YTrans
                    Next
                    'Decrement by the same value.
                    PanelControls.Height -= YTrans
                End If
            End If
            SetupForScope = Success
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SetupForScope = False
        End Try
    End Function
    'This routine handles enabling/disabling logging controls if a
    '  log file is already selected or no file is selected.
    Private Sub SetupLogControls()
        Try
            If (Len(txtLogFile.Text) > 0) Then
                'Have a file selected.  Do not allow the selection
                '  of any more.
                cmdClearLog.Enabled = True
                cmdBrowse.Enabled = False
            Else
                'No file selected.  Allow only selection.
                cmdBrowse.Enabled = True
                cmdClearLog.Enabled = False
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    'This routine stops listening to the audio packets.  This also
    '  enforces the clearing of all screen settings.
    Private Sub StopListening()
        Dim DelayCnt As Integer
        Try
            'Change the cursor to a wait icon.
            Me.Cursor = Cursors.WaitCursor
            ' FormClosing calls this without checking, so nothing is closed or detached unless a
            ' start succeeded.
            If (m_AreListening) Then
                'Close the original listener port.
                If (m_UDPComm IsNot Nothing) Then
                    'Remove the delegating for parsed items.
                    RemoveHandler m_UDPComm.PageMsgReceived, AddressOf Me.ProcessPagingItem
                    Call m_UDPComm.CloseCommunications()
                    'Wait for the socket to be closed (this allows the
                    '  message queue to be emptied).
                    DelayCnt = 500
                    Call milliseconds(DelayCnt)
                End If
                If (m_AudioTrack IsNot Nothing) Then
                    'Remove the processor handler.
                    RemoveHandler m_AudioTrack.PacketCountChanged, AddressOf Me.ProcessPacketCount
                    'Stop tracking and wait for 1/10 second for any current
                    '  operations to be completed (simply for process safety).
                    Call m_AudioTrack.StopTracking()
                    DelayCnt = 100
                    Call milliseconds(DelayCnt)
                End If
                'Clear all items in the track hash list (this should protect
                '  against any random current processing).
                SyncLock m_ListLock
                    If (m_TrackItems IsNot Nothing) Then
                        Call m_TrackItems.Clear()
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Always runs, so the form returns to the idle state even when closing fails.
            Call SetEnvironmentNormal()
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    'This routine checks to make sure that all of the settings
    '  entered are correct.
    Private Function VerifySettings _
        (ByRef MsgShown As Boolean) As Boolean
        Dim ExitFuncOK As Boolean
        Dim tmpStr As String
        Dim tmpVal As Integer
        Dim ErrorMsg As String
        Dim SelControl As Control
        Try
            'Show the wait state.
            Me.Cursor = Cursors.WaitCursor
            ExitFuncOK = False
            ' The caller relies on this being True only when a message box was actually shown
            ' here.
            MsgShown = False
            SelControl = Nothing
            'Assume that the value will be OK.
            ErrorMsg = ""
            'Check the audio address.
            If (Len(ErrorMsg) = 0) Then
                tmpStr = Trim(txtAudioAddr.Text)
                If (Not ValidMulticast(tmpStr)) Then
                    ErrorMsg = "A valid Audio Multicast Address is required."
                    SelControl = txtAudioAddr
                Else
                    ' Each address is normalized before it is written back, and the uniqueness
                    ' test below compares those normalized texts.
                    tmpStr = FixIP(tmpStr)
                    txtAudioAddr.Text = tmpStr
                End If
            End If
            'Check the audio port.
            If (Len(ErrorMsg) = 0) Then
                tmpStr = Trim(txtAudioPort.Text)
                If (Not ValidPort(tmpStr)) Then
                    ErrorMsg = "The Audio Port must be a valid number between " & _
                        CStr(PORT_MIN) & " and " & _
                        CStr(PORT_MAX) & "."
                    SelControl = txtAudioPort
                Else
                    ' Val plus CStr normalizes the text, for example "08000" becomes "8000", so
                    ' the port comparison below is not fooled by leading zeros. The range named in
                    ' the message is whatever ValidPort enforces.
                    tmpVal = CInt(Val(tmpStr))
                    txtAudioPort.Text = CStr(tmpVal)
                End If
            End If
            'Check the control address.
            If (Len(ErrorMsg) = 0) Then
                tmpStr = Trim(txtControlAddr.Text)
                If (Not ValidMulticast(tmpStr)) Then
                    ErrorMsg = "A valid Control Multicast Address is required."
                    SelControl = txtControlAddr
                Else
                    tmpStr = FixIP(tmpStr)
                    txtControlAddr.Text = tmpStr
                End If
            End If
            'Check the control port.
            If (Len(ErrorMsg) = 0) Then
                tmpStr = Trim(txtControlPort.Text)
                If (Not ValidPort(tmpStr)) Then
                    ErrorMsg = "The Control Port must be a valid number between " & _
                        CStr(PORT_MIN) & " and " & _
                        CStr(PORT_MAX) & "."
                    SelControl = txtControlPort
                Else
                    tmpVal = CInt(Val(tmpStr))
                    txtControlPort.Text = CStr(tmpVal)
                End If
            End If
            'Check to make sure the ports and multicast addresses are all
            '  unique.
            If (Len(ErrorMsg) = 0 AndAlso txtAudioAddr.Text = txtControlAddr.Text) Then
                ErrorMsg = "Please enter unique values for all multicast addresses."
                SelControl = txtAudioAddr
            End If
            If (Len(ErrorMsg) = 0 AndAlso txtAudioPort.Text = txtControlPort.Text) Then
                ErrorMsg = "Please enter unique values for all required ports."
                SelControl = txtAudioPort
            End If
            'Display a message if anything is wrong.
            If (Len(ErrorMsg) = 0) Then
                'Value is already cached.
                ExitFuncOK = True
            Else
                'Show the message.
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "Invalid Settings")
                'Set the focus to the control.
                If (SelControl IsNot Nothing) Then
                    If (SelControl.Enabled) Then
                        SelControl.Focus()
                    End If
                End If
            End If
            VerifySettings = ExitFuncOK
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            VerifySettings = ExitFuncOK
        Finally
            'Set the cursor back to default.
            Me.Cursor = Cursors.Default
        End Try
    End Function
    'This routine appends a single paging item onto the given log file.
    '  A header line is written first when the file is new.
    Private Function WriteItemToLog _
        (ByVal FileName As String, _
        ByVal PageItem As VoipPageItem, _
        ByVal SourceName As String) As Boolean
        Dim ReturnVal As Boolean
        Dim WriteHeader As Boolean
        Dim ActionStr As String
        Dim SpacerStr As String
        Dim LineBuffer As System.Text.StringBuilder
        Dim HeaderBuffer As System.Text.StringBuilder
        Dim LogWriter As IO.StreamWriter = Nothing
        Try
            ReturnVal = False
            If (Len(FileName) > 0) Then
                'Build the data line for this item.
                SpacerStr = New String(" "c, LOG_COL_SPACE)
                LineBuffer = New System.Text.StringBuilder(150)
                LineBuffer.Append(BuildLenString(String.Format("{0:MM\/dd\/yyyy}", PageItem.PageDateTime), 10))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(String.Format("{0:hh\:mm\:ss tt}", PageItem.PageDateTime), 11))
                LineBuffer.Append(SpacerStr)
                Select Case PageItem.MsgType
                    Case CommEnums.PageMsgTypes.AudioPageStart
                        ' The action texts match those shown in the list.
                        ActionStr = "Page Start"
                    Case CommEnums.PageMsgTypes.AudioPageStop
                        ActionStr = "Page Stop"
                    Case CommEnums.PageMsgTypes.TextPageStart
                        ActionStr = "Text Start"
                    Case CommEnums.PageMsgTypes.TextPageStop
                        ActionStr = "Text Stop"
                    Case Else
                        ActionStr = ""
                End Select
                LineBuffer.Append(BuildLenString(ActionStr, 10))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(PageItem.GroupID, 11))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(PageItem.SourceIP, 15))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(CStr(PageItem.Priority), 8))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(PageItem.CodecName, 8))
                LineBuffer.Append(SpacerStr)
                LineBuffer.Append(BuildLenString(SourceName, 30))
                'Lock the file while writing.
                SyncLock m_FileLock
                    ' The file is opened for append and closed again for every item, so the file
                    ' can be removed or read between items.
                    LogWriter = New IO.StreamWriter(FileName, True)
                    'A new file gets the column header first.
                    If (LogWriter.BaseStream.CanSeek AndAlso LogWriter.BaseStream.Position = 0) Then
                        WriteHeader = True
                    End If
                    If (WriteHeader) Then
                        HeaderBuffer = New System.Text.StringBuilder(150)
                        HeaderBuffer.Append(BuildLenString("Date", 10))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Time", 11))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Action", 10))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Group", 11))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Source IP", 15))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Priority", 8))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Codec", 8))
                        HeaderBuffer.Append(SpacerStr)
                        HeaderBuffer.Append(BuildLenString("Source Name", 30))
                        LogWriter.WriteLine(HeaderBuffer.ToString)
                        LogWriter.WriteLine("")
                    End If
                    LogWriter.WriteLine(LineBuffer.ToString)
                    LogWriter.Flush()
                    ReturnVal = True
                    LogWriter.Close()
                    LogWriter = Nothing
                End SyncLock
            End If
            WriteItemToLog = ReturnVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            WriteItemToLog = ReturnVal
        Finally
            'Always close the file.
            SyncLock m_FileLock
                If (LogWriter IsNot Nothing) Then
                    LogWriter.Close()
                    LogWriter = Nothing
                End If
            End SyncLock
        End Try
    End Function
    'Represents a source IP address and the name correlated to it.
    Private Class clsIPNames
        Private _IPAddr As String
        Private _ItemName As String
        Private _IsLocal As Boolean
        Private _HasConflicts As Boolean
        Public Sub New()
            IPAddr = ""
            ItemName = ""
            IsLocal = False
            HasConflicts = False
        End Sub
        Public Property IPAddr() As String
            Get
                Return _IPAddr
            End Get
            Set(ByVal value As String)
                _IPAddr = value
            End Set
        End Property
        Public Property ItemName() As String
            Get
                Return _ItemName
            End Get
            Set(ByVal value As String)
                _ItemName = value
            End Set
        End Property
        Public Property IsLocal() As Boolean
            Get
                Return _IsLocal
            End Get
            Set(ByVal value As Boolean)
                _IsLocal = value
            End Set
        End Property
        Public Property HasConflicts() As Boolean
            Get
                Return _HasConflicts
            End Get
            Set(ByVal value As Boolean)
                _HasConflicts = value
            End Set
        End Property
    End Class
End Class
