Option Explicit On
Option Infer Off

Imports Net = System.Net
Imports IO = System.IO

Imports ICSharpCode.SharpZipLib.Tar
Imports SystemThread = System.Threading

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VIP102BTool.VoipComm
Imports VoipDeviceInfo

Friend Class frmFirmware

   Private Const ProgMin As Integer = 0
   Private Const ProgMax As Integer = 100
   ''' <summary>
   ''' Flash periods in ms: the text is shown for 3000 and blank for 400.
   ''' </summary>
   Private Const FlashOn As Integer = 3000
   Private Const FlashOff As Integer = 400
   ''' <summary>
   ''' Pause in ms before programming devices that need extended delays.
   ''' </summary>
   Private Const ExtDelayTime As Integer = 5000
   Private Const ModeDevice As Integer = 0
   Private Const ModeIPAddr As Integer = 1
   ''' <summary>
   ''' These are hidden sub-item indexes past the visible columns. lvDevice has six visible columns,
   ''' so its type value is at 6. lvProgram has four, so the address, type value and full path are
   ''' at 4, 5 and 6.
   ''' </summary>
   Private Const DevColTypeVal As Integer = 6
   Private Const ProgColAddr As Integer = 4
   Private Const ProgColTypeVal As Integer = 5
   Private Const ProgColFullPath As Integer = 6

   Private Const TOC_FILE As String = "table_of_contents"
   Private Const SuccessMsg As String = "Programming complete.  Devices are resetting..."

   '*** Programming Support Section ***
   Private myUDPComm As clsUDPComm = Nothing
   Private m_NetOps As dbNetOption
   Private m_ShellOps As VoipShell.ShellOptions
   ''' <summary>
   ''' ProgramFirmware refreshes this before each run, and the device workers read it.
   ''' </summary>
   Private m_LocalIP As Net.IPAddress = Net.IPAddress.Any
   Private m_ShowReplace As Boolean = False
   Private m_LockMode As Boolean = False
   Private m_Canceled As Boolean = False
   Private m_AreWorking As Boolean = False
   Private m_ProgMode As Integer = ModeDevice
   Private m_Token As SystemThread.CancellationTokenSource = Nothing
   Private m_SecureTracker As clsSecureTracker = Nothing
   Private m_FormClosing As Boolean = False

   Private m_WaitingForReset As Boolean = False
   ''' <summary>
   ''' Shared with the reset thread, and read and written only under m_ResetLock.
   ''' </summary>
   Private m_ResetCount As Integer
   Private m_ResetThread As SystemThread.Thread = Nothing
   Private m_ResetLock As New Object
   Private m_ResetMacs As Generic.HashSet(Of String)
   ''' <summary>
   ''' True shows the per-device reset dialog after the run; False uses the timed display in the
   ''' status bar.
   ''' </summary>
   Private m_WaitByItem As Boolean

   '*** Form Sub Classes Section ***
   Private m_Scaler As New GuiScaler
   Private m_DevListSorter As clsListViewSorter
   Private m_ProgListSorter As clsListViewSorter
   Private m_DevTrack As clsListItemTracker
   Private m_ProgTrack As clsListItemTracker

   '*** Collection Classes Section ***
   Private m_Deleg As ProgramFirmwareDelegate

   '*** Custom Record Class Definitions ***
   Private Class clsProgramItem
      ''' <summary>
      ''' ItemKey is the row key: the MAC in device mode and the address in IP mode. Result drives
      ''' the retry rules in ProgramFirmware.
      ''' </summary>
      Public Property ItemKey As String = ""
      Public Property MacNum As String = ""
      Public Property IPAddr As String = ""
      Public Property DevType As Integer = 0
      Public Property VersObj As Version = Nothing
      Public Property PlatformTag As String = ""
      Public Property FilePath As String = ""
      Public Property DataDir As String = ""
      Public Property FirmwareDir As String = ""
      Public Property UseKeepAlive As Boolean = False
      Public Property IsDataUpdate As Boolean = False
      Public Property CheckByScan As Boolean = False
      Public Property IAsync As IAsyncResult = Nothing
      Public Property Result As PROGRESULTS = PROGRESULTS.None
      Public Property FirmwareFiles As Generic.Dictionary(Of String, String) = Nothing
   End Class

   ''' <summary>
   ''' Per-device output of ProgramDevice. ProgProcessed means the device state changed even if
   ''' programming failed. ResetSent means a reset was sent. ProgMac is the MAC found during the
   ''' transfer.
   ''' </summary>
   Private Class clsProgParams
      Public Property ProgMac As String = ""
      Public Property BadTagValue As String = ""
      Public Property ResetSent As Boolean = False
      Public Property ProgProcessed As Boolean = False
   End Class

   '*** Main Object References Section ***
   Private m_DevTypes As Generic.Dictionary(Of Integer, dbDevType) = Nothing

   '*** Mode Collection Sub Sets Section ***
   Private m_AllowedMacs As Generic.HashSet(Of String) = Nothing
   Private m_ProgrammedMacs As Generic.HashSet(Of String) = Nothing

   '*** Processing Collection Definitions Section ***
   Private m_ProgDevices As Generic.List(Of clsProgramItem) = Nothing

   '*** Memory Data Record Collection Support Section ***
   Private m_BoxRecs As Generic.Dictionary(Of String, dbBox) = Nothing

   '*** Class Specific Enumerations Section ***
   Private Enum PROGRESULTS As Integer
      ''' <summary>
      ''' None means not yet attempted, and it is the value run 1 selects. FailedPasswd and
      ''' FailedSecurity may be retried, and every other value is final for the run.
      ''' </summary>
      None = 0
      Successful
      FailedPasswd
      FailedFTP
      FailedCommands
      FailedFileError
      FailedCacheError
      FailedCopyError
      FailedExtract
      FailedTOCDetection
      FailedTOCRead
      FailedTOCInvalid
      FailedBadTag
      FailedToolError
      FailedSecurity
      FailedGeneral
      Aborted
      FailedScript
   End Enum


   ''' <summary>
   ''' Read during load by LoadDevices and AddDeviceItem. A Nothing or empty set allows every
   ''' device, and a set with a single MAC also pre-checks that device.
   ''' </summary>
   Public Property AllowedMacs As Generic.HashSet(Of String)
      Get
         Return m_AllowedMacs
      End Get
      Set(value As Generic.HashSet(Of String))
         m_AllowedMacs = value
      End Set
   End Property


   ''' <summary>
   ''' True only when the form was left with Cancel.
   ''' </summary>
   Public ReadOnly Property Canceled As Boolean
      Get
         Return m_Canceled
      End Get
   End Property


   ''' <summary>
   ''' Read at load by SetupForReplace, and by Close to word its question.
   ''' </summary>
   Public Property ShowReplace As Boolean
      Get
         Return m_ShowReplace
      End Get
      Set(value As Boolean)
         m_ShowReplace = value
      End Set
   End Property


   '------------------------------------------------------------------------
   'This method handles the form scaling events
   '------------------------------------------------------------------------
   Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF,
                                        specified As System.Windows.Forms.BoundsSpecified)
      Try
         MyBase.ScaleControl(factor, specified)
         m_Scaler.AdjustCurrentFactor(factor)
         SetupButtonImages()
         GuiScaler.ScaleListViewColumns(lvDevice, factor)
         GuiScaler.ScaleListViewColumns(lvProgram, factor)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Switching modes discards the whole programming list. Any index other than ModeIPAddr,
   ''' including no selection, means device mode. m_ProgMode changes in Finally, and only when the
   ''' switch was allowed.
   ''' </summary>
   Private Sub cboMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMode.SelectedIndexChanged
      Dim iVal As Integer
      Dim bNewVal As Boolean
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            bNewVal = True
            iVal = cboMode.SelectedIndex
            If iVal < 0 Then iVal = 0
            '*** Clear the current list and possible new program collection ***
            m_ProgTrack.ClearList()
            If iVal = ModeIPAddr Then
               '*** Switch to IP Address Mode ***
               gbDevice.Visible = False
               gbIPAddress.Visible = True
               lvProgram.Columns(chProgID.Index).Text = "IP Address"
            Else
               '*** Default to Device Mode ***
               iVal = ModeDevice
               FillDeviceList()
               gbDevice.Visible = True
               gbIPAddress.Visible = False
               lvProgram.Columns(chProgID.Index).Text = "Device"
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         If bNewVal Then
            '*** Update the program state ***
            m_ProgMode = iVal
            SetProgramState()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Moves the checked devices into the programming list with the current file. Rows are keyed by
   ''' MAC, and a Tag of False marks them pending. Sub-items 4 to 6 hold hidden values that are read
   ''' later through ProgColAddr, ProgColTypeVal and ProgColFullPath.
   ''' </summary>
   Private Sub cmdAddDevice_Click(sender As Object, e As EventArgs) Handles cmdAddDevice.Click
      Dim bAnyAdded As Boolean
      Dim sDefFile, sDevMac, sDevName As String
      Dim sTypeText, sVerText As String
      Dim liDev, liProg As ListViewItem
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            If lvDevice.Items.Count > 0 Then
               '*** Validate the firmware file selection ***
               sDefFile = Trim(txtFile.Text)
               If Len(sDefFile) = 0 Then
                  MsgBox("A firmware file must be selected before adding devices.", MsgBoxStyle.Exclamation, "File Required")
                  txtFile.Focus()
               ElseIf IO.File.Exists(sDefFile) = False Then
                  MsgBox("The selected firmware file could not be found.", MsgBoxStyle.Exclamation, "File Missing")
                  txtFile.Focus()
               Else
                  '*** Get the firmware file name ***
                  sVerText = IO.Path.GetFileName(sDefFile)
                  '*** Add checked items to the programming list ***
                  If lvDevice.CheckedItems.Count = 0 Then
                     MsgBox("Please check the devices that should receive the selected file.", MsgBoxStyle.Exclamation, "Devices Required")
                  Else
                     '*** Add the devices to the list ***
                     bAnyAdded = True
                     lvProgram.BeginUpdate()
                     lvDevice.BeginUpdate()
                     ' The sorter is removed so the list is not re-sorted after each added row.
                     lvProgram.ListViewItemSorter = Nothing
                     For Each liDev In lvDevice.Items
                        If liDev.Checked Then
                           sDevMac = liDev.Name
                           sDevName = liDev.SubItems(chDevName.Index).Text
                           If Len(sDevName) = 0 Then sDevName = sDevMac
                           sTypeText = liDev.SubItems(chDevType.Index).Text
                           liProg = New ListViewItem(sDevName)
                           liProg.Name = sDevMac
                           liProg.Tag = False
                           liProg.UseItemStyleForSubItems = False
                           liProg.SubItems.Add(sTypeText)          '* 1 Type
                           liProg.SubItems.Add(sVerText)           '* 2 Name
                           liProg.SubItems.Add("")                 '* 3 Status
                           liProg.SubItems.Add(liDev.SubItems(chDevAddr.Index).Text) '* 4 IP Address
                           liProg.SubItems.Add(liDev.SubItems(DevColTypeVal).Text)   '* 5 DevType
                           liProg.SubItems.Add(sDefFile)                             '* 6 Full File Path
                           ' A row is added only after its device has left the device list, so a
                           ' device is never in both lists.
                           If m_DevTrack.RemoveItem(liDev) = True Then
                              '*** Add the new item to the sorted collection ***
                              If m_ProgTrack.ContainsItem(sDevMac) = False Then
                                 m_ProgTrack.AddItem(liProg)
                              End If
                           End If
                        End If
                     Next liDev
                     If m_ProgListSorter.DidColumnSort Then m_ProgListSorter.SortListView(lvProgram)
                     '*** Auto-size the status column and update the device column without vers text ***
                     lvProgram.Columns(chProgStatus.Index).Width = -2
                     ' A width of -2 sizes a column to fit both its header and its contents.
                     lvDevice.Columns(chDevVers.Index).Width = -2
                  End If
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         ' bAnyAdded is set before BeginUpdate, so EndUpdate runs exactly when BeginUpdate did.
         If bAnyAdded = True Then
            lvProgram.EndUpdate()
            lvDevice.EndUpdate()
            SetProgramState()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Adds one IP address row. The key is the address as returned by FixIP, which is also written
   ''' back to the text box, and the duplicate check uses that same value. Sub-item 0 carries the
   ''' BuildIPSeq value in its Tag for sorting.
   ''' </summary>
   Private Sub cmdAddIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddIP.Click
      Dim sIPSeq As String
      Dim iVal As Integer
      Dim sDefFile, sProgName, sIPAddr, sTypeName As String
      Dim liProg As ListViewItem
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            '*** Validate the firmware file selection ***
            sDefFile = Trim(txtFile.Text)
            If Len(sDefFile) = 0 Then
               MsgBox("A firmware file must be selected before adding the address.", MsgBoxStyle.Exclamation, "File Required")
               txtFile.Focus()
            ElseIf IO.File.Exists(sDefFile) = False Then
               MsgBox("The selected firmware file could not be found.", MsgBoxStyle.Exclamation, "File Missing")
               txtFile.Focus()
            Else
               '*** Get the firmware file name ***
               sProgName = IO.Path.GetFileName(sDefFile)
               '*** Validate the IP Address ***
               sIPAddr = Trim(txtIP.Text)
               If ValidIPString(sIPAddr) = False Then
                  MsgBox("A valid IP Address must be entered to perform programming.", MsgBoxStyle.Exclamation, "Invalid IP Address")
                  txtIP.Focus()
               Else
                  sIPAddr = FixIP(sIPAddr)
                  txtIP.Text = sIPAddr
                  If m_ProgTrack.ContainsItem(sIPAddr) Then
                     MsgBox("The entered IP Address is already in the Programming List.", MsgBoxStyle.Exclamation, "Duplicate Address")
                     txtIP.Focus()
                  ElseIf dbAccess.Boxes_ExistWithIPConflict(sIPAddr, True) Then
                     MsgBox("A device with this IP Address has been detected that conflicts with other devices." & _
                            "  IP Address conflicts must be resolved before adding this address.", MsgBoxStyle.Exclamation, "IP Address Conflict")
                     txtIP.Focus()
                  ElseIf cboDevType.SelectedIndex < 0 Then
                     MsgBox("A valid Device Type must be selected to perform programming.", MsgBoxStyle.Exclamation, "Invalid Device Type")
                     cboDevType.Focus()
                  Else
                     iVal = DirectCast(cboDevType.SelectedItem, dbDevType).DevType
                     sTypeName = DirectCast(cboDevType.SelectedItem, dbDevType).Description
                     '*** Add the unique IP address to the list ***
                     sIPSeq = DeviceSupport.BuildIPSeq(sIPAddr)
                     lvProgram.ListViewItemSorter = Nothing
                     liProg = New ListViewItem(sIPAddr)
                     liProg.Name = sIPAddr
                     liProg.Tag = False
                     liProg.UseItemStyleForSubItems = False
                     liProg.SubItems(chProgID.Index).Tag = CObj(sIPSeq)      '* 0 IPAddress Sequence
                     liProg.SubItems.Add(sTypeName)                          '* 1 Type
                     liProg.SubItems.Add(sProgName)                          '* 2 Name
                     liProg.SubItems.Add("")                                 '* 3 Status
                     liProg.SubItems.Add(sIPAddr)                            '* 4 IP Address
                     ' The type is stored as text, and InitializeProgramming reads it back with
                     ' Val.
                     liProg.SubItems.Add(CStr(iVal))                         '* 5 DevType
                     liProg.SubItems.Add(sDefFile)                           '* 6 Full File Path
                     m_ProgTrack.AddItem(liProg)
                     If m_ProgListSorter.DidColumnSort Then m_ProgListSorter.SortListView(lvProgram)
                     SetProgramState()
                     '*** Auto-size the status column and clear the IP text box ***
                     lvProgram.Columns(chProgStatus.Index).Width = -2
                     txtIP.Text = ""
                  End If
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdAllDevice_Click(sender As Object, e As EventArgs) Handles cmdAllDevice.Click
      Dim liItem As ListViewItem
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Can only be performed if not ALL devices are checked ***
            If lvDevice.CheckedItems.Count <> lvDevice.Items.Count Then
               Try
                  lvDevice.BeginUpdate()
                  For Each liItem In lvDevice.Items
                     If liItem.Checked = False Then liItem.Checked = True
                  Next liItem
               Catch ex As Exception
                  Trace.WriteLine(ex.ToString)
               Finally
                  lvDevice.EndUpdate()
               End Try
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
      Dim sFileName As String
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Display the open file dialog for choosing files ***
            OFD1.Title = "Select Firmware File"
            OFD1.Filter = "All Files (*.*)|*.*"
            OFD1.ShowHelp = False
            OFD1.CheckFileExists = True
            OFD1.InitialDirectory = GetFilePathFromReg(REG_KEY_FIRM_PATH, VoipShared.PATH_DOCS)
            If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
               '*** Save the path minus the file name in the registry ***
               sFileName = OFD1.FileName
               txtFile.Text = sFileName
               SaveFilePathToReg(REG_KEY_FIRM_PATH, sFileName)
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Points the pending selected rows at the current file; rows already programmed are not
   ''' changed. The prompt appears only when at least one pending selected row uses a different
   ''' file.
   ''' </summary>
   Private Sub cmdChangeFile_Click(sender As Object, e As EventArgs) Handles cmdChangeFile.Click
      Dim sDefFile, sDevFile As String
      Dim bAnySel, bAnyMatch As Boolean
      Dim liItem As ListViewItem
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Validate the firmware file selection ***
            sDefFile = Trim(txtFile.Text)
            If Len(sDefFile) = 0 Then
               MsgBox("A firmware file must be selected before changing the selected items.",
                      MsgBoxStyle.Exclamation, "File Required")
               txtFile.Focus()
            ElseIf IO.File.Exists(sDefFile) = False Then
               MsgBox("The selected firmware file could not be found.",
                      MsgBoxStyle.Exclamation, "File Missing")
               txtFile.Focus()
            Else
               '*** Get the firmware file name ***
               sDevFile = IO.Path.GetFileName(sDefFile)
               '*** Find out if an item can be changed ***
               If lvProgram.SelectedItems.Count > 0 Then
                  For Each liItem In lvProgram.SelectedItems
                     If CBool(Not liItem.Tag) Then
                        bAnySel = True
                        If liItem.SubItems(ProgColFullPath).Text <> sDefFile Then
                           bAnyMatch = True
                           Exit For
                        End If
                     End If
                  Next liItem
               End If
               If bAnySel = False Then
                  MsgBox("Please select the pending devices that should receive the indicted file.",
                         MsgBoxStyle.Exclamation, "Devices Required")
               ElseIf bAnyMatch = False Then
                  MsgBox("All selected devices in the Programming List are already set to receive " &
                         "the indicated file.  Please select a different file or device as needed.",
                         MsgBoxStyle.Information, "File Already Set")
               ElseIf MsgBox("Change the selected devices to be programmed with the " &
                             "indicated file?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question,
                             "Change File") = MsgBoxResult.Yes Then
                  '*** Update the program list ***
                  For Each liItem In lvProgram.SelectedItems
                     If (CBool(Not liItem.Tag) = True) AndAlso liItem.Selected Then
                        liItem.SubItems(chProgFile.Index).Text = sDevFile
                        liItem.SubItems(ProgColFullPath).Text = sDefFile
                     End If
                  Next liItem
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            ' Callers read m_Canceled through the Canceled property to tell Cancel apart from
            ' Close.
            m_Canceled = True
            Me.Close()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
      Dim sMsg As String
      Dim bAllowClose As Boolean
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Ask to perform any remaining pending upgrades ***
            bAllowClose = True
            ' The question is asked only when pending rows exist and Program is enabled. Yes
            ' starts programming without a second confirmation and keeps the form open. Cancel
            ' keeps the form open, and No closes it.
            If (cmdProgram.Enabled = True) AndAlso (AnyPendingProgram() = True) Then
               '*** Ask whether to program the pending items first ***
               If m_ShowReplace Then
                  ' In replacement mode the Close button reads Continue, so the question uses the
                  ' same word.
                  sMsg = "continuing?"
               Else
                  sMsg = "closing?"
               End If
               Select Case MsgBox("Execute indicated programming from the list before " &
                                  sMsg & vbNewLine &
                                  "THIS COULD TAKE UP TO " & CType(15, String) & " MINUTES ON EACH DEVICE AND " &
                                  "POWER SHOULD NOT BE INTERRUPTED DURING THIS TIME.",
                                  MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton3,
                                  "Program Firmware")
                  Case MsgBoxResult.Yes
                     bAllowClose = False
                     InitializeProgramming(False)
                  Case MsgBoxResult.Cancel
                     bAllowClose = False
               End Select
            End If
            If bAllowClose Then Me.Close()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdNoneDevice_Click(sender As Object, e As EventArgs) Handles cmdNoneDevice.Click
      Dim liItem As ListViewItem
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Can only be performed if SOME devices are checked ***
            If lvDevice.CheckedItems.Count > 0 Then
               Try
                  lvDevice.BeginUpdate()
                  For Each liItem In lvDevice.Items
                     If liItem.Checked = True Then liItem.Checked = False
                  Next liItem
               Catch ex As Exception
                  Trace.WriteLine(ex.ToString)
               Finally
                  lvDevice.EndUpdate()
               End Try
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdProgram_Click(sender As Object, e As EventArgs) Handles cmdProgram.Click
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            InitializeProgramming(True)
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            ClearProgrammingList(True)
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub cmdRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            ClearProgrammingList(False)
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Not guarded by m_AreWorking, because this button is shown only while programming runs.
   ''' Cancelling keeps new devices from starting, but devices already running finish first, which
   ''' is why the status asks the user to wait.
   ''' </summary>
   Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
      Try
         '*** Perform the cancel ***
         m_Token.Cancel()
         UpdateStatusBarMsg("Please wait while programming is completed.  This may take several minutes.",
                            WAIT_COLOR, False)
         cmdStop.Enabled = False
         '*** Cancel Active Scan ***
         If (myUDPComm IsNot Nothing) Then
            ' A running scan before programming is stopped as well, and ProgramFirmware then skips
            ' applying its results.
            myUDPComm.StopActiveScan()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub lvDevice_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvDevice.ColumnClick
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Perform list column sorting, use the object as a reference ***
            Select Case e.Column
               ' The address column passes True as the fourth argument, and its sub-item Tag holds
               ' the BuildIPSeq value. The Channels column passes True as the third argument.
               Case chDevAddr.Index
                  m_DevListSorter.SortOnColumnClick(lvDevice, e.Column, False, True)
               Case chDevChannels.Index
                  m_DevListSorter.SortOnColumnClick(lvDevice, e.Column, True)
               Case Else
                  m_DevListSorter.SortOnColumnClick(lvDevice, e.Column)
            End Select
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub lvProgram_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvProgram.ColumnClick
      Try
         If (m_AreWorking = False And m_FormClosing = False) Then
            '*** Don't allow sorting on the status column ***
            If e.Column <> chProgStatus.Index Then
               '*** Perform list column sorting, use the object as a reference ***
               If (e.Column = chProgID.Index) And (m_ProgMode = ModeIPAddr) Then
                  ' In IP mode the first column holds addresses, so it is sorted the same way as
                  ' the address column of the device list.
                  m_ProgListSorter.SortOnColumnClick(lvProgram, e.Column, False, True)
               Else
                  m_ProgListSorter.SortOnColumnClick(lvProgram, e.Column)
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub lvProgram_KeyDown(sender As Object, e As KeyEventArgs) Handles lvProgram.KeyDown
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            '*** Perform item remove on delete key ***
            If (e.KeyCode = Keys.Delete) Then
               If lvProgram.SelectedItems.Count > 0 Then
                  ' Delete uses the same path as the Remove button, so only the selected rows are
                  ' removed.
                  cmdRemove_Click(lvProgram, New System.EventArgs())
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Makes the status text blink during programming. The text stays for FlashOn (3000 ms), then
   ''' blanks for FlashOff (400 ms), and is restored from the label's Tag, where UpdateStatusBarMsg
   ''' keeps it. The timer is re-enabled in Finally, so the blinking goes on even after an error.
   ''' </summary>
   Private Sub TimerFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerFlash.Tick
      Try
         TimerFlash.Enabled = False
         '*** Either turn on the stored text or make it disappear ***
         If String.IsNullOrWhiteSpace(StatusLabelMsg.Text) Then
            StatusLabelMsg.Text = CStr(StatusLabelMsg.Tag)
            TimerFlash.Interval = FlashOn
         Else
            StatusLabelMsg.Text = " "
            TimerFlash.Interval = FlashOff
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         TimerFlash.Enabled = True
      End Try
   End Sub

   Private Sub txtIP_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIP.KeyPress
      Dim iKey As Integer = AscW(e.KeyChar)
      Try
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            '*** Allow only numbers and decimal points ***
            Allow_IPDigits_Only(iKey)
            ' A key code of zero coming back from Allow_IPDigits_Only marks the key as rejected.
            If iKey = 0 Then e.Handled = True
         Else
            ' While programming runs or the form is closing, every key is swallowed.
            e.Handled = True
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         e.Handled = True
      End Try
   End Sub

   ''' <summary>
   ''' The setup order matters here. LoadDevices must fill m_BoxRecs before cboMode.SelectedIndex is
   ''' set, because that change fills the device list. AllowedMacs and ShowReplace take effect here
   ''' only when they are set before the form loads.
   ''' </summary>
   Private Sub frmFirmware_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Try
         '*** Initialize the form ***
         Me.Icon = My.Resources.BoxGray
         '*** Initialize objects for the form ***
         InitCancelToken(m_Token)
         m_ShellOps = GetVoipShellOptions()
         m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
         '*** Initialize form and list support classes ***
         m_DevListSorter = New clsListViewSorter
         m_ProgListSorter = New clsListViewSorter
         m_DevTrack = New clsListItemTracker(lvDevice)
         m_ProgTrack = New clsListItemTracker(lvProgram)
         '*** Initialize data item collections ***
         m_ResetMacs = New Generic.HashSet(Of String)
         m_ProgrammedMacs = New Generic.HashSet(Of String)
         m_ProgDevices = New Generic.List(Of clsProgramItem)
         '*** Initial control states ***
         TimerFlash.Enabled = False
         cmdProgram.ForeColor = GOOD_COLOR
         lblReplaceMsg.ForeColor = REPL_COLOR
         lblIPNote.ForeColor = FAIL_COLOR
         StatusLabelReset.ForeColor = GOOD_COLOR
         pb1.Minimum = ProgMin
         pb1.Maximum = ProgMax
         SetResetProgressValue(ProgMin)
         SetupForReplace()
         UpdateStatusBarMsg("", WORK_COLOR, True)
         '*** Get current network settings once ***
         If dbAccess.NetOptions_GetOptions(m_NetOps) = False Then
            ' When the stored network options cannot be read, a new object with defaults is used
            ' instead.
            m_NetOps = New dbNetOption
            InitDefaults(m_NetOps)
         End If
         '*** Load device types ***
         dbAccess.DevTypes_GetAll(m_DevTypes)
         LoadDeviceTypes()
         '*** Add the pending devices to the device list ***
         LoadDevices()
         '*** Add the Mode items and set the default mode ***
         cboMode.Items.Clear()
         cboMode.Items.Add("Available Devices")
         cboMode.Items.Add("Known IP Addresses")
         cboMode.SelectedIndex = ModeDevice
         '*** Lock the program mode if only one possible device to use ***
         If ((m_AllowedMacs IsNot Nothing) And (m_BoxRecs IsNot Nothing)) Then
            ' The mode is locked only when the single allowed MAC is also the only loaded box.
            ' SetEnvironmentNormal in Finally then keeps cboMode disabled.
            If (m_AllowedMacs.Count = 1) And (m_BoxRecs.Count = 1) Then
               If m_BoxRecs.ContainsKey(m_AllowedMacs.First) Then
                  m_LockMode = True
               End If
            End If
         End If
         '*** Setup the Tooltip items ***
         ToolTip1.InitialDelay = 100                              '<0.10 seconds before tip is shown>
         ToolTip1.AutoPopDelay = 10000                            '<10 seconds>
         Dim sToolTip As String = "Keep Alive messages might be useful when programming" & vbNewLine &
                                  "over SSH to help prevent or detect dropped connections."
         ToolTip1.SetToolTip(chkKeepAlive, sToolTip)
         '*** Setup the Keep Alives check ***
         chkKeepAlive.Checked = GetBoolFromReg(REG_KEY_FIRM_KEEP_ALIVE, REG_DEF_FIRM_KEEP_ALIVE)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         ' SetEnvironmentNormal runs even when setup failed, so the controls and flags always
         ' start in the idle state.
         SetEnvironmentNormal()
         m_WaitingForReset = False
         m_FormClosing = False
      End Try
   End Sub

   Private Sub frmFirmware_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
      Try
         ' Closing is refused while programming runs, because the background run and its callback
         ' still use this form.
         If m_AreWorking Then
            e.Cancel = True
         Else
            ' The flag set here makes the other handlers ignore input from now on.
            ' m_WaitingForReset is set by SetEnvironmentWaitForTimedReset, so a second close
            ' request raised during the DoEvents loop below skips the wait instead of starting a
            ' nested one.
            m_FormClosing = True
            '*** Wait for pending timed resets to complete ***
            If m_WaitingForReset = False Then
               '*** Wait for the thread if timed resets aren't being monitored ***
               If m_ResetThread IsNot Nothing Then
                  If m_ResetThread.IsAlive Then
                     '*** Put the GUI in the correct state now ***
                     SetEnvironmentWaitForTimedReset()
                     ' A plain Join would not work here. The reset thread reaches the UI through
                     ' Invoke in GetStatusBarMsg and UpdateStatusBarMsg, and Invoke waits for this
                     ' thread. Messages are pumped until the reset thread ends, which takes up to
                     ' about 30 seconds.
                     While m_ResetThread.IsAlive
                        Threading.Thread.Sleep(10)
                        Application.DoEvents()
                     End While
                  End If
                  '*** Clean up the thread object ***
                  m_ResetThread = Nothing
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub frmFirmware_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
      Try
         '*** Clean up object references ***
         If (m_Token IsNot Nothing) Then
            ' The token and tracker are disposed only here, after FormClosing has waited for the
            ' reset thread.
            m_Token.Dispose()
            m_Token = Nothing
         End If
         If (m_SecureTracker IsNot Nothing) Then
            m_SecureTracker.Dispose()
            m_SecureTracker = Nothing
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Adds one box to the device list unless its MAC is already there, which also counts as
   ''' success. The sub-item order must match the lvDevice columns, followed by the hidden device
   ''' type value at DevColTypeVal (6).
   ''' </summary>
   Private Function AddDeviceItem(ByVal BoxRec As dbBox) As Boolean
      Dim bSuccess As Boolean
      Dim iDevType As Integer
      Dim sMacNum, sDevType, sIPAddr, sRevText As String
      Dim sIPSort, sDevName As String
      Dim dbDV As dbDevType
      Dim dbBV As Version
      Dim lvItem As ListViewItem
      Try
         bSuccess = True
         '*** Validate the data record availability for the collection ***
         If BoxRec Is Nothing Then
            bSuccess = False
         Else
            sMacNum = BoxRec.MacNum
            If m_DevTrack.ContainsItem(sMacNum) = False Then
               '*** Get the device type string ***
               sDevType = ""
               iDevType = BoxRec.DevType
               If (m_DevTypes IsNot Nothing) Then
                  If (m_DevTypes.ContainsKey(iDevType)) Then
                     dbDV = m_DevTypes.Item(iDevType)
                     sDevType = dbDV.Description
                     sDevType = DEVINFO.BuildDevTypeDesc(sDevType, iDevType, BoxRec.OneWayFlag)
                  End If
               End If
               '*** Set the current box IP address ***
               sIPAddr = BoxRec.IPAddr
               ' The sort key is built from the raw address before an undefined address is blanked
               ' for display.
               sIPSort = DeviceSupport.BuildIPSeq(sIPAddr)
               '*** Clean up the IP address display ***
               If DeviceSupport.IsDefinedAddress(sIPAddr) = False Then sIPAddr = ""
               '*** Grab the current, easy access version if available ***
               If (BoxRec.WasReplaced = True) Then
                  ' A replaced box shows its replacement version together with its replacement
                  ' startup revision.
                  dbBV = BoxRec.GetReplaceVersion()
                  '*** Fix the version using the replacement startup revision ***
                  sRevText = DEVINFO.FixSoftwareRev(dbBV, BoxRec.ReplaceStartup, iDevType)
               Else
                  dbBV = BoxRec.GetVersion()
                  '*** Fix the version using the normal startup revision ***
                  sRevText = DEVINFO.FixSoftwareRev(dbBV, BoxRec.StartupRev, iDevType)
               End If
               '*** Use the device name, or the MAC if there is no name ***
               If Len(BoxRec.BoxName) > 0 Then
                  sDevName = BoxRec.BoxName
                  lvItem = New ListViewItem(sDevName)
               Else
                  lvItem = New ListViewItem(sMacNum)
               End If
               lvItem.Name = sMacNum
               lvItem.UseItemStyleForSubItems = False
               lvItem.SubItems.Add(sMacNum)
               lvItem.SubItems.Add(sIPAddr)
               lvItem.SubItems(chDevAddr.Index).Tag = CObj(sIPSort)
               lvItem.SubItems.Add(sDevType)
               lvItem.SubItems.Add(CStr(BoxRec.Channels))
               lvItem.SubItems.Add(sRevText)
               lvItem.SubItems.Add(CStr(iDevType))
               If BoxRec.WasReplaced Then
                  lvItem.SubItems(chDevName.Index).ForeColor = REPL_COLOR
               End If
               '*** Check the item that is in the allowed MACs list ***
               If (m_AllowedMacs IsNot Nothing) Then
                  ' A box is pre-checked only when AllowedMacs holds exactly one MAC.
                  If (m_AllowedMacs.Count = 1) Then
                     If m_AllowedMacs.Contains(sMacNum) Then
                        lvItem.Checked = True
                     End If
                  End If
               End If
               '*** Add the item to the tracking collection ***
               If m_DevTrack.AddItem(lvItem) = False Then
                  bSuccess = False
               End If
            End If
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   Private Function AnyPendingProgram() As Boolean
      Dim bFound As Boolean = False
      Dim lvItem As ListViewItem
      Try
         If lvProgram.Items.Count > 0 Then
            For Each lvItem In lvProgram.Items
               ' Tag is a Boolean that is set False when a row is added and True once the row is
               ' programmed, so Not Tag means pending.
               If CBool(Not lvItem.Tag) Then
                  bFound = True
                  Exit For
               End If
            Next lvItem
         End If
         Return bFound
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bFound
      End Try
   End Function

   ''' <summary>
   ''' Returns False only when the file is missing or cannot be read as an archive. HasTOC is set
   ''' when a file entry is named exactly table_of_contents, compared without case and only at the
   ''' archive root. IsDataUpdate is set only when there is no TOC and every file entry sits
   ''' directly in the device storage folder with an .ini name.
   ''' </summary>
   Private Function CheckFileContents(ByVal FileName As String, ByVal StorageDir As String, ByRef HasTOC As Boolean, ByRef IsDataUpdate As Boolean) As Boolean
      '*** Checks the archive entries for a TOC file or a data update ***
      Dim bFound As Boolean
      Dim bDataCheck As Boolean
      Dim iPos As Integer
      Dim sFullPath, sPath, sName As String
      Dim objEntry As TarEntry
      Dim objFile As IO.FileStream = Nothing
      Dim objTar As TarInputStream = Nothing
      Try
         CheckFileContents = True
         HasTOC = False
         IsDataUpdate = False
         If IO.File.Exists(FileName) = False Then
            CheckFileContents = False
         Else
            '*** Perform a search for the TOC file ***
            bFound = False
            '*** Open the main firmware file ***
            objFile = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
            '*** Open the tarball to process each entry in an archive ***
            objTar = New TarInputStream(objFile, System.Text.Encoding.UTF8)
            '*** Initialize the check state for data file updates ***
            bDataCheck = True
            '*** Get a new sanitized storage dir value for comparison ***
            If String.IsNullOrWhiteSpace(StorageDir) Then
               StorageDir = String.Empty
            ElseIf StorageDir.StartsWith("/") Then
               If (StorageDir.Length = 1) Then
                  StorageDir = String.Empty
               Else
                  ' One leading slash is dropped to match the archive entry names, so "/cfg"
                  ' becomes "cfg". A lone "/" counts as no storage folder, which rules out a data
                  ' update.
                  StorageDir = Mid(StorageDir, 2)
               End If
            End If
            If String.IsNullOrWhiteSpace(StorageDir) Then
               bDataCheck = False
            End If
            Do Until bFound
               '*** Get the next file archive entry in the tarball ***
               objEntry = objTar.GetNextEntry
               '*** If the file entry is null, then we are done reading ***
               If objEntry Is Nothing Then
                  '*** Exit the loop, file entry checking has completed ***
                  bFound = True
               Else
                  '*** Handle TAR only (non-directory) entries ***
                  If (objEntry.IsDirectory = False) Then
                     '*** Get the actual file entry name ***
                     sFullPath = objEntry.Name
                     If StrComp(TOC_FILE, sFullPath, CompareMethod.Text) = 0 Then
                        '*** Look for TOC name and set the Flag ***
                        bFound = True
                        HasTOC = True
                        bDataCheck = False
                     ElseIf bDataCheck Then
                        '*** Else the first subpath must equal the storage path ***
                        Try
                           iPos = InStrRev(sFullPath, "/")
                           ' A position of 0 (no slash) or 1 (a leading slash) means the entry is
                           ' not inside a folder, and a trailing slash leaves no file name. Either
                           ' case rules out a data update. With StorageDir "cfg", the entry
                           ' "cfg/a.ini" passes, "cfg/sub/a.ini" fails on the folder, and
                           ' "cfg/a.txt" fails on the extension.
                           If (iPos <= 1) Or (iPos = sFullPath.Length) Then
                              bDataCheck = False
                           Else
                              '*** A valid file must have a nonblank name as the rightmost ending ***
                              sPath = Mid(sFullPath, 1, iPos - 1)
                              sName = Mid(sFullPath, iPos + 1)
                              ' The folder compare is case-sensitive, unlike the TOC name compare.
                              If StrComp(StorageDir, sPath, CompareMethod.Binary) <> 0 Then
                                 bDataCheck = False
                              ElseIf sName.EndsWith(".ini", System.StringComparison.OrdinalIgnoreCase) = False Then
                                 bDataCheck = False
                              End If
                           End If
                        Catch ex As Exception
                           '*** Exit the data check fast on a bad parse ***
                           bDataCheck = False
                        End Try
                     End If
                  End If
               End If
            Loop
         End If
      Catch ex As Exception
         CheckFileContents = False
         bDataCheck = False
         Trace.WriteLine(ex.ToString)
      Finally
         '*** Clean up the Tar object and close the file ***
         Try
            If objTar IsNot Nothing Then
               objTar.Close()
               objTar.Dispose()
               objTar = Nothing
            End If
            If objFile IsNot Nothing Then
               objFile.Close()
               objFile.Dispose()
               objFile = Nothing
            End If
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         Finally
            '*** Leave this set even if the file can't be closed ***
            IsDataUpdate = bDataCheck
         End Try
      End Try
   End Function

   ''' <summary>
   ''' Removes all rows, or only the selected ones. In device mode a pending row goes back to the
   ''' device list if its box record still exists. Programmed rows and all IP-mode rows are dropped.
   ''' Returns False if any row could not be handled.
   ''' </summary>
   Private Function ClearProgrammingList(ByVal SelectedOnly As Boolean) As Boolean
      Dim bSuccess As Boolean
      Dim sMac As String
      Dim bItemAdded As Boolean
      Dim liProg As ListViewItem
      Dim bProcess, bWasProgrammed As Boolean
      Dim liBox As dbBox = Nothing
      Try
         bSuccess = True
         bItemAdded = False
         '*** Remove all unprocessed items in the collections ***
         If lvProgram.Items.Count > 0 Then
            lvProgram.BeginUpdate()
            lvDevice.BeginUpdate()
            lvDevice.ListViewItemSorter = Nothing
            '*** Loop through and process the list items once ***
            For Each liProg In lvProgram.Items
               bProcess = True
               If (SelectedOnly = True) AndAlso (liProg.Selected = False) Then bProcess = False
               If bProcess = True Then
                  '*** Remove and process the item from the tracking collection ***
                  bWasProgrammed = CBool(liProg.Tag)
                  ' The programmed flag was read from Tag just before the row leaves the tracker.
                  If m_ProgTrack.RemoveItem(liProg) Then
                     bItemAdded = True
                  Else
                     bSuccess = False
                  End If
                  '*** Add the item back only if not previously programmed ***
                  If Not bWasProgrammed Then
                     If m_ProgMode = ModeDevice Then
                        sMac = liProg.Name
                        ' Programmed devices were removed from m_BoxRecs in
                        ' WaitForAndProcessThread, so only pending rows are expected to reach this
                        ' lookup.
                        If m_BoxRecs.ContainsKey(sMac) = False Then
                           '*** Should NOT happen ***
                           bSuccess = False
                        Else
                           liBox = m_BoxRecs(sMac)
                           If AddDeviceItem(liBox) = False Then
                              bSuccess = False
                           End If
                        End If
                     End If
                  End If
               End If
            Next liProg
            '*** Make sure the columns fit the current items ***
            If bItemAdded Then
               '*** Make the version column fit the largest item ***
               lvProgram.Columns(chProgStatus.Index).Width = -2
               lvDevice.Columns(chDevVers.Index).Width = -2
               '*** Sort the device list if in device mode ***
               If (m_ProgMode = ModeDevice) Then
                  m_DevListSorter.SortListView(lvDevice)
               End If
               '*** Make sure there is a selection if able ***
               If (lvProgram.Items.Count > 0) AndAlso lvProgram.Focused AndAlso
                  (lvProgram.SelectedItems.Count = 0) AndAlso (lvProgram.FocusedItem IsNot Nothing) Then
                  ' A selection is kept after removal so Delete can be pressed again from the
                  ' keyboard.
                  lvProgram.FocusedItem.Selected = True
               End If
            End If
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      Finally
         lvProgram.EndUpdate()
         lvDevice.EndUpdate()
         SetProgramState()
      End Try
   End Function

   Private Function CopyFileToCache(ByVal FilePath As String, ByVal FirmwareDir As String) As String
      Dim sFileName, sCopyPath As String
      Try
         sFileName = IO.Path.GetFileName(FilePath)
         sCopyPath = IO.Path.Combine(FirmwareDir, sFileName)
         ' If the source already is the target path, compared without case, no copy is made. An
         ' empty return means the copy failed.
         If StrComp(FilePath, sCopyPath, CompareMethod.Text) = 0 Then
            Return sCopyPath
         Else
            If Nortavio.Common.FileControl.CopyFile(FilePath, sCopyPath) Then
               Return sCopyPath
            Else
               Return ""
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return ""
      End Try
   End Function

   Private Function ExtractFileToCache(ByVal FilePath As String, ByVal FirmwareDir As String) As Boolean
      '*** Extracts the archive to the subfolders ***
      Dim objFile As IO.Stream = Nothing
      Dim objTar As TarArchive = Nothing
      Try
         '*** Every archive entry must land inside the dest dir ***
         If Not TarEntriesStayInDir(FilePath, FirmwareDir) Then
            ' Validation reads the whole archive in a separate pass first. An archive with any
            ' entry that resolves outside FirmwareDir is rejected before anything is written.
            Return False
         End If
         '*** Open the tarball to extract all files to the dest dir ***
         objFile = IO.File.OpenRead(FilePath)
         objTar = TarArchive.CreateInputTarArchive(objFile, System.Text.Encoding.UTF8)
         objTar.ExtractContents(FirmwareDir)
         Return True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      Finally
         '*** Clean up the Tar object and close the file ***
         Try
            If objTar IsNot Nothing Then
               objTar.Close()
               objTar.Dispose()
               objTar = Nothing
            End If
            If objFile IsNot Nothing Then
               objFile.Close()
               objFile.Dispose()
               objFile = Nothing
            End If
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         End Try
      End Try
   End Function

   ''' <summary>
   ''' Returns False as soon as one entry would land outside FirmwareDir. Read errors are not caught
   ''' here; the Catch in ExtractFileToCache turns them into False.
   ''' </summary>
   Private Function TarEntriesStayInDir(ByVal FilePath As String, ByVal FirmwareDir As String) As Boolean
      Dim sName As String
      Dim objEntry As TarEntry
      Using objTar As New TarInputStream(IO.File.OpenRead(FilePath), System.Text.Encoding.UTF8)
         objEntry = objTar.GetNextEntry
         While objEntry IsNot Nothing
            sName = objEntry.Name
            ' A rooted name has its root removed so it is checked relative to FirmwareDir. For
            ' example, "/etc/x" is checked as "etc/x".
            If IO.Path.IsPathRooted(sName) Then sName = sName.Substring(IO.Path.GetPathRoot(sName).Length)
            sName = sName.Replace("/"c, IO.Path.DirectorySeparatorChar)
            ' GetFullPath inside IsPathInsideDir resolves ".." parts. For example, "../x" under
            ' C:\data\firmware becomes C:\data\x and fails the check.
            If Not IsPathInsideDir(FirmwareDir, IO.Path.Combine(FirmwareDir, sName)) Then Return False
            objEntry = objTar.GetNextEntry
         End While
      End Using
      Return True
   End Function

   Private Function IsPathInsideDir(ByVal BaseDir As String, ByVal TargetPath As String) As Boolean
      Try
         Dim sSep As String = IO.Path.DirectorySeparatorChar.ToString()
         Dim sBase As String = IO.Path.GetFullPath(BaseDir)
         ' The trailing separator stops a sibling folder with the same prefix from passing. With
         ' the base C:\data\firm, the path C:\data\firmware\x does not start with C:\data\firm\.
         If Not sBase.EndsWith(sSep) Then sBase &= sSep
         Dim sFull As String = IO.Path.GetFullPath(TargetPath)
         ' The second test accepts the base folder itself. Both compares ignore case, and a path
         ' that GetFullPath rejects throws and counts as outside.
         Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(sFull & sSep, sBase, StringComparison.OrdinalIgnoreCase)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   Private Delegate Function FillDeviceListDelegate() As Boolean
   Private Function FillDeviceList() As Boolean
      Dim bReplacePending As Boolean
      Dim bSuccess As Boolean
      Dim bUpdate As Boolean
      Dim sMacNum As String
      Dim liBox As dbBox = Nothing
      Dim objEnu As Generic.Dictionary(Of String, dbBox).Enumerator
      Try
         bSuccess = True
         ' ProgrammingComplete calls this on a worker thread. The method then runs itself again on
         ' the UI thread through Invoke and returns that result.
         If (Me.InvokeRequired) Then
            If CBool(Not Me.Invoke(New FillDeviceListDelegate(AddressOf FillDeviceList))) Then bSuccess = False
         Else
            bUpdate = True
            bReplacePending = False
            '*** Fill the list with current device items ***
            lvDevice.BeginUpdate()
            lvDevice.ListViewItemSorter = Nothing
            '*** Clear the current list and possible new collection ***
            If m_DevTrack.ClearList = False Then
               bSuccess = False
            End If
            '*** Add all unprogrammed items to the list ***
            If (m_BoxRecs IsNot Nothing) Then
               If (m_BoxRecs.Count > 0) Then
                  objEnu = m_BoxRecs.GetEnumerator
                  While (objEnu.MoveNext = True)
                     liBox = objEnu.Current.Value
                     '*** Only add possible NON-programmed items ***
                     sMacNum = liBox.MacNum
                     ' Devices already in the programming list stay out of this list.
                     If (m_ProgTrack.ContainsItem(sMacNum) = False) Then
                        '*** Check on whether the general item is added ***
                        If AddDeviceItem(liBox) = False Then
                           bSuccess = False
                        Else
                           '*** Check on whether the item is a pending replacement ***
                           If (liBox.WasReplaced = True) Then
                              bReplacePending = True
                           End If
                        End If
                     End If
                  End While
               End If
            End If
            '*** Auto-size this column after loading device items ***
            lvDevice.Columns(chDevVers.Index).Width = -2
            '*** Sort the list with the current sort settings ***
            m_DevListSorter.SortListView(lvDevice)
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      Finally
         ' bUpdate is set only on the UI-thread branch, so EndUpdate and the label change never
         ' run on a calling worker thread.
         If bUpdate Then
            lvDevice.EndUpdate()
            lblReplaceMsg.Visible = bReplacePending
         End If
      End Try
   End Function

   ''' <summary>
   ''' Prompts once for a new password when any item ended with FailedPasswd, passing the number of
   ''' such items. When a password is given, those items go back to None so the next round retries
   ''' them. A False return ends the programming rounds.
   ''' </summary>
   Private Function GetNewPassword() As Boolean
      Dim bGotPasswd As Boolean = False
      Dim iFails As Integer
      Dim objItem As clsProgramItem
      Try
         If m_ProgDevices IsNot Nothing Then
            If m_ProgDevices.Count > 0 Then
               '*** Count the number of devices to get the password for ***
               For Each objItem In m_ProgDevices
                  If objItem.Result = PROGRESULTS.FailedPasswd Then
                     iFails += 1
                  End If
               Next objItem
               If (iFails > 0) Then
                  '*** If any failures, test if we should get a new password ***
                  bGotPasswd = PASS_TRACK.ShowPasswordForm(False, False, iFails, False, Me)
                  '*** Set failed items to be processed again if OK to retry ***
                  If bGotPasswd Then
                     For Each objItem In m_ProgDevices
                        If objItem.Result = PROGRESULTS.FailedPasswd Then
                           objItem.Result = PROGRESULTS.None
                        End If
                     Next objItem
                  End If
               End If
            End If
         End If
         Return bGotPasswd
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bGotPasswd
      End Try
   End Function

   ''' <summary>
   ''' Reads KEY=file lines from the extracted TOC into FirmwareFiles. Keys are trimmed and
   ''' upper-cased, and values become full paths under FirmwareDir. For example, "coldfire =
   ''' image.bin" gives COLDFIRE mapped to FirmwareDir\image.bin. FirmwareFiles is always a new
   ''' dictionary, which may be empty.
   ''' </summary>
   Private Function GetFileTagsFromTOC(ByVal FirmwareDir As String, ByRef FirmwareFiles As Generic.Dictionary(Of String, String)) As Boolean
      Dim sTocPath, sLine, sKey, sValue As String
      Dim sItems() As String
      Dim objFile As IO.StreamReader = Nothing
      Try
         GetFileTagsFromTOC = True
         FirmwareFiles = New Generic.Dictionary(Of String, String)
         '*** Create the table of contents path ***
         sTocPath = IO.Path.Combine(FirmwareDir, TOC_FILE)
         If IO.File.Exists(sTocPath) = False Then
            GetFileTagsFromTOC = False
         Else
            objFile = IO.File.OpenText(sTocPath)
            '*** Read in the table of contents file ***
            While (objFile.Peek <> -1)
               sLine = objFile.ReadLine()
               If sLine.Length > 0 Then
                  sKey = ""
                  sValue = ""
                  '*** Process the current line by splitting the key and value pairs ***
                  sItems = Split(sLine, "=")
                  '*** Proceed only if the initial split generates exactly 2 pairs ***
                  If sItems.Length = 2 Then
                     ' Only lines with exactly one "=" get here. A line such as "a=b=c", or a line
                     ' with no "=", is skipped without error.
                     sKey = UCase(Trim(sItems(0)))
                     sValue = Trim(sItems(1))
                     If (Len(sKey) > 0) And (Len(sValue) > 0) Then
                        ' A repeated key makes the result False. Reading still continues, and the
                        ' first value for that key is kept.
                        If FirmwareFiles.ContainsKey(sKey) Then
                           '*** Flag an error for a duplicate entry ***
                           GetFileTagsFromTOC = False
                        Else
                           '*** Change the value to a full path if possible ***
                           sValue = IO.Path.Combine(FirmwareDir, sValue)
                           ' An entry that names a file outside FirmwareDir, or a file that was
                           ' not extracted, is dropped silently. If every entry is dropped, the
                           ' caller gets an empty dictionary and reports FailedTOCInvalid.
                           If IsPathInsideDir(FirmwareDir, sValue) AndAlso IO.File.Exists(sValue) Then
                              '*** Add the key and path value pair ***
                              FirmwareFiles.Add(sKey, sValue)
                           End If
                        End If
                     End If
                  End If
               End If
            End While
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      Finally
         If objFile IsNot Nothing Then
            objFile.Close()
            objFile.Dispose()
         End If
      End Try
   End Function

   Private Function GetResultString(ByVal Result As PROGRESULTS, ByVal ProgParams As clsProgParams) As String
      Dim sStatus As String = ""
      Try
         If (ProgParams Is Nothing) Then ProgParams = New clsProgParams
         Select Case Result
            Case PROGRESULTS.Successful
               sStatus = "Successful"
               ' The MAC learned during the transfer is shown only in IP mode, where the row key
               ' is the address.
               If (m_ProgMode = ModeIPAddr) AndAlso (Len(ProgParams.ProgMac) > 0) Then
                  sStatus = sStatus & " - ( " & ProgParams.ProgMac & " )"
               End If
            Case PROGRESULTS.FailedPasswd
               sStatus = "Invalid Password"
            Case PROGRESULTS.FailedFTP
               sStatus = "Failed - File Transfer Error"
            Case PROGRESULTS.FailedCommands
               ' If the device had already changed state before its commands failed, the outcome
               ' is reported as unknown.
               If (ProgParams.ProgProcessed = True) Then
                  sStatus = "Failed - Status Unknown"
               Else
                  sStatus = "Failed - Programming Error"
               End If
            Case PROGRESULTS.FailedFileError
               sStatus = "Failed - Missing File"
            Case PROGRESULTS.FailedCacheError
               sStatus = "Failed - File Cache Error"
            Case PROGRESULTS.FailedCopyError
               sStatus = "Failed - Copy Error"
            Case PROGRESULTS.FailedExtract
               sStatus = "Failed - Extraction Error"
            Case PROGRESULTS.FailedTOCDetection
               sStatus = "Failed - TOC Detection Error"
            Case PROGRESULTS.FailedTOCRead
               sStatus = "Failed - TOC Read Error"
            Case PROGRESULTS.FailedTOCInvalid
               sStatus = "Failed - TOC Data Invalid"
            Case PROGRESULTS.FailedBadTag
               If (Len(ProgParams.BadTagValue) > 0) Then
                  sStatus = "Failed - " & DeviceInfo.TranslatePlatform(ProgParams.BadTagValue) & " File Required"
               Else
                  sStatus = "Failed - Invalid Firmware"
               End If
            Case PROGRESULTS.FailedToolError
               sStatus = "Failed - Tool Error"
            Case PROGRESULTS.FailedSecurity
               sStatus = "Failed - Secure Communications Error"
            Case PROGRESULTS.Aborted
               sStatus = "Aborted"
            Case PROGRESULTS.FailedScript
               sStatus = "Failed - Invalid Script"
            Case Else
               sStatus = "Failed"
         End Select
         Return sStatus
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return "Result Code = " & CStr(CInt(Result))
      End Try
   End Function

   Private Delegate Function GetStatusBarMsgDelegate() As String
   Private Function GetStatusBarMsg() As String
      '-----------------------------------------------------------------------------------
      ' This function allows getting a string from the status bar
      ' in a thread safe way.
      '-----------------------------------------------------------------------------------
      Dim sMsgText As String = ""
      Try
         If (StatusStrip1.InvokeRequired) Then
            ' This uses Invoke, which waits for the UI thread. It can return while the form is
            ' closing only because the close handler pumps messages during that wait.
            sMsgText = CStr(StatusStrip1.Invoke(New GetStatusBarMsgDelegate(AddressOf GetStatusBarMsg)))
         Else
            sMsgText = StatusLabelMsg.Text
         End If
         Return sMsgText
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return ""
      End Try
   End Function

   ''' <summary>
   ''' Builds m_ProgDevices from the pending rows and starts ProgramFirmware on a thread-pool
   ''' thread, and ProgrammingComplete runs when that thread ends. Returns True only when the
   ''' background run actually started. AskConfirm is False when called from Close, where the user
   ''' has already chosen to program.
   ''' </summary>
   Private Function InitializeProgramming(ByVal AskConfirm As Boolean) As Boolean
      Dim iRes As Integer
      Dim bData As Boolean
      Dim bAddItem As Boolean
      Dim bFlagVal As Boolean
      Dim bAnyChanged As Boolean
      Dim bAsync As Boolean = False
      Dim asyncProg As IAsyncResult = Nothing
      Dim sKey As String
      Dim liBox As dbBox = Nothing
      Dim objProg As clsProgramItem = Nothing
      Dim lvItem As ListViewItem = Nothing
      Try
         '*** Initializes or allows re-initialization of processing ***
         If (m_AreWorking = False) And (m_FormClosing = False) Then
            '*** Reset Work Message ***
            UpdateStatusBarMsg("", WORK_COLOR, True)
            '*** Get the current devices to program ***
            If m_ProgDevices Is Nothing Then
               m_ProgDevices = New Generic.List(Of clsProgramItem)
            Else
               m_ProgDevices.Clear()
            End If
            m_ResetMacs.Clear()
            '*** Wait for each device reset only in device mode ***
            If (m_ProgMode = ModeDevice) Then
               ' The per-device reset dialog is used only in device mode. IP mode always uses the
               ' timed reset display.
               m_WaitByItem = GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET)
            Else
               m_WaitByItem = False
            End If
            bFlagVal = chkKeepAlive.Checked
            bData = GetBoolFromReg(REG_KEY_FIRM_KEEP_ALIVE, REG_DEF_FIRM_KEEP_ALIVE)
            '*** Process each program item for processing ***
            For Each lvItem In lvProgram.Items
               ' Rows whose Tag is True were programmed earlier and are skipped.
               If CBool(Not lvItem.Tag) Then
                  '*** Add the uncompleted items to the processing list ***
                  bAddItem = True
                  '*** Prepare the device item program record ***
                  sKey = lvItem.Name
                  UpdateItemStatus(sKey, "", WORK_COLOR)
                  objProg = New clsProgramItem
                  objProg.ItemKey = sKey
                  objProg.IAsync = Nothing
                  objProg.Result = PROGRESULTS.None
                  objProg.FilePath = lvItem.SubItems(ProgColFullPath).Text
                  objProg.UseKeepAlive = bFlagVal
                  objProg.CheckByScan = False
                  objProg.IsDataUpdate = False
                  objProg.DataDir = ""
                  objProg.FirmwareDir = ""
                  '*** Fill additional device item data from data collections ***
                  If (m_ProgMode = ModeDevice) Then
                     objProg.MacNum = sKey
                     ' A device-mode row with no box record is reported as an error and left out,
                     ' so no device is programmed without its record.
                     If m_BoxRecs.ContainsKey(sKey) = False Then
                        bAddItem = False
                        '*** Should NOT happen ***
                        UpdateItemStatus(sKey, "Failed:  Data Access Error", FAIL_COLOR)
                     Else
                        liBox = m_BoxRecs(sKey)
                        objProg.IPAddr = liBox.IPAddr
                        objProg.DevType = liBox.DevType
                        objProg.PlatformTag = liBox.PlatformTag
                        If liBox.WasReplaced = True Then
                           objProg.VersObj = liBox.GetReplaceVersion()
                        Else
                           objProg.VersObj = liBox.GetVersion()
                        End If
                        '*** Check if the replacement processing should be verified by a scan later ***
                        If (liBox.WasReplaced = True) AndAlso (liBox.ScanState = ScanStates.StateLoaded) AndAlso (liBox.WasVerified = False) Then
                           ' A scan before programming is needed only for a replaced device still
                           ' in StateLoaded that is not yet verified. That scan may change the
                           ' device's address, version and platform tag.
                           objProg.CheckByScan = True
                        End If
                     End If
                  Else
                     objProg.MacNum = ""
                     objProg.IPAddr = lvItem.SubItems(ProgColAddr).Text
                     ' IP-mode rows carry the device type as text in the hidden column
                     ' ProgColTypeVal. They have no MAC and no stored version, so the default
                     ' version is used.
                     objProg.DevType = CInt(Val(lvItem.SubItems(ProgColTypeVal).Text))
                     objProg.PlatformTag = ""
                     objProg.VersObj = VersFuncs.DefaultVersion()
                  End If
                  '*** Add the item to be processed ***
                  If bAddItem = True Then
                     m_ProgDevices.Add(objProg)
                  End If
               End If
            Next lvItem
            '*** If there are no devices to program exit now ***
            If m_ProgDevices.Count = 0 Then
               SetProgramState()
               MsgBox("There are no devices with pending upgrades in the Programming List.", MsgBoxStyle.Exclamation, "Devices Required")
            Else
               If AskConfirm Then
                  iRes = CInt(MsgBox("You are about to program the firmware in the selected devices." & _
                                     "  This action should be performed with extreme caution." & vbNewLine & vbNewLine &
                                     "THIS COULD TAKE UP TO " & CType(15, String) & " MINUTES ON EACH DEVICE AND " &
                                     "POWER SHOULD NOT BE INTERRUPTED DURING THIS TIME." & vbNewLine & vbNewLine &
                                     "Do you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2,
                                     "Warning"))
               Else
                  iRes = CInt(MsgBoxResult.Yes)
               End If
               If (iRes = CInt(MsgBoxResult.Yes)) Then
                  Try
                     ' SetEnvironmentWorking sets m_AreWorking and disables the inputs before the
                     ' worker starts, so no handler can change the lists while the run is in
                     ' progress.
                     SetEnvironmentWorking()
                     AttemptAutoBackup(True)
                     '*** Save the Keep Alives state if changed ***
                     If bFlagVal <> bData Then
                        SaveBoolToReg(REG_KEY_FIRM_KEEP_ALIVE, bFlagVal)
                     End If
                     '*** Perform the operation in a background thread ***
                     m_Deleg = New ProgramFirmwareDelegate(AddressOf ProgramFirmware)
                     ' bAnyChanged is only a placeholder here. ProgrammingComplete reads the value
                     ' set by ProgramFirmware back through EndInvoke.
                     asyncProg = m_Deleg.BeginInvoke(bAnyChanged, New AsyncCallback(AddressOf ProgrammingComplete), Nothing)
                  Catch ex As Exception
                     Trace.WriteLine(ex.ToString)
                  End Try
                  '*** Exit with error condition if not executing ***
                  If asyncProg Is Nothing Then
                     ' A call that did not start leaves asyncProg as Nothing. The form is then put
                     ' back to normal so it is not left locked.
                     UpdateStatusBarMsg("Programming Failed:  Error Starting Programming", FAIL_COLOR, True)
                     SetEnvironmentNormal()
                  Else
                     bAsync = True
                  End If
               End If
            End If
         End If
         Return bAsync
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bAsync
      End Try
   End Function

   ''' <summary>
   ''' Rebuilds m_BoxRecs and the secure tracker together, using only devices that can be programmed
   ''' now. The type and state must allow firmware. The box must be a pending replacement in
   ''' StateLoaded, or be verified. It must not have been programmed in this session. When
   ''' AllowedMacs is non-empty, the MAC must be listed there; a Nothing or empty AllowedMacs places
   ''' no restriction.
   ''' </summary>
   Private Function LoadDevices() As Boolean
      Dim bSuccess As Boolean
      Dim iRow As Integer
      Dim sMac As String
      Dim iDevType As Integer
      Dim iState As Integer
      Dim bReplace As Boolean
      Dim bVerifyReg As Boolean
      Dim bAddIt As Boolean
      Dim alBoxRecs As Generic.List(Of dbBox) = Nothing
      Dim bcConditions As DataSupport.BoxConditions

      Try
         bSuccess = True
         '*** Reset all current records ***
         If (m_BoxRecs Is Nothing) Then
            m_BoxRecs = New Generic.Dictionary(Of String, dbBox)
         Else
            m_BoxRecs.Clear()
         End If
         '*** Clear the security collection ***
         m_SecureTracker.ClearItems()
         '*** Get all the updatable boxtable items from the database ***
         bcConditions = New DataSupport.BoxConditions()
         bcConditions.ExcludeSample = True
         bcConditions.StateCondition = DeviceEnums.StateConditionTypes.StateForFirmware
         '*** Load and filter the devices if the load succeeds ***
         If Not dbAccess.Boxes_GetAll(alBoxRecs, bcConditions) Then
            bSuccess = False
         Else
            If (alBoxRecs.Count > 0) Then
               For iRow = 0 To alBoxRecs.Count - 1 Step 1
                  bAddIt = False
                  sMac = alBoxRecs(iRow).MacNum
                  iDevType = alBoxRecs(iRow).DevType
                  iState = alBoxRecs(iRow).ScanState
                  bReplace = alBoxRecs(iRow).WasReplaced
                  bVerifyReg = alBoxRecs(iRow).WasVerified
                  '*** Only devices that allow firmware programming in their current state ***
                  If DEVINFO.Item(iDevType).AllowProgramFirmware AndAlso DeviceInfo.StateAllowsFirmware(alBoxRecs(iRow).ScanState) Then
                     '*** If REGISTERED or Pending Replacement ok to program firmware ***
                     If (bReplace And iState = ScanStates.StateLoaded) Then
                        bAddIt = True
                     ElseIf bVerifyReg Then
                        bAddIt = True
                     End If
                     '*** Check for currently programmed state ***
                     If bAddIt AndAlso (m_ProgrammedMacs IsNot Nothing) Then
                        If m_ProgrammedMacs.Contains(sMac) Then
                           bAddIt = False
                        End If
                     End If
                     '*** Check on that the item MAC is in the allowed list for a controlled restriction ***
                     If bAddIt AndAlso (m_AllowedMacs IsNot Nothing) Then
                        If (m_AllowedMacs.Count > 0) Then
                           If Not m_AllowedMacs.Contains(sMac) Then bAddIt = False
                        End If
                     End If
                     '*** Add the filtered item to the devices list ***
                     If bAddIt Then
                        '*** Add the device to the secure communications tracker ***
                        m_SecureTracker.AddItem(alBoxRecs(iRow))
                        '*** Add to the memory records ***
                        m_BoxRecs.Add(sMac, alBoxRecs(iRow))
                     End If
                  End If
               Next iRow
            End If
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   Private Function LoadDeviceTypes() As Boolean
      '------------------------------------------------------------------------
      'This module loads the device type combo-box control with the allowed
      'device types from the supported DeviceType array.
      '------------------------------------------------------------------------
      Dim bResult As Boolean
      Dim bAddIt As Boolean
      Dim iDevType As Integer
      Dim idx As Integer
      Dim alDevTypes As Generic.List(Of dbDevType) = Nothing
      Try
         bResult = False
         cboDevType.Items.Clear()
         If dbAccess.DevTypes_GetAll(alDevTypes) Then
            If alDevTypes.Count > 0 Then
               For idx = 0 To (alDevTypes.Count - 1) Step 1
                  bAddIt = True
                  iDevType = alDevTypes(idx).DevType
                  '*** Do not show devices that are not visible or allowed ***
                  If Not DEVINFO.Item(iDevType).DeviceVisible Then bAddIt = False
                  If Not DEVINFO.Item(iDevType).AllowProgramFirmware Then bAddIt = False
                  '*** Do not show devices that cannot be added via IP address ***
                  If (DEVINFO.Item(iDevType).ShowOnly = True) Then bAddIt = False
                  If bAddIt = True Then
                     cboDevType.Items.Add(alDevTypes(idx))
                  End If
               Next idx
               cboDevType.SelectedIndex = 0
            End If
            bResult = True
         End If
         Return bResult
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bResult
      End Try
   End Function

   ''' <summary>
   ''' The data folder is keyed by MAC in device mode and by IP address in IP mode, and an empty key
   ''' makes the call fail. The firmware subfolder is emptied and created again so files from an
   ''' earlier run cannot mix in.
   ''' </summary>
   Private Function PrepareDataDirForItem(ByRef progItem As clsProgramItem) As Boolean
      Dim bSuccess As Boolean
      Dim sFirmDir, sDataDir As String
      Try
         bSuccess = True
         sDataDir = ""
         '*** Use the correct data path for the current object ***
         Select Case m_ProgMode
            Case ModeDevice
               If Len(progItem.MacNum) > 0 Then
                  sDataDir = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, progItem.MacNum)
               End If
            Case ModeIPAddr
               If Len(progItem.IPAddr) > 0 Then
                  sDataDir = DataFiles.CreateIPDataDir(VoipShared.PATH_DATA, progItem.IPAddr)
               End If
         End Select
         '*** Clear the previous firmware directory, if there ever was one ***
         If Len(sDataDir) = 0 Then
            bSuccess = False
         Else
            progItem.DataDir = sDataDir
            sFirmDir = IO.Path.Combine(sDataDir, "firmware")
            ' If the old folder cannot be removed, the item fails instead of reusing that folder.
            If Not RemoveFirmwareDir(sFirmDir) Then
               bSuccess = False
            Else
               '*** Create the new folder ***
               IO.Directory.CreateDirectory(sFirmDir)
               If (IO.Directory.Exists(sFirmDir)) Then
                  progItem.FirmwareDir = sFirmDir
               Else
                  bSuccess = False
               End If
            End If
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Stages the firmware for one device in that device's own firmware folder. Without a TOC, the
   ''' single file is copied and tagged DATA_UPDATE or COLDFIRE. With a TOC, the archive is
   ''' extracted and its tags are read. Any result other than Successful, including one left by an
   ''' exception, removes the folder in Finally.
   ''' </summary>
   Private Function PrepareFirmwareForItem(ByRef progItem As clsProgramItem) As PROGRESULTS
      Dim HasTOC As Boolean = False
      Dim IsDataUpdate As Boolean = False
      Dim sFilePath As String
      Dim sStorageDir As String
      Dim psResult As PROGRESULTS
      Try
         psResult = PROGRESULTS.FailedGeneral
         '*** If the file selected does not exist, don't proceed ***
         If IO.File.Exists(progItem.FilePath) = False Then
            psResult = PROGRESULTS.FailedFileError
         Else
            If PrepareDataDirForItem(progItem) = False Then
               psResult = PROGRESULTS.FailedCacheError
            Else
               '*** Get the storage directory sub folder if defined ***
               If DEVINFO.IsValidDevice(progItem.DevType) Then
                  sStorageDir = DEVINFO.Item(progItem.DevType).CommSettings.StorageDir
               Else
                  sStorageDir = String.Empty
               End If
               '*** Check the file contents, and if there is no TOC, copy the file ***
               If CheckFileContents(progItem.FilePath, sStorageDir, HasTOC, IsDataUpdate) = False Then
                  psResult = PROGRESULTS.FailedTOCDetection
               ElseIf HasTOC = False Then
                  '*** Copy the initial file to the folder ***
                  sFilePath = CopyFileToCache(progItem.FilePath, progItem.FirmwareDir)
                  If Len(sFilePath) = 0 Then
                     '*** Exit to fail ***
                     psResult = PROGRESULTS.FailedCopyError
                  Else
                     '*** Create the manual TOC line for the file ***
                     progItem.FirmwareFiles = New Generic.Dictionary(Of String, String)
                     If IsDataUpdate Then
                        ' DATA_UPDATE also sets IsDataUpdate, which ProgramDevice passes to the
                        ' transfer.
                        progItem.FirmwareFiles.Add(UCase("DATA_UPDATE"), sFilePath)
                        progItem.IsDataUpdate = True
                     Else
                        progItem.FirmwareFiles.Add(UCase("COLDFIRE"), sFilePath)
                     End If
                     psResult = PROGRESULTS.Successful
                  End If
               ElseIf Not ExtractFileToCache(progItem.FilePath, progItem.FirmwareDir) Then
                  '*** Extract the archive to the folder since a TOC detected ***
                  psResult = PROGRESULTS.FailedExtract
               Else
                  '*** Read the file tags from the extracted TOC ***
                  If Not GetFileTagsFromTOC(progItem.FirmwareDir, progItem.FirmwareFiles) Then
                     psResult = PROGRESULTS.FailedTOCRead
                  ElseIf progItem.FirmwareFiles Is Nothing Then
                     psResult = PROGRESULTS.FailedTOCInvalid
                  ElseIf (progItem.FirmwareFiles.Count = 0) Then
                     psResult = PROGRESULTS.FailedTOCInvalid
                  Else
                     '*** Set a successful return code ***
                     psResult = PROGRESULTS.Successful
                  End If
               End If
            End If
         End If
         Return psResult
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return psResult
      Finally
         '*** Remove the directory and the files contained on failure ***
         If psResult <> PROGRESULTS.Successful Then
            RemoveFirmwareDir(progItem.FirmwareDir)
         End If
      End Try
   End Function

   Private Delegate Function ProgramDeviceDelegate(ByVal progItem As clsProgramItem, ByRef ProgParams As clsProgParams) As PROGRESULTS
   ''' <summary>
   ''' Programs one device on a thread-pool thread started by ProgramFirmware. It first transfers
   ''' the files, then runs the upgrade through a command shell. The order of the result codes
   ''' matters to the caller: FailedPasswd items may be retried with a new password, FailedSecurity
   ''' items with an unsecured connection, and any other failure is final for the run.
   ''' </summary>
   Private Function ProgramDevice(ByVal progItem As clsProgramItem, ByRef ProgParams As clsProgParams) As PROGRESULTS
      Dim sMacNum, sIPAddr, sDoneFile, sBoxPlat, sTempDir As String
      Dim iDevType As Integer
      Dim dbVersObj As Version
      Dim psResult As PROGRESULTS = PROGRESULTS.FailedGeneral
      Dim objParams As DeviceParams
      Dim objFTPRes As FTPResult
      Dim objCmdRes As VoipShell.ShellResult
      Dim objSecParams As VoipShell.SecureParams
      Dim objShellOps As VoipShell.ShellSettings
      Dim objFRP As FirmResultParams
      Dim bChanged As Boolean = False
      Dim bResetSent As Boolean = False
      Dim bExtDelays As Boolean
      Dim bAlwaysSecure As Boolean
      Dim alPlatProcessed As Generic.List(Of String) = Nothing
      Dim ftpBox As clsBoxFTP
      Dim oShell As VoipShell.CommandShell
      Dim dbFact As dbFactory = Nothing
      Dim alPasswd As Generic.List(Of clsPasswdItem) = Nothing
      Try
         ' A new object replaces whatever the caller passed in. The caller gets it back only
         ' through EndInvoke, because the delegate passes it ByRef.
         ProgParams = New clsProgParams
         objFRP = New FirmResultParams
         '*** Get the item parameters to use ***
         sMacNum = progItem.MacNum
         sIPAddr = progItem.IPAddr
         iDevType = progItem.DevType
         dbVersObj = progItem.VersObj
         sBoxPlat = progItem.PlatformTag
         bAlwaysSecure = DEVINFO.Item(iDevType).AlwaysSecureComm(sBoxPlat)
         '*** Check out the device SSH security options ***
         objSecParams = m_SecureTracker.GetSecureParams(sMacNum, bAlwaysSecure)
         '*** Initialize the Device Parameters object ***
         objParams = New DeviceParams(sMacNum, sIPAddr, iDevType, dbVersObj)
         '*** Log the programming process to the log file in the data folder ***
         sDoneFile = IO.Path.Combine(progItem.DataDir, "firmware.log")
         alPasswd = PASS_TRACK.GetPasswdsAsItems(DEVINFO.Item(iDevType).CommSettings.Passwd)
         ftpBox = New clsBoxFTP(m_ShellOps)
         ftpBox.SetLogFile(sDoneFile, False)
         '*** Transfer the firmware files to the device ***
         ftpBox.Initialize(objParams, objSecParams, m_NetOps, alPasswd, m_Token.Token, m_LocalIP)
         ' The transfer was initialized with m_Token.Token, the same token that Stop cancels, and
         ' the shell below receives it too.
         objFTPRes = ftpBox.WriteFirmwareFileToBox(progItem.FirmwareFiles, progItem.IsDataUpdate,
                                                   sBoxPlat, progItem.DataDir, objFRP, dbFact)
         '*** Set the success value and increment the item tracker ***
         m_SecureTracker.SetItemResult(sMacNum, objFTPRes)
         If Not objFTPRes.Success Then
            '*** Set failure error for the item ***
            If objFTPRes.RequestUnsecure Then
               ' RequestUnsecure is tested before BadPasswd. A transfer that reports both is
               ' therefore handled as a security failure and offered the unsecured retry, not a
               ' password prompt.
               psResult = PROGRESULTS.FailedSecurity
            ElseIf (objFTPRes.BadPasswd = True) Then
               psResult = PROGRESULTS.FailedPasswd
            ElseIf objFRP.HasBadTag Then
               '*** Set the bad platform tag error condition and value ***
               psResult = PROGRESULTS.FailedBadTag
               ProgParams.BadTagValue = objFRP.BadTagValue
            ElseIf objFRP.HasBadScript Then
               '*** Set the bad script error condition ***
               psResult = PROGRESULTS.FailedScript
            Else
               psResult = PROGRESULTS.FailedFTP
            End If
         Else
            '*** Grab the working mac address identified in the FTP process ***
            If (dbFact IsNot Nothing) Then
               ProgParams.ProgMac = dbFact.MacNum
            End If
            '*** Set the latest used password if successful ***
            If (objFTPRes.BadPasswd = False) Then
               PASS_TRACK.SetPasswdUsed(objFTPRes.PasswdWasDefault, objFTPRes.PasswdUsed)
            End If
            '*** Re-capture the current secure parameters, the connection may have flipped ***
            '*** during the FTP process and must stay in sync with the device state. ***
            bAlwaysSecure = DEVINFO.Item(iDevType).AlwaysSecureComm(sBoxPlat)
            ' This second read follows SetItemResult for the transfer, so it reflects any change
            ' in the connection type that happened during the transfer.
            objSecParams = m_SecureTracker.GetSecureParams(sMacNum, bAlwaysSecure)
            '*** Allow an automatic connection flip only for items without a MAC address ***
            If String.IsNullOrWhiteSpace(sMacNum) Then
               ' For items without a MAC, the connection type that the transfer switched to is
               ' applied directly to the parameters here. A device that is always secure is never
               ' switched to unsecured.
               If (objSecParams.UseSecure = True) Then
                  '*** Disallow a shift back to INSecure connection IF the box is always secure ***
                  If (objFTPRes.AutoUnsecured) And (bAlwaysSecure = False) Then
                     '*** Auto-switch into a successful INsecure connection if allowed ***
                     objSecParams.UseSecure = False
                     objSecParams.CheckNormal = False
                     objSecParams.CheckSecure = True
                  End If
               Else
                  If (objFTPRes.AutoSecured) Then
                     '*** Auto-switch into a successful Secure connection if allowed ***
                     objSecParams.UseSecure = True
                     objSecParams.CheckNormal = True
                     objSecParams.CheckSecure = False
                  End If
               End If
            End If
            '*** Initialize the CommandShell parameters from the object settings ***
            objShellOps = New VoipShell.ShellSettings(m_ShellOps)
            InitFromComm(objShellOps, DEVINFO.Item(iDevType).CommSettings)
            '*** Set the destination IP address for the shell object ***
            objShellOps.IPAddr = sIPAddr
            '*** Set the token for the shell object ***
            objShellOps.Token = m_Token.Token
            '*** Set the security parameters for the shell object ***
            objShellOps.SecurityParams = objSecParams
            '*** Set the local IP address for the shell object ***
            objShellOps.LocalIP = m_LocalIP
            '*** Set up the secure connection time out parameters ***
            objShellOps.SetSecureTimeoutFromSecs(m_NetOps.SSHConnectSeconds)
            '*** Set the valid password list for normal script processing compare ***
            objShellOps.PasswdList = New Generic.List(Of String)()
            ' The shell is given only the password that worked for the transfer.
            objShellOps.PasswdList.Add(objFTPRes.PasswdUsed)
            '*** Save the temporary directory path for later usage ***
            sTempDir = DEVINFO.Item(iDevType).CommSettings.TempDir
            '*** Store whether the device is an extended delay device ***
            bExtDelays = DEVINFO.Item(iDevType).FirmExtDelays
            '*** Adjust the keep alives setting as needed ***
            If progItem.UseKeepAlive Then
               objShellOps.EnableKeepAlive()
            End If
            '*** Set the platform tag from the tool lookup first ***
            objShellOps.PlatformTag = sBoxPlat
            '*** Default to a read value if one is present ***
            If Not ((dbFact Is Nothing) OrElse String.IsNullOrWhiteSpace(dbFact.PlatformTag)) Then
               ' A platform tag read from the device during the transfer overrides the stored tag.
               objShellOps.PlatformTag = dbFact.PlatformTag
            End If
            '*** Add a delay prior to programming for extended delay devices ***
            If (bExtDelays) Then
               ' Extended-delay devices wait ExtDelayTime, 5000 ms, on this worker thread before
               ' the shell starts. The same flag is also passed to the shell.
               Threading.Thread.Sleep(ExtDelayTime)
            End If
            '*** Push the firmware update to the box ***
            alPlatProcessed = VoipDeviceInfo.DeviceInfo.GetNextGenPlatforms(True)
            oShell = New VoipShell.CommandShell(alPlatProcessed)
            oShell.SetLogFile(sDoneFile, True)
            objCmdRes = oShell.ProgramFirmware(objShellOps, sTempDir, objFRP.RemoteFile,
                                               objFRP.UpgradeScript, bExtDelays, bChanged, bResetSent
                                               )
            '*** Set the changed state flag ***
            ProgParams.ProgProcessed = bChanged
            ' bChanged means the device state changed during programming. The caller treats such a
            ' device as programmed even when the shell reports a failure.
            ProgParams.ResetSent = bResetSent
            '*** Set the result error based on the success ***
            If objCmdRes.Success Then
               psResult = PROGRESULTS.Successful
            ElseIf objCmdRes.RequestUnsecure Then
               psResult = PROGRESULTS.FailedSecurity
            Else
               psResult = PROGRESULTS.FailedCommands
            End If
            '*** Set the success value and increment the item tracker ***
            m_SecureTracker.SetItemResult(sMacNum, objCmdRes)
            oShell.Dispose()
         End If
         ftpBox.Dispose()
         Return psResult
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         If oShell IsNot Nothing Then oShell.Dispose()
         If ftpBox IsNot Nothing Then ftpBox.Dispose()
         Return psResult
      End Try
   End Function

   Private Delegate Function ProgramFirmwareDelegate(ByRef AnyChanged As Boolean) As Boolean
   Private Function ProgramFirmware(ByRef AnyChanged As Boolean) As Boolean
      Dim bAnyError As Boolean
      Dim bChanged As Boolean
      Dim iRun As Integer
      Dim sStatus, sItemKey, sMacKey, sBoxMac, sNewIP As String
      Dim sBank As String = ""
      Dim sOldStart As String = ""
      Dim iMaxItems As Integer
      Dim bRunning As Boolean
      Dim sNewPlat As String
      Dim sNewStart As String
      Dim bFinished As Boolean
      Dim bProceed As Boolean
      Dim bRetried As Boolean
      Dim IAsyncRes As IAsyncResult
      Dim dbVersNew As Version
      Dim dbVersTool As Version
      Dim ppParms As clsProgParams
      Dim ppItem As clsProgramItem
      Dim ppProgram As ProgramDeviceDelegate
      Dim evResult As PROGRESULTS
      Dim alKeys As Generic.List(Of String) = Nothing
      Dim hsRetryMacs As Generic.HashSet(Of String)
      Dim alProgramItems As Generic.List(Of clsProgramItem)
      Dim hsScanMacs As Generic.HashSet(Of String) = Nothing
      Dim dbAllBoxes As Generic.Dictionary(Of String, dbBox) = Nothing
      Try
         bAnyError = False       ' No errors known at start
         bFinished = False
         AnyChanged = False
         bRetried = False
         hsRetryMacs = New Generic.HashSet(Of String)
         alProgramItems = New Generic.List(Of clsProgramItem)
         '*** Initialize the password collection code ***
         PASS_TRACK.StartPasswordPrompts()
         '*** Clear the last programming macs array ***
         m_SecureTracker.ClearMacsForApproval()
         '*** Get the local machine IP address to save for later usage ***
         m_LocalIP = clsNetInterface.GetLocalIPAddress()
         '*** Clear the devices that are about to be reset ***
         m_ResetMacs.Clear()

         '*** Loop through the respective items in the program item collection ***
         If m_ProgDevices.Count > 0 Then
            '*** Add the Programming work message ***
            UpdateStatusBarMsg("Preparing to program devices...", WORK_COLOR, False)
            hsScanMacs = New Generic.HashSet(Of String)
            '*** Device Mode Only ***
            If m_ProgMode = ModeDevice Then
               '*** Create a MAC collection from the devices that need a scan update ***
               For Each ppItem In m_ProgDevices
                  ' InitializeProgramming marks CheckByScan only on replaced devices that still
                  ' await verification. All other devices go straight to programming with their
                  ' stored address.
                  If (ppItem.CheckByScan) Then hsScanMacs.Add(ppItem.MacNum)
               Next ppItem
               '*** If a macs list, do the scan with verification ***
               If (hsScanMacs.Count > 0) Then
                  modARP.ClearARPTable()
                  dbAccess.EncryptCache_GetAllKeys(alKeys)
                  '*** Perform the scan of the devices defined in the list ***
                  myUDPComm = New clsUDPComm(alKeys)
                  '*** Add the notification handler ***
                  AddHandler myUDPComm.ScanStatusChanged, AddressOf UpdateScanStatus
                  myUDPComm.ScanForDevices(USE_SECURE_COMM, False, hsScanMacs, dbAllBoxes)
                  '*** Remove the notification handler ***
                  RemoveHandler myUDPComm.ScanStatusChanged, AddressOf UpdateScanStatus
                  myUDPComm.Dispose()
                  myUDPComm = Nothing
                  '*** Scan flag update ***
                  If (m_Token.IsCancellationRequested = False) And (dbAllBoxes IsNot Nothing) Then
                     '*** Only do the flag update if there are any devices in the list ***
                     If (dbAllBoxes.Count > 0) Then
                        '*** Encapsulate the update in a transaction to reduce file accesses ***
                        Try
                           ' Scan results are applied only when the scan was not stopped, and a
                           ' stopped scan leaves the stored address, version and platform values
                           ' unchanged. All record updates from the scan share one transaction,
                           ' and the commit in Finally runs even if an update throws partway
                           ' through.
                           dbAccess.Transaction_Begin(sBank)
                           '*** Update the current active IP and flag state for these records ***
                           For Each ppItem In m_ProgDevices
                              If ppItem.CheckByScan = True Then
                                 '*** Get the individual data record out of the collection ***
                                 sBoxMac = ppItem.MacNum
                                 If dbAllBoxes.ContainsKey(sBoxMac) Then
                                    With dbAllBoxes.Item(sBoxMac)
                                       sNewIP = .IPAddr
                                       sNewPlat = .PlatformTag
                                       sNewStart = .PlatformRev
                                       sOldStart = .StartupRev
                                       dbVersNew = .GetVersion()
                                       '*** Validate the tool version before accepting the device ***
                                       dbVersTool = .GetToolVersion()
                                       ' The scanned device reports a tool version that WhoAmIVers
                                       ' must meet. A device that fails this check gets
                                       ' FailedToolError, and because its Result is no longer
                                       ' None, run 1 skips it.
                                       If (VersFuncs.MeetsVersion(WhoAmIVers, dbVersTool, False) = False) Then
                                          '*** Set a tool version mismatch here ***
                                          ppItem.Result = PROGRESULTS.FailedToolError
                                          '*** Update the item status to mismatch failure ***
                                          sStatus = "Tool version " & dbVersTool.ToString & " or greater required"
                                          UpdateItemStatus(sBoxMac, sStatus, FAIL_COLOR)
                                       Else
                                          '*** Process IP Address upgrade ***
                                          If ppItem.IPAddr <> sNewIP Then
                                             ' The program item takes the scanned address before
                                             ' the database write, so the device is programmed at
                                             ' the scanned address even if the write fails.
                                             ppItem.IPAddr = sNewIP
                                             '*** Update the item in the database ***
                                             If dbAccess.Boxes_SetActiveIPAddr(sBoxMac, sNewIP) Then
                                                AnyChanged = True
                                                If (m_BoxRecs IsNot Nothing) Then
                                                   If (m_BoxRecs.ContainsKey(sBoxMac)) Then
                                                      m_BoxRecs(sBoxMac).IPAddr = sNewIP
                                                   End If
                                                End If
                                             End If
                                          End If
                                          '*** Process version and startup revision from the box object ***
                                          If (Not VersFuncs.VersionMatches(ppItem.VersObj, dbVersNew)) Then
                                             '*** Update the item in the database ***
                                             ppItem.VersObj = dbVersNew
                                             ' The scanned version becomes the replacement
                                             ' version, and the scanned device's StartupRev is
                                             ' stored as the replacement startup text.
                                             If dbAccess.Boxes_SetReplaceRev(sBoxMac, dbVersNew, sOldStart) Then
                                                AnyChanged = True
                                                If (m_BoxRecs IsNot Nothing) Then
                                                   If m_BoxRecs.ContainsKey(sBoxMac) Then
                                                      m_BoxRecs(sBoxMac).ReplaceMajor = dbVersNew.Major
                                                      m_BoxRecs(sBoxMac).ReplaceMinor = dbVersNew.Minor
                                                      m_BoxRecs(sBoxMac).ReplaceBuild = dbVersNew.Build
                                                      m_BoxRecs(sBoxMac).ReplaceStartup = sOldStart
                                                   End If
                                                End If
                                             End If
                                          End If
                                          '*** Process and store platform tag changes ***
                                          If StrComp(ppItem.PlatformTag, sNewPlat, CompareMethod.Text) <> 0 Then
                                             ' The platform revision is stored only together with
                                             ' a changed platform tag. An unchanged tag leaves the
                                             ' stored revision as it was.
                                             ppItem.PlatformTag = sNewPlat
                                             '*** Adjust the platform tag only if the box exists ***
                                             If (m_BoxRecs IsNot Nothing) Then
                                                If m_BoxRecs.ContainsKey(sBoxMac) Then
                                                   If (dbAccess.Boxes_SetPlatformTag(sBoxMac, sNewPlat)) Then
                                                      AnyChanged = True
                                                      m_BoxRecs(sBoxMac).PlatformTag = sNewPlat
                                                   End If
                                                   '*** Store the new platform revision from the box ***
                                                   If (dbAccess.Boxes_SetPlatformRev(sBoxMac, sNewStart)) Then
                                                      AnyChanged = True
                                                      m_BoxRecs(sBoxMac).PlatformRev = sNewStart
                                                   End If
                                                End If
                                             End If
                                          End If
                                       End If
                                    End With
                                 End If
                              End If
                           Next ppItem
                        Catch ex As Exception
                           Trace.WriteLine(ex.ToString)
                        Finally
                           dbAccess.Transaction_Commit(sBank)
                        End Try
                     End If
                  End If
               End If
            End If
            '*** Update status to programming work ***
            UpdateStatusBarMsg("Programming in progress.  Do not interrupt communications or power.",
                               WORK_COLOR, False)
            StartFlashTimer()
            '************************
            '** Loop through and attempt to run the items as async threads.
            '** The outermost loop repeats the run for items whose
            '** passwords were updated.
            '************************
            ppProgram = New ProgramDeviceDelegate(AddressOf ProgramDevice)
            ' Each pass of this loop is one programming round. The loop ends on cancel, on a
            ' stalled wait, or when GetNewPassword supplies no new password. Otherwise the items
            ' that GetNewPassword moved from FailedPasswd back to None are tried again in the next
            ' round.
            Do Until bFinished
               '*** Clear the collection of MACs allowed an unsecure retry ***
               hsRetryMacs.Clear()
               '*** The second run retries items approved for unsecure access ***
               For iRun = 1 To 2 Step 1
                  '*** Clear the list of threads being tracked ***
                  alProgramItems.Clear()
                  '*** Get the local IP again ***
                  m_LocalIP = clsNetInterface.GetLocalIPAddress()
                  '*** Start the threads and their respective processing ***
                  For Each ppItem In m_ProgDevices
                     bProceed = False
                     '*** Check if able to proceed with this item on this run ***
                     sMacKey = ppItem.MacNum
                     sItemKey = ppItem.ItemKey
                     ' Run 1 takes only items whose Result is still None. Run 2 takes only
                     ' FailedSecurity items whose MAC the user approved for an unsecured retry, so
                     ' items without a MAC never take part in run 2.
                     If iRun = 1 Then
                        If ppItem.Result = PROGRESULTS.None Then bProceed = True
                     Else
                        If ppItem.Result = PROGRESULTS.FailedSecurity Then
                           '*** Retry the failed MAC items approved for unsecure access ***
                           If (sMacKey.Length > 0) AndAlso hsRetryMacs.Contains(sMacKey) Then
                              bProceed = True
                           End If
                        End If
                     End If
                     '*** Proceed only for non-processed items ***
                     If bProceed Then
                        '*** If Cancel was pressed, then indicate not done ***
                        If m_Token.IsCancellationRequested = True Then
                           evResult = PROGRESULTS.Aborted
                           ppItem.Result = evResult
                           sStatus = GetResultString(evResult, Nothing)
                           UpdateItemStatus(sItemKey, sStatus, FAIL_COLOR)
                        Else
                           '*** Wait for a thread to finish if the maximum is reached ***
                           If alProgramItems.Count >= m_NetOps.MaxThreads Then
                              ' At most m_NetOps.MaxThreads devices are programmed at once. When
                              ' the limit is reached, one finished device is processed before the
                              ' next one starts.
                              WaitForAndProcessThread(ppProgram, alProgramItems, bChanged)
                              If bChanged Then AnyChanged = True
                           End If
                           '*** Check one last time if cancel was pushed ***
                           If m_Token.IsCancellationRequested = True Then
                              ' Cancellation is checked again because waiting for a free slot can
                              ' take minutes, and Stop may be pressed during that wait. Items not
                              ' yet started are marked Aborted, while devices already running are
                              ' allowed to finish.
                              evResult = PROGRESULTS.Aborted
                              ppItem.Result = evResult
                              sStatus = GetResultString(evResult, Nothing)
                              UpdateItemStatus(sItemKey, sStatus, FAIL_COLOR)
                           Else
                              IAsyncRes = Nothing
                              ppParms = New clsProgParams
                              sStatus = "Programming " & ppItem.IPAddr & "..."
                              '*** Add the firmware programming message for the item being processed ***
                              UpdateItemStatus(sItemKey, sStatus, WORK_COLOR)
                              '*** Prepare the firmware data to be pushed to the box ***
                              evResult = PrepareFirmwareForItem(ppItem)
                              ' Firmware is staged on this thread one item at a time, just before
                              ' that item's worker starts. When staging fails,
                              ' PrepareFirmwareForItem has already removed the item's firmware
                              ' folder.
                              If (evResult <> PROGRESULTS.Successful) Then
                                 '*** Set pertinent item result error ***
                                 ppItem.Result = evResult
                                 sStatus = GetResultString(evResult, Nothing)
                                 UpdateItemStatus(sItemKey, sStatus, FAIL_COLOR)
                              Else
                                 '*** Start the programming thread ***
                                 Try
                                    ' ppParms only fills the ByRef slot. ProgramDevice replaces
                                    ' it, and the real values come back through EndInvoke.
                                    IAsyncRes = ppProgram.BeginInvoke(ppItem, ppParms, Nothing, Nothing)
                                 Catch ex As Exception
                                    Trace.WriteLine(ex.ToString)
                                 End Try
                                 ' When the call did not start, no worker exists to clean up after
                                 ' it, so the staged folder is removed here. Otherwise
                                 ' WaitForAndProcessThread removes the folder after EndInvoke.
                                 If IAsyncRes Is Nothing Then
                                    evResult = PROGRESULTS.FailedToolError
                                    ppItem.Result = evResult
                                    sStatus = GetResultString(evResult, Nothing)
                                    UpdateItemStatus(sItemKey, sStatus, FAIL_COLOR)
                                    '*** Remove the unused firmware directory ***
                                    RemoveFirmwareDir(ppItem.FirmwareDir)
                                 Else
                                    '*** Save the running async result AND the Program item ***
                                    ppItem.IAsync = IAsyncRes
                                    alProgramItems.Add(ppItem)
                                    '*** A slight wait time before starting the next thread ***
                                    milliseconds(125)
                                 End If
                              End If
                           End If
                        End If
                     End If
                  Next ppItem
                  '*** Wait here until all threads have finished processing ***
                  Do While (alProgramItems.Count > 0)
                     '*** Capture the original count ***
                     iMaxItems = alProgramItems.Count
                     '*** Wait until one of the threads completes and process the result ***
                     WaitForAndProcessThread(ppProgram, alProgramItems, bChanged)
                     If bChanged Then AnyChanged = True
                     '*** If the number of items has not decremented, check for lockup ***
                     If (alProgramItems.Count > 0) AndAlso (alProgramItems.Count = iMaxItems) Then
                        ' The count did not drop, yet no call is still running, so the remaining
                        ' items cannot be processed. The round ends with them still in
                        ' alProgramItems. This also ends the run loop and the outer loop.
                        bRunning = False
                        For Each ppItem In alProgramItems
                           If Not ppItem.IAsync.IsCompleted Then
                              bRunning = True
                              Exit For
                           End If
                        Next ppItem
                        If bRunning = False Then
                           '*** Remaining threads are FINISHED but data is incorrect ***
                           bFinished = True
                           Exit Do
                        End If
                     End If
                  Loop
                  '*** Leave the run loop unless an unsecure retry is possible ***
                  If (iRun = 2) Or bFinished Or bRetried Or m_Token.IsCancellationRequested Or (alProgramItems.Count > 0) Then Exit For
                  ' Run 2 happens only after run 1 finished cleanly, with no cancel and no stalled
                  ' items. bRetried is set before the prompt, so the unsecured retry is offered at
                  ' most once per call of ProgramFirmware, even across password rounds.
                  bRetried = True
                  '*** Ask for the devices that may be retried unsecured ***
                  hsRetryMacs = m_SecureTracker.PromptForUnsecure()
                  If (hsRetryMacs.Count = 0) Then
                     Exit For
                  End If
               Next iRun
               '*** Remove unused passwords from the password collection ***
               PASS_TRACK.RemoveExtraPasswdNotUsed()
               ' Items still left in alProgramItems mean the wait stalled, so no further password
               ' round is started.
               If m_Token.IsCancellationRequested Or (alProgramItems.Count > 0) Then
                  bFinished = True
               ElseIf (bFinished = False) Then
                  If GetNewPassword() = False Then
                     bFinished = True
                  End If
               End If
            Loop
            '*** Last check to remove Passwords not used ***
            PASS_TRACK.RemoveExtraPasswdNotUsed()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         '*** Check for any FAILED or ABORTED items ***
         Try
            ' Any item that is not Successful makes the function return False. Items still at None
            ' were never attempted in this call, for example after an early exit, so only their
            ' status text is cleared.
            For Each ppItem In m_ProgDevices
               If ppItem.Result <> PROGRESULTS.Successful Then
                  bAnyError = True
                  '*** Do not over-write failed or aborted results ***
                  If (ppItem.Result = PROGRESULTS.None) Then
                     UpdateItemStatus(ppItem.ItemKey, "", WORK_COLOR)
                  End If
               End If
            Next ppItem
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         End Try
      End Try
      ' When m_ProgDevices is empty, the result is True.
      Return Not bAnyError
   End Function

   ''' <summary>
   ''' Callback for the background run. It runs on a worker thread, not the UI thread, so all UI
   ''' changes go through the marshaling helpers. m_AreWorking stays True until SetEnvironmentNormal
   ''' runs in Finally, so the form stays locked through the reset dialog.
   ''' </summary>
   Private Sub ProgrammingComplete(ByVal ar As IAsyncResult)
      Dim bSuccess As Boolean
      Dim bWasChanged As Boolean
      Try
         '*** Receive the done results from the thread delegate, if available ***
         Try
            ' EndInvoke also returns the ByRef AnyChanged flag. If it throws, both values stay
            ' False and the run is reported as failed.
            bSuccess = m_Deleg.EndInvoke(bWasChanged, ar)
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         End Try
         '*** Update the status message ***
         If bSuccess Then
            UpdateStatusBarMsg(SuccessMsg, GOOD_COLOR, True)
         ElseIf m_Token.IsCancellationRequested Then
            UpdateStatusBarMsg("Programming was aborted before all devices could be programmed.",
                               FAIL_COLOR, True)
         Else
            UpdateStatusBarMsg("Errors occurred and all devices may not have been programmed correctly.",
                               FAIL_COLOR, True)
         End If
         ' When records changed, the devices are reloaded, so programmed devices drop out of the
         ' available list.
         If bWasChanged Then
            '*** Flag any IP address conflicts and refresh the displays ***
            modVIPTool.PerformFlagIPConflicts()
            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            LoadDevices()
            FillDeviceList()
         Else
            frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
         End If
         If m_WaitByItem Then
            ' WaitForItemsReset shows a modal dialog on the UI thread, and this thread waits until
            ' that dialog closes.
            WaitForItemsReset()
            If bSuccess Then UpdateStatusBarMsg("", WORK_COLOR, True)
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         SetEnvironmentNormal()
      End Try
   End Sub

   ''' <summary>
   ''' An empty path counts as success. After the delete request, this polls up to 10 times at 100
   ''' ms, about one second in all, for the folder to disappear. It returns False if the folder is
   ''' still there.
   ''' </summary>
   Private Function RemoveFirmwareDir(ByVal FirmwareDir As String) As Boolean
      Dim bSuccess As Boolean
      Dim iCount As Integer
      Try
         bSuccess = False
         '*** Exit if empty ***
         If Len(FirmwareDir) = 0 Then
            bSuccess = True
         Else
            '*** Remove the folder initially ***
            Nortavio.Common.FileControl.RemoveFullPath(FirmwareDir)
            Threading.Thread.Sleep(10)
            '*** If the firmware directory still exists, wait to see if it goes away ***
            For iCount = 1 To 10 Step 1
               If IO.Directory.Exists(FirmwareDir) Then
                  Threading.Thread.Sleep(100)
               Else
                  bSuccess = True
                  Exit For
               End If
            Next iCount
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bSuccess
      End Try
   End Function

   Private Delegate Sub SetEnvironmentNormalDelegate()
   ''' <summary>
   ''' Restores the idle state on the UI thread. m_AreWorking and the flash timer are cleared only
   ''' when the UI branch ran. m_ProgDevices is emptied here, so results are not kept after a run.
   ''' </summary>
   Private Sub SetEnvironmentNormal()
      Dim bChanged As Boolean
      Try
         If Me.InvokeRequired Then
            Me.Invoke(New SetEnvironmentNormalDelegate(AddressOf SetEnvironmentNormal))
         Else
            bChanged = True
            StepList1.ListDisabled = False
            lblMode.Enabled = True
            ' cboMode stays disabled when the mode was locked at load.
            cboMode.Enabled = Not m_LockMode
            gbFile.Enabled = True
            gbDevice.Enabled = True
            gbIPAddress.Enabled = True
            gbProgram.Enabled = True
            cmdClose.Enabled = True
            cmdCancel.Enabled = True
            cmdStop.Visible = False
            cmdStop.Enabled = False
            cmdProgram.Visible = True
            SetProgramState()
            '*** Remove dynamically allocated data ***
            If (m_ProgDevices IsNot Nothing) Then
               m_ProgDevices.Clear()
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         If bChanged = True Then
            TimerFlash.Enabled = False
            m_AreWorking = False
         End If
      End Try
   End Sub

   Private Sub SetEnvironmentWaitForTimedReset()
      ' m_WaitingForReset is set first, so a second close request raised while FormClosing pumps
      ' messages skips the wait.
      Try
         '*** Disable all controls during reset ***
         m_WaitingForReset = True
         lblMode.Enabled = False
         cboMode.Enabled = False
         gbFile.Enabled = False
         gbDevice.Enabled = False
         gbIPAddress.Enabled = False
         gbProgram.Enabled = False
         cmdClose.Enabled = False
         cmdCancel.Enabled = False
         UpdateStatusBarMsg("Please wait while programmed devices finish resetting...", WAIT_COLOR, True)
         StepList1.ListDisabled = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub SetEnvironmentWorking()
      Try
         '*** Disable all controls during processing ***
         m_AreWorking = True
         lblMode.Enabled = False
         cboMode.Enabled = False
         gbFile.Enabled = False
         gbDevice.Enabled = False
         gbIPAddress.Enabled = False
         chkKeepAlive.Enabled = False
         cmdClose.Enabled = False
         cmdCancel.Enabled = False
         cmdRemove.Enabled = False
         cmdRemoveAll.Enabled = False
         cmdChangeFile.Enabled = False
         cmdStop.Visible = True
         cmdStop.Enabled = True
         cmdProgram.Visible = False
         cmdProgram.Enabled = False
         StepList1.ListDisabled = True
         ' The token is set up here, before the worker starts, because Stop and every device
         ' worker read m_Token.
         InitCancelToken(m_Token)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Delegate Sub SetItemProgrammedDelegate(ByVal ItemKey As String)
   Private Sub SetItemProgrammed(ByVal ItemKey As String)
      Dim liItem As ListViewItem
      Try
         If (lvProgram.InvokeRequired) Then
            lvProgram.Invoke(New SetItemProgrammedDelegate(AddressOf SetItemProgrammed), ItemKey)
         Else
            '*** Set only if the item exists ***
            liItem = m_ProgTrack.GetItem(ItemKey)
            If liItem IsNot Nothing Then
               ' A Tag of True marks the row as done. The row is then no longer pending, cannot
               ' have its file changed, and is not returned to the device list on removal.
               liItem.Tag = True
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub SetProgramState()
      Dim bItems As Boolean = False
      Dim bVal As Boolean = False
      Try
         '*** Set the proper environment based on the items in the collection ***
         If lvProgram.Items.Count > 0 Then
            bItems = True
            bVal = AnyPendingProgram()
         End If
         ' Keep Alive is enabled again whenever the state is recomputed, because
         ' SetEnvironmentWorking disables it.
         chkKeepAlive.Enabled = True
         cmdRemove.Enabled = bItems
         cmdRemoveAll.Enabled = bItems
         cmdProgram.Enabled = bVal
         cmdChangeFile.Enabled = bVal
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Delegate Sub SetResetProgressValueDelegate(ByVal ProgressValue As Integer)
   ''' <summary>
   ''' Called from the reset thread; it posts with BeginInvoke and returns at once. Values outside
   ''' pb1's range are ignored. The bar is shown only while not programming and while its value is
   ''' above ProgMin.
   ''' </summary>
   Private Sub SetResetProgressValue(ByVal ProgressValue As Integer)
      Try
         If (StatusStrip1.InvokeRequired) Then
            StatusStrip1.BeginInvoke(New SetResetProgressValueDelegate(AddressOf SetResetProgressValue), ProgressValue)
         Else
            If ProgressValue >= pb1.Minimum And ProgressValue <= pb1.Maximum Then
               pb1.Value = ProgressValue
            End If
            If (Not m_AreWorking) And (pb1.Value > pb1.Minimum) Then
               pb1.Visible = True
               StatusLabelReset.Text = "Resetting"
            Else
               pb1.Visible = False
               StatusLabelReset.Text = " "
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   '------------------------------------------------------------------------
   'This method sets the display image for buttons in the form
   '------------------------------------------------------------------------
   Private Sub SetupButtonImages()
      Try
         If (m_Scaler.UseLargeImages) Then
            cmdBrowse.Image = My.Resources.OpenFolderLarge
         Else
            cmdBrowse.Image = My.Resources.OpenFolderSmall
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub SetupForReplace()
      Dim lstep As List(Of String)
      Dim host As Integer
      Dim ctrlDelta As Integer
      Try
         '*** Set up the Step dialog ***
         StepList1.Visible = False
         lblMainMsg.ForeColor = WORK_COLOR
         If m_ShowReplace = False Then
            lblMainMsg.Text = ""
            lblMainMsg.Visible = False
            cmdCancel.Visible = False
            cmdClose.Text = "Cl&ose"
            ' Close is centered using the outer width of the form.
            cmdClose.Left = CInt(Me.Width - cmdClose.Width) \ 2
         Else
            cmdClose.Text = "C&ontinue"
            host = cmdCancel.Left
            ' Cancel and Close move together so that Cancel's right edge lines up with gbProgram's
            ' right edge. At design size the shift is 12 + 703 - 75 - 369 = 271, so Cancel moves
            ' to 640 and Close to 555.
            ctrlDelta = (gbProgram.Left + gbProgram.Width - cmdCancel.Width - host)
            cmdCancel.Left += ctrlDelta
            cmdClose.Left += ctrlDelta
            cmdCancel.Visible = True
            lblMainMsg.Text = "Any required firmware programming should be done now before continuing."
            lblMainMsg.Visible = True
            lstep = GetReplaceStepStrings()
            StepList1.SetupControl(lstep, 2)    '*** Device Firmware ***
            StepList1.Visible = True
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Delegate Sub StartFlashTimerDelegate()
   Private Sub StartFlashTimer()
      Try
         If Me.InvokeRequired Then
            Me.Invoke(New StartFlashTimerDelegate(AddressOf StartFlashTimer))
         Else
            ' The timer always starts in the phase where the text is shown.
            TimerFlash.Interval = FlashOn
            TimerFlash.Enabled = True
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub StartTimedResetThread()
      Try
         SyncLock m_ResetLock
            ' Zeroing the shared count under the lock restarts the 30-second wait inside a thread
            ' that is already running. Each further reset therefore extends the wait instead of
            ' starting a second thread, and the display ends 30 seconds after the last reset.
            m_ResetCount = 0
         End SyncLock
         ' Only one reset thread exists at a time. A thread that has ended is replaced with a new
         ' one, and a live thread keeps running with the restarted count.
         If (m_ResetThread Is Nothing) Then
            '*** Start the timed reset thread ***
            m_ResetThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf WaitForTimedReset))
            m_ResetThread.IsBackground = True
            m_ResetThread.Start()
         ElseIf (m_ResetThread.IsAlive = False) Then
            '*** The thread has ended and needs to be replaced ***
            m_ResetThread = Nothing
            '*** Start the timed reset thread ***
            m_ResetThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf WaitForTimedReset))
            m_ResetThread.IsBackground = True
            m_ResetThread.Start()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Delegate Sub UpdateItemStatusDelegate(ByVal ItemKey As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)
   Private Sub UpdateItemStatus(ByVal ItemKey As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)
      Dim liItem As ListViewItem
      Try
         If (lvProgram.InvokeRequired) Then
            ' Posts with BeginInvoke so a worker does not wait on the UI thread. A key with no
            ' matching row is ignored.
            lvProgram.BeginInvoke(New UpdateItemStatusDelegate(AddressOf UpdateItemStatus), ItemKey, StatusText, StatusColor)
         Else
            '*** Set only if the item exists ***
            liItem = m_ProgTrack.GetItem(ItemKey)
            If liItem IsNot Nothing Then
               liItem.SubItems(chProgStatus.Index).Text = StatusText
               liItem.SubItems(chProgStatus.Index).ForeColor = StatusColor
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub UpdateScanStatus(ByVal sender As Object, ByVal e As ScanEventArgs)
      Try
         '*** Update the UDP scan status message ***
         UpdateStatusBarMsg(e.ScanStatus, WORK_COLOR, True)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color, ByVal StopFlash As Boolean)
   Private Sub UpdateStatusBarMsg(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color, ByVal StopFlash As Boolean)
      Try
         If Me.InvokeRequired Then
            Me.Invoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg), MsgText, MsgColor, StopFlash)
         Else
            ' Blank text becomes a single space. The text is also kept in Tag, because TimerFlash
            ' treats blank text as its off phase and restores the message from Tag.
            MsgText = If(String.IsNullOrWhiteSpace(MsgText), " ", MsgText)
            '*** Setup the message for processing ***
            StatusLabelMsg.Tag = CObj(MsgText)
            StatusLabelMsg.Text = MsgText
            StatusLabelMsg.ForeColor = MsgColor
            If StopFlash Then
               TimerFlash.Enabled = False
               StatusLabelMsg.Text = MsgText
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   ''' <summary>
   ''' Blocks until one running device call ends, takes its result, and updates the list and
   ''' database for that device. Only the ProgramFirmware thread calls this, so the updates here to
   ''' m_BoxRecs, m_ProgrammedMacs and m_ResetMacs happen one at a time. With an empty list it
   ''' returns True at once. WasChanged is True when the device was treated as programmed.
   ''' </summary>
   Private Function WaitForAndProcessThread(ByRef deleg As ProgramDeviceDelegate,
                                            ByRef progAL As Generic.List(Of clsProgramItem),
                                            ByRef WasChanged As Boolean) As Boolean
      Dim bSuccess As Boolean
      Dim iRes As Integer
      Dim sStatus, sItemKey As String
      Dim bNeedScan As Boolean
      Dim sDoneMac As String
      Dim iOldType As Integer
      Dim sBank As String = ""
      Dim iDone As Integer
      Dim bAreConflicts As Boolean
      Dim boxParams As clsProgParams
      Dim ppItem As clsProgramItem
      Dim objResult As PROGRESULTS
      Dim dbBX As dbBox = Nothing
      Try
         '*** Waits for a thread to finish and processes its result ***
         bSuccess = False
         WasChanged = False
         boxParams = New clsProgParams
         objResult = PROGRESULTS.FailedGeneral
         '*** Check if this call has threads to process ***
         If (progAL.Count = 0) Then
            bSuccess = True
         Else
            '*** Get the wait handles for the respective async threads ***
            Dim ObjectCount As Integer = progAL.Count - 1
            ' lWait is built in the same order as progAL, so the index from WaitForDoneHandle
            ' selects the matching item. That item is removed from progAL before its result is
            ' handled.
            Dim lWait(ObjectCount) As Threading.WaitHandle
            For iRes = 0 To progAL.Count - 1 Step 1
               lWait(iRes) = progAL(iRes).IAsync.AsyncWaitHandle
            Next iRes
            '*** Wait for the first thread to be done processing ***
            iDone = WaitForDoneHandle(lWait)
            ppItem = progAL(iDone)
            progAL.RemoveAt(iDone)
            sItemKey = ppItem.ItemKey
            '*** Get the result, a typical fail is the default ***
            Try
               ' The result is assigned in Finally. A call that ends in an exception therefore
               ' records FailedGeneral instead of leaving None, which would make the item run
               ' again in a later round.
               objResult = deleg.EndInvoke(boxParams, ppItem.IAsync)
            Catch ex As Exception
               Trace.WriteLine(ex.ToString)
            Finally
               ppItem.Result = objResult      '*** Try-Finally ensures result value is set ***
            End Try
            '*** Free the done threads ***
            ppItem.IAsync.AsyncWaitHandle.Dispose()
            ' The wait handle is disposed only after EndInvoke has returned. IAsync is cleared so
            ' the finished call is not waited on again.
            ppItem.IAsync = Nothing
            '*** Remove the firmware directory as soon as processing ends ***
            RemoveFirmwareDir(ppItem.FirmwareDir)
            '*** Update the result status to the user ***
            sStatus = GetResultString(objResult, boxParams)
            If (objResult = PROGRESULTS.Successful) Then
               '*** Update the device item to done ***
               bSuccess = True
               UpdateItemStatus(sItemKey, sStatus, GOOD_COLOR)
            Else
               UpdateItemStatus(sItemKey, sStatus, FAIL_COLOR)
            End If
            '*** Result flag control section ***
            If (bSuccess = True) Or (boxParams.ProgProcessed = True) Then
               '*** Status items have changed ***
               sDoneMac = ""
               ' A failed run that still changed the device (ProgProcessed) is handled here like a
               ' success. The row is marked programmed so it is not offered again, and the records
               ' are updated.
               WasChanged = True
               bNeedScan = False
               '*** Flag the item programmed ***
               SetItemProgrammed(sItemKey)
               ' With the per-device wait turned off, each reset starts or restarts the 30-second
               ' timed reset display instead.
               If boxParams.ResetSent AndAlso (m_WaitByItem = False) Then
                  '*** Trigger a timed thread reset ***
                  StartTimedResetThread()
               End If
               '*** Flag the database item as needing program eligibility reset ***
               If (m_ProgMode = ModeDevice) Then
                  ' In device mode the item's own MAC and type are used, and a rescan is always
                  ' requested.
                  bNeedScan = True
                  iOldType = ppItem.DevType
                  sDoneMac = ppItem.MacNum
               ElseIf (m_ProgMode = ModeIPAddr) AndAlso (Len(boxParams.ProgMac) > 0) Then
                  ' In IP mode the MAC comes from the device during the transfer. When no MAC was
                  ' reported, no record is updated.
                  If dbAccess.Boxes_GetItem(dbBX, boxParams.ProgMac) Then
                     '*** Make sure not to operate on a replaced box object here ***
                     If (dbBX.ScanState <> ScanStates.StateRemoved) Then
                        ' Records in the StateRemoved state are left untouched.
                        iOldType = dbBX.DevType
                        sDoneMac = dbBX.MacNum
                        '*** Trigger the extra conflict processing if necessary ***
                        If (dbBX.ScanState <> ScanStates.StateUnknown) And
                           (dbBX.ScanState <> ScanStates.StateIgnored) And
                           (dbBX.ScanState <> ScanStates.StateRemoved) And
                           (dbBX.ScanState <> ScanStates.StateIPConflict) And
                           (dbBX.ScanState <> ScanStates.StateRescan) Then
                           bNeedScan = True
                        End If
                     End If
                  End If
               End If
               '*** If updates are needed, do them here ***
               If Len(sDoneMac) > 0 Then
                  '*** Save successful programmed MAC for future security updates ***
                  If (m_ProgrammedMacs IsNot Nothing) AndAlso
                     (m_ProgrammedMacs.Contains(sDoneMac) = False) Then
                     ' Adding the MAC to m_ProgrammedMacs and removing it from m_BoxRecs keeps
                     ' LoadDevices and FillDeviceList from listing the device again in this
                     ' session.
                     m_ProgrammedMacs.Add(sDoneMac)
                  End If
                  '*** Remove the device from the OK to program list ***
                  If (m_BoxRecs IsNot Nothing) Then
                     If m_BoxRecs.ContainsKey(sDoneMac) Then
                        m_BoxRecs.Remove(sDoneMac)
                     End If
                  End If
                  '*** Remove the device parameters from the volatile state collection ***
                  VOL_STATES.RemoveDevice(sDoneMac)
                  '*** Save the MAC that will reset ***
                  If boxParams.ResetSent AndAlso (Not m_ResetMacs Is Nothing) Then
                     ' WaitForItemsReset waits on these MACs after the run.
                     m_ResetMacs.Add(sDoneMac)
                  End If
                  '*** Begin the Program update transaction ***
                  Try
                     ' The commit in Finally runs even if an update throws, so the transaction is
                     ' always ended.
                     If (dbAccess.Transaction_Begin(sBank)) Then
                        '*** Refresh the device records if the device was reset ***
                        If (boxParams.ResetSent = True) Then
                           dbAccess.Boxes_SetResetRequired(False, sDoneMac)
                           dbAccess.Network_RefreshBoxAfterReset(sDoneMac, bAreConflicts)
                           EncryptSupport.RefreshEncryptAfterReset(sDoneMac)
                        End If
                        '*** Request a rescan or clear the verified state ***
                        If bNeedScan And (DEVINFO.Item(iOldType).NeedsFirmware = True) Then
                           ' A rescan is requested only when a scan is wanted and the device's old
                           ' type needs firmware. Otherwise the verified flag is cleared instead.
                           dbAccess.Boxes_SetRescanRequiredByMac(sDoneMac)
                        Else
                           dbAccess.Boxes_SetWasVerified(sDoneMac, False)
                        End If
                        '*** Set the firmware suggestion back to false now ***
                        dbAccess.Boxes_SetFirmSuggest(False, sDoneMac)
                     End If
                  Catch ex As Exception
                     Trace.WriteLine(ex.ToString)
                  Finally
                     dbAccess.Transaction_Commit(sBank)
                  End Try
               End If
            End If
         End If
         Return bSuccess
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return bSuccess
      End Try
   End Function

   Private Delegate Sub WaitForItemsResetDelegate()
   Private Sub WaitForItemsReset()
      Dim frmWait As frmResetWait
      Try
         If Me.InvokeRequired Then
            Me.Invoke(New WaitForItemsResetDelegate(AddressOf WaitForItemsReset))
         ElseIf (m_ResetMacs IsNot Nothing) AndAlso (m_ResetMacs.Count > 0) Then
            '*** Show the reset wait dialog ***
            frmWait = New frmResetWait
            ' The dialog receives the m_ResetMacs set itself.
            frmWait.WaitMacs = m_ResetMacs
            frmWait.ShowDialog(Me)
            frmWait.Dispose()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   Private Sub WaitForTimedReset()
      '-----------------------------------------------------------------------------------
      ' This thread runs while the programmed devices reset and
      ' shows the reset progress in the status bar.
      '-----------------------------------------------------------------------------------
      Dim bProcessing As Boolean = False
      ' The reset wait lasts iDelay ticks of 500 ms each, so 60 ticks give 30 seconds. The
      ' progress shown is the tick count as a percent of iDelay, truncated by Int. For example, 30
      ' ticks give Int(30 / 60 * 100) = 50, and 59 ticks give 98, so 100 is reached only on the
      ' final tick.
      Dim iDelay As Integer = 60       '*** Do not change from:  60 x 500ms = 30 seconds! ***
      Dim iProg As Integer
      Try
         Do Until bProcessing
            '*** Set the thread response time to 0.5 second responsiveness ***
            Threading.Thread.Sleep(500)
            SyncLock m_ResetLock
               ' A negative count is put back to zero, and that tick is not counted toward the
               ' delay.
               If m_ResetCount < 0 Then
                  m_ResetCount = 0
               Else
                  If m_ResetCount < iDelay Then m_ResetCount += 1
                  If m_ResetCount >= iDelay Then bProcessing = True
               End If
               '*** Calculate the current progress value ***
               iProg = CInt(Int(CDbl(m_ResetCount) / CDbl(iDelay) * 100))
               ' SetResetProgressValue posts to the UI thread with BeginInvoke and returns at
               ' once, so this thread never waits on the UI thread while it holds m_ResetLock.
               SetResetProgressValue(iProg)
            End SyncLock
         Loop
         '*** Reset the progress display ***
         SetResetProgressValue(0)
         '*** Clear the Success message on the main screen if still shown ***
         If (Not m_AreWorking) AndAlso (GetStatusBarMsg() = SuccessMsg) Then
            ' The success text is cleared only when no new run has started and the status bar
            ' still shows exactly SuccessMsg, so a newer message is left in place.
            UpdateStatusBarMsg("", WORK_COLOR, True)
         End If
         '*** Pause briefly after ending ***
         milliseconds(500)
      Catch ex As Threading.ThreadInterruptedException
         '* Expected termination of the thread
      Catch ex As Threading.ThreadAbortException
         '* Expected termination of the thread
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

End Class
