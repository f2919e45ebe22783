Partial Class frmMaine
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMaine))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuJobInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNetworks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolNetwork = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClearFileCache = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileBar7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommunications = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuScanAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuScanSingle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuScanMissing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuScanSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuUpdateAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateSingle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateChanged = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuResetAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuResetSingle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuResetUpdated = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuResetSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVerifyDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVerifySingle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRecovery = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNetworkDiag = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPagingDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSamplePage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSyslog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCommBar6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFirmware = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUploadFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDevice = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddSampleDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRemoveAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuReplaceDevices = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFindDevice = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceBar4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuIgnoreList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurePermissions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPasswdChange = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPasswdSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPasswdRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHidePasswd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSecureComm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecureAdjust = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCSR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecurityBar6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEncryption = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramming = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignIP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignNames = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignDialCodes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignNetwork = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignFallback = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgrammingBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClearDNS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgrammingBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuChannelMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSetFeatures = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgrammingBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVolumeAdjustments = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDialCodeLength = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNetworkSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuScope = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVolumeOffsets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStaticCache = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupCache = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGroupMember = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCIDRinging = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCodeTranslation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuControlGroups = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConflictsBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDialCodeLengthConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDialCodeConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIPConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSIPConflicts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConflictsBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFeatureDefs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConflictsBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceCleanup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoxContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuBoxContextScan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextVerify = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextRecovery = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextReplace = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextShutdown = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextAssignIP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextFirmware = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextRemoveIgnore = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBoxContextBar6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBoxContextViewFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuExpandNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCollapseNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCollapseChildren = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultContextBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExpandTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCollapseTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultContextBar2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewSubnets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultContextBar3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRebuildTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.JobInfoImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsButtonNetworks = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonJobInfo = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsButtonSave = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsButtonScan = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuTSScanAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTSScanMissing = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsButtonUpdate = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonReset = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonAssignIP = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsButtonStaticCache = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonGroupCache = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonGroupMember = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonControlGroups = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsButtonSecurity = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsButtonConflicts = New System.Windows.Forms.ToolStripButton()
        Me.tsButtonCleanup = New System.Windows.Forms.ToolStripButton()
        Me.JobStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.cmdJobClear = New System.Windows.Forms.ToolStripDropDownButton()
        Me.lblJobInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblJobUpload = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelSecure = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelProtocols = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelMain = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelNetwork = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SFD1 = New System.Windows.Forms.SaveFileDialog()
        Me.TimerStartup = New System.Windows.Forms.Timer(Me.components)
        Me.SCMain = New System.Windows.Forms.SplitContainer()
        Me.SCItems = New System.Windows.Forms.SplitContainer()
        Me.SCNodes = New System.Windows.Forms.SplitContainer()
        Me.treeHW = New System.Windows.Forms.TreeView()
        Me.SCLegend = New System.Windows.Forms.SplitContainer()
        Me.cmdLegend = New System.Windows.Forms.Button()
        Me.lvLegend = New System.Windows.Forms.ListView()
        Me.ColLegend = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.MainTabControl = New System.Windows.Forms.TabControl()
        Me.listHW = New System.Windows.Forms.ListView()
        Me.StatusToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProtocolContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSecureAdjustContext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProtocolSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.BoxContextMenu.SuspendLayout()
        Me.DefaultContextMenu.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.JobStatusStrip.SuspendLayout()
        Me.MainStatusStrip.SuspendLayout()
        CType(Me.SCMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SCMain.Panel1.SuspendLayout()
        Me.SCMain.Panel2.SuspendLayout()
        Me.SCMain.SuspendLayout()
        CType(Me.SCItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SCItems.Panel1.SuspendLayout()
        Me.SCItems.Panel2.SuspendLayout()
        Me.SCItems.SuspendLayout()
        CType(Me.SCNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SCNodes.Panel1.SuspendLayout()
        Me.SCNodes.Panel2.SuspendLayout()
        Me.SCNodes.SuspendLayout()
        CType(Me.SCLegend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SCLegend.Panel1.SuspendLayout()
        Me.SCLegend.Panel2.SuspendLayout()
        Me.SCLegend.SuspendLayout()
        Me.ProtocolContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuCommunications, Me.mnuDevice, Me.mnuSecurityMain, Me.mnuProgramming, Me.mnuSystem, Me.mnuConflicts, Me.mnuHelp})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(770, 23)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuOpen, Me.mnuClose, Me.mnuFileBar1, Me.mnuSave, Me.mnuSaveAs, Me.mnuExport, Me.mnuFileBar2, Me.mnuJobInfo, Me.mnuFileBar3, Me.mnuNetworks, Me.mnuToolNetwork, Me.mnuFileBar4, Me.mnuOptions, Me.mnuFileBar5, Me.mnuClearFileCache, Me.mnuFileBar6, Me.mnuPrint, Me.mnuFileBar7, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 19)
        Me.mnuFile.Text = "&File"
        '
        'mnuNew
        '
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.Size = New System.Drawing.Size(198, 22)
        Me.mnuNew.Text = "&New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(198, 22)
        Me.mnuOpen.Text = "&Open..."
        '
        'mnuClose
        '
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(198, 22)
        Me.mnuClose.Text = "&Close"
        '
        'mnuFileBar1
        '
        Me.mnuFileBar1.Name = "mnuFileBar1"
        Me.mnuFileBar1.Size = New System.Drawing.Size(195, 6)
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Size = New System.Drawing.Size(198, 22)
        Me.mnuSave.Text = "&Save Snapshot"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Size = New System.Drawing.Size(198, 22)
        Me.mnuSaveAs.Text = "Save Snapshot &As..."
        '
        'mnuExport
        '
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(198, 22)
        Me.mnuExport.Text = "&Export to CSV File..."
        '
        'mnuFileBar2
        '
        Me.mnuFileBar2.Name = "mnuFileBar2"
        Me.mnuFileBar2.Size = New System.Drawing.Size(195, 6)
        '
        'mnuJobInfo
        '
        Me.mnuJobInfo.Name = "mnuJobInfo"
        Me.mnuJobInfo.Size = New System.Drawing.Size(198, 22)
        Me.mnuJobInfo.Text = "&Job Information..."
        '
        'mnuFileBar3
        '
        Me.mnuFileBar3.Name = "mnuFileBar3"
        Me.mnuFileBar3.Size = New System.Drawing.Size(195, 6)
        '
        'mnuNetworks
        '
        Me.mnuNetworks.Name = "mnuNetworks"
        Me.mnuNetworks.Size = New System.Drawing.Size(198, 22)
        Me.mnuNetworks.Text = "Network &Definitions..."
        '
        'mnuToolNetwork
        '
        Me.mnuToolNetwork.Name = "mnuToolNetwork"
        Me.mnuToolNetwork.Size = New System.Drawing.Size(198, 22)
        Me.mnuToolNetwork.Text = "Tool Net&work Settings..."
        '
        'mnuFileBar4
        '
        Me.mnuFileBar4.Name = "mnuFileBar4"
        Me.mnuFileBar4.Size = New System.Drawing.Size(195, 6)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(198, 22)
        Me.mnuOptions.Text = "Op&tions..."
        '
        'mnuFileBar5
        '
        Me.mnuFileBar5.Name = "mnuFileBar5"
        Me.mnuFileBar5.Size = New System.Drawing.Size(195, 6)
        '
        'mnuClearFileCache
        '
        Me.mnuClearFileCache.Name = "mnuClearFileCache"
        Me.mnuClearFileCache.Size = New System.Drawing.Size(198, 22)
        Me.mnuClearFileCache.Text = "Clear &File Cache..."
        '
        'mnuFileBar6
        '
        Me.mnuFileBar6.Name = "mnuFileBar6"
        Me.mnuFileBar6.Size = New System.Drawing.Size(195, 6)
        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Size = New System.Drawing.Size(198, 22)
        Me.mnuPrint.Text = "&Print Reports..."
        '
        'mnuFileBar7
        '
        Me.mnuFileBar7.Name = "mnuFileBar7"
        Me.mnuFileBar7.Size = New System.Drawing.Size(195, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(198, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuCommunications
        '
        Me.mnuCommunications.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuScanAll, Me.mnuScanSingle, Me.mnuScanMissing, Me.mnuScanSelected, Me.mnuCommBar1, Me.mnuUpdateAll, Me.mnuUpdateSingle, Me.mnuUpdateChanged, Me.mnuUpdateSelected, Me.mnuCommBar2, Me.mnuResetAll, Me.mnuResetSingle, Me.mnuResetUpdated, Me.mnuResetSelected, Me.mnuCommBar3, Me.mnuVerifyDevices, Me.mnuVerifySingle, Me.mnuCommBar4, Me.mnuRecovery, Me.mnuCommBar5, Me.mnuNetworkDiag, Me.mnuPagingDiagnostics, Me.mnuSamplePage, Me.mnuViewSyslog, Me.mnuCommBar6, Me.mnuFirmware, Me.mnuUploadFiles})
        Me.mnuCommunications.Name = "mnuCommunications"
        Me.mnuCommunications.Size = New System.Drawing.Size(111, 19)
        Me.mnuCommunications.Text = "&Communications"
        '
        'mnuScanAll
        '
        Me.mnuScanAll.Name = "mnuScanAll"
        Me.mnuScanAll.Size = New System.Drawing.Size(212, 22)
        Me.mnuScanAll.Text = "&Scan All Devices"
        '
        'mnuScanSingle
        '
        Me.mnuScanSingle.Name = "mnuScanSingle"
        Me.mnuScanSingle.Size = New System.Drawing.Size(212, 22)
        Me.mnuScanSingle.Text = "S&can Single Device"
        '
        'mnuScanMissing
        '
        Me.mnuScanMissing.Name = "mnuScanMissing"
        Me.mnuScanMissing.Size = New System.Drawing.Size(212, 22)
        Me.mnuScanMissing.Text = "Scan &Missing Devices"
        '
        'mnuScanSelected
        '
        Me.mnuScanSelected.Name = "mnuScanSelected"
        Me.mnuScanSelected.Size = New System.Drawing.Size(212, 22)
        Me.mnuScanSelected.Text = "Sca&n Selected Devices..."
        '
        'mnuCommBar1
        '
        Me.mnuCommBar1.Name = "mnuCommBar1"
        Me.mnuCommBar1.Size = New System.Drawing.Size(209, 6)
        '
        'mnuUpdateAll
        '
        Me.mnuUpdateAll.Name = "mnuUpdateAll"
        Me.mnuUpdateAll.Size = New System.Drawing.Size(212, 22)
        Me.mnuUpdateAll.Text = "Upda&te All Devices"
        '
        'mnuUpdateSingle
        '
        Me.mnuUpdateSingle.Name = "mnuUpdateSingle"
        Me.mnuUpdateSingle.Size = New System.Drawing.Size(212, 22)
        Me.mnuUpdateSingle.Text = "U&pdate Single Device"
        '
        'mnuUpdateChanged
        '
        Me.mnuUpdateChanged.Name = "mnuUpdateChanged"
        Me.mnuUpdateChanged.Size = New System.Drawing.Size(212, 22)
        Me.mnuUpdateChanged.Text = "&Update Changed Devices"
        '
        'mnuUpdateSelected
        '
        Me.mnuUpdateSelected.Name = "mnuUpdateSelected"
        Me.mnuUpdateSelected.Size = New System.Drawing.Size(212, 22)
        Me.mnuUpdateSelected.Text = "Update Se&lected Devices..."
        '
        'mnuCommBar2
        '
        Me.mnuCommBar2.Name = "mnuCommBar2"
        Me.mnuCommBar2.Size = New System.Drawing.Size(209, 6)
        '
        'mnuResetAll
        '
        Me.mnuResetAll.Name = "mnuResetAll"
        Me.mnuResetAll.Size = New System.Drawing.Size(212, 22)
        Me.mnuResetAll.Text = "Reset &All Devices"
        '
        'mnuResetSingle
        '
        Me.mnuResetSingle.Name = "mnuResetSingle"
        Me.mnuResetSingle.Size = New System.Drawing.Size(212, 22)
        Me.mnuResetSingle.Text = "Reset Single &Device"
        '
        'mnuResetUpdated
        '
        Me.mnuResetUpdated.Name = "mnuResetUpdated"
        Me.mnuResetUpdated.Size = New System.Drawing.Size(212, 22)
        Me.mnuResetUpdated.Text = "&Reset Updated Devices"
        '
        'mnuResetSelected
        '
        Me.mnuResetSelected.Name = "mnuResetSelected"
        Me.mnuResetSelected.Size = New System.Drawing.Size(212, 22)
        Me.mnuResetSelected.Text = "Reset Selected Dev&ices..."
        '
        'mnuCommBar3
        '
        Me.mnuCommBar3.Name = "mnuCommBar3"
        Me.mnuCommBar3.Size = New System.Drawing.Size(209, 6)
        '
        'mnuVerifyDevices
        '
        Me.mnuVerifyDevices.Name = "mnuVerifyDevices"
        Me.mnuVerifyDevices.Size = New System.Drawing.Size(212, 22)
        Me.mnuVerifyDevices.Text = "&Verify Devices..."
        '
        'mnuVerifySingle
        '
        Me.mnuVerifySingle.Name = "mnuVerifySingle"
        Me.mnuVerifySingle.Size = New System.Drawing.Size(212, 22)
        Me.mnuVerifySingle.Text = "V&erify Single Device..."
        '
        'mnuCommBar4
        '
        Me.mnuCommBar4.Name = "mnuCommBar4"
        Me.mnuCommBar4.Size = New System.Drawing.Size(209, 6)
        '
        'mnuRecovery
        '
        Me.mnuRecovery.Name = "mnuRecovery"
        Me.mnuRecovery.Size = New System.Drawing.Size(212, 22)
        Me.mnuRecovery.Text = "Recover Missing Devices..."
        '
        'mnuCommBar5
        '
        Me.mnuCommBar5.Name = "mnuCommBar5"
        Me.mnuCommBar5.Size = New System.Drawing.Size(209, 6)
        '
        'mnuNetworkDiag
        '
        Me.mnuNetworkDiag.Name = "mnuNetworkDiag"
        Me.mnuNetworkDiag.Size = New System.Drawing.Size(212, 22)
        Me.mnuNetworkDiag.Text = "Net&work Diagnostics..."
        '
        'mnuPagingDiagnostics
        '
        Me.mnuPagingDiagnostics.Name = "mnuPagingDiagnostics"
        Me.mnuPagingDiagnostics.Size = New System.Drawing.Size(212, 22)
        Me.mnuPagingDiagnostics.Text = "Paging Diagn&ostics..."
        '
        'mnuSamplePage
        '
        Me.mnuSamplePage.Name = "mnuSamplePage"
        Me.mnuSamplePage.Size = New System.Drawing.Size(212, 22)
        Me.mnuSamplePage.Text = "Send Sample Pa&ge..."
        '
        'mnuViewSyslog
        '
        Me.mnuViewSyslog.Name = "mnuViewSyslog"
        Me.mnuViewSyslog.Size = New System.Drawing.Size(212, 22)
        Me.mnuViewSyslog.Text = "View S&yslog Messages..."
        '
        'mnuCommBar6
        '
        Me.mnuCommBar6.Name = "mnuCommBar6"
        Me.mnuCommBar6.Size = New System.Drawing.Size(209, 6)
        '
        'mnuFirmware
        '
        Me.mnuFirmware.Name = "mnuFirmware"
        Me.mnuFirmware.Size = New System.Drawing.Size(212, 22)
        Me.mnuFirmware.Text = "Program &Firmware..."
        '
        'mnuUploadFiles
        '
        Me.mnuUploadFiles.Name = "mnuUploadFiles"
        Me.mnuUploadFiles.Size = New System.Drawing.Size(212, 22)
        Me.mnuUploadFiles.Text = "Upload Device Files..."
        '
        'mnuDevice
        '
        Me.mnuDevice.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddSampleDevices, Me.mnuDeviceBar1, Me.mnuRemoveAll, Me.mnuRemoveSelected, Me.mnuDeviceBar2, Me.mnuReplaceDevices, Me.mnuDeviceBar3, Me.mnuFindDevice, Me.mnuDeviceBar4, Me.mnuIgnoreList})
        Me.mnuDevice.Name = "mnuDevice"
        Me.mnuDevice.Size = New System.Drawing.Size(54, 19)
        Me.mnuDevice.Text = "&Device"
        '
        'mnuAddSampleDevices
        '
        Me.mnuAddSampleDevices.Name = "mnuAddSampleDevices"
        Me.mnuAddSampleDevices.Size = New System.Drawing.Size(216, 22)
        Me.mnuAddSampleDevices.Text = "&Add Sample Devices..."
        '
        'mnuDeviceBar1
        '
        Me.mnuDeviceBar1.Name = "mnuDeviceBar1"
        Me.mnuDeviceBar1.Size = New System.Drawing.Size(213, 6)
        '
        'mnuRemoveAll
        '
        Me.mnuRemoveAll.Name = "mnuRemoveAll"
        Me.mnuRemoveAll.Size = New System.Drawing.Size(216, 22)
        Me.mnuRemoveAll.Text = "&Remove All Devices"
        '
        'mnuRemoveSelected
        '
        Me.mnuRemoveSelected.Name = "mnuRemoveSelected"
        Me.mnuRemoveSelected.Size = New System.Drawing.Size(216, 22)
        Me.mnuRemoveSelected.Text = "Remove &Selected Devices..."
        '
        'mnuDeviceBar2
        '
        Me.mnuDeviceBar2.Name = "mnuDeviceBar2"
        Me.mnuDeviceBar2.Size = New System.Drawing.Size(213, 6)
        '
        'mnuReplaceDevices
        '
        Me.mnuReplaceDevices.Name = "mnuReplaceDevices"
        Me.mnuReplaceDevices.Size = New System.Drawing.Size(216, 22)
        Me.mnuReplaceDevices.Text = "Re&place Devices..."
        '
        'mnuDeviceBar3
        '
        Me.mnuDeviceBar3.Name = "mnuDeviceBar3"
        Me.mnuDeviceBar3.Size = New System.Drawing.Size(213, 6)
        '
        'mnuFindDevice
        '
        Me.mnuFindDevice.Name = "mnuFindDevice"
        Me.mnuFindDevice.Size = New System.Drawing.Size(216, 22)
        Me.mnuFindDevice.Text = "&Find Device in Tree..."
        '
        'mnuDeviceBar4
        '
        Me.mnuDeviceBar4.Name = "mnuDeviceBar4"
        Me.mnuDeviceBar4.Size = New System.Drawing.Size(213, 6)
        '
        'mnuIgnoreList
        '
        Me.mnuIgnoreList.Name = "mnuIgnoreList"
        Me.mnuIgnoreList.Size = New System.Drawing.Size(216, 22)
        Me.mnuIgnoreList.Text = "Ignore &List..."
        '
        'mnuSecurityMain
        '
        Me.mnuSecurityMain.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSecurePermissions, Me.mnuSecurityBar1, Me.mnuPasswdChange, Me.mnuPasswdSet, Me.mnuSecurityBar2, Me.mnuPasswdRemove, Me.mnuSecurityBar3, Me.mnuHidePasswd, Me.mnuSecurityBar4, Me.mnuSecureComm, Me.mnuSecureAdjust, Me.mnuSecurityBar5, Me.mnuCSR, Me.mnuSecurityBar6, Me.mnuEncryption})
        Me.mnuSecurityMain.Name = "mnuSecurityMain"
        Me.mnuSecurityMain.Size = New System.Drawing.Size(61, 19)
        Me.mnuSecurityMain.Text = "Sec&urity"
        '
        'mnuSecurePermissions
        '
        Me.mnuSecurePermissions.Name = "mnuSecurePermissions"
        Me.mnuSecurePermissions.Size = New System.Drawing.Size(260, 22)
        Me.mnuSecurePermissions.Text = "Security and &Permissions..."
        '
        'mnuSecurityBar1
        '
        Me.mnuSecurityBar1.Name = "mnuSecurityBar1"
        Me.mnuSecurityBar1.Size = New System.Drawing.Size(257, 6)
        '
        'mnuPasswdChange
        '
        Me.mnuPasswdChange.Name = "mnuPasswdChange"
        Me.mnuPasswdChange.Size = New System.Drawing.Size(260, 22)
        Me.mnuPasswdChange.Text = "&Change Device Passwords..."
        '
        'mnuPasswdSet
        '
        Me.mnuPasswdSet.Name = "mnuPasswdSet"
        Me.mnuPasswdSet.Size = New System.Drawing.Size(260, 22)
        Me.mnuPasswdSet.Text = "&Set Main Tool Password..."
        '
        'mnuSecurityBar2
        '
        Me.mnuSecurityBar2.Name = "mnuSecurityBar2"
        Me.mnuSecurityBar2.Size = New System.Drawing.Size(257, 6)
        '
        'mnuPasswdRemove
        '
        Me.mnuPasswdRemove.Name = "mnuPasswdRemove"
        Me.mnuPasswdRemove.Size = New System.Drawing.Size(260, 22)
        Me.mnuPasswdRemove.Text = "&Remove All Tool Passwords..."
        '
        'mnuSecurityBar3
        '
        Me.mnuSecurityBar3.Name = "mnuSecurityBar3"
        Me.mnuSecurityBar3.Size = New System.Drawing.Size(257, 6)
        '
        'mnuHidePasswd
        '
        Me.mnuHidePasswd.Name = "mnuHidePasswd"
        Me.mnuHidePasswd.Size = New System.Drawing.Size(260, 22)
        Me.mnuHidePasswd.Text = "&Hide Invalid Password Devices"
        '
        'mnuSecurityBar4
        '
        Me.mnuSecurityBar4.Name = "mnuSecurityBar4"
        Me.mnuSecurityBar4.Size = New System.Drawing.Size(257, 6)
        '
        'mnuSecureComm
        '
        Me.mnuSecureComm.Name = "mnuSecureComm"
        Me.mnuSecureComm.Size = New System.Drawing.Size(260, 22)
        Me.mnuSecureComm.Text = "&Manage Secure Communications..."
        '
        'mnuSecureAdjust
        '
        Me.mnuSecureAdjust.Name = "mnuSecureAdjust"
        Me.mnuSecureAdjust.Size = New System.Drawing.Size(260, 22)
        Me.mnuSecureAdjust.Text = "&Adjust Communication Protocols..."
        '
        'mnuSecurityBar5
        '
        Me.mnuSecurityBar5.Name = "mnuSecurityBar5"
        Me.mnuSecurityBar5.Size = New System.Drawing.Size(257, 6)
        '
        'mnuCSR
        '
        Me.mnuCSR.Name = "mnuCSR"
        Me.mnuCSR.Size = New System.Drawing.Size(260, 22)
        Me.mnuCSR.Text = "Certificate Signing Request..."
        '
        'mnuSecurityBar6
        '
        Me.mnuSecurityBar6.Name = "mnuSecurityBar6"
        Me.mnuSecurityBar6.Size = New System.Drawing.Size(257, 6)
        '
        'mnuEncryption
        '
        Me.mnuEncryption.Name = "mnuEncryption"
        Me.mnuEncryption.Size = New System.Drawing.Size(260, 22)
        Me.mnuEncryption.Text = "Manage &VoIP Protocol Encryption..."
        '
        'mnuProgramming
        '
        Me.mnuProgramming.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAssignIP, Me.mnuAssignNames, Me.mnuAssignDialCodes, Me.mnuAssignNetwork, Me.mnuAssignFallback, Me.mnuProgrammingBar1, Me.mnuClearDNS, Me.mnuProgrammingBar2, Me.mnuChannelMode, Me.mnuSetFeatures, Me.mnuProgrammingBar3, Me.mnuVolumeAdjustments})
        Me.mnuProgramming.Name = "mnuProgramming"
        Me.mnuProgramming.Size = New System.Drawing.Size(93, 19)
        Me.mnuProgramming.Text = "&Programming"
        '
        'mnuAssignIP
        '
        Me.mnuAssignIP.Name = "mnuAssignIP"
        Me.mnuAssignIP.Size = New System.Drawing.Size(244, 22)
        Me.mnuAssignIP.Text = "Assign IP &Addresses..."
        '
        'mnuAssignNames
        '
        Me.mnuAssignNames.Name = "mnuAssignNames"
        Me.mnuAssignNames.Size = New System.Drawing.Size(244, 22)
        Me.mnuAssignNames.Text = "Assign Device &Names..."
        '
        'mnuAssignDialCodes
        '
        Me.mnuAssignDialCodes.Name = "mnuAssignDialCodes"
        Me.mnuAssignDialCodes.Size = New System.Drawing.Size(244, 22)
        Me.mnuAssignDialCodes.Text = "Assign &Dial Codes..."
        '
        'mnuAssignNetwork
        '
        Me.mnuAssignNetwork.Name = "mnuAssignNetwork"
        Me.mnuAssignNetwork.Size = New System.Drawing.Size(244, 22)
        Me.mnuAssignNetwork.Text = "Assign Local Net&work Settings..."
        '
        'mnuAssignFallback
        '
        Me.mnuAssignFallback.Name = "mnuAssignFallback"
        Me.mnuAssignFallback.Size = New System.Drawing.Size(244, 22)
        Me.mnuAssignFallback.Text = "Assign DHCP Fall&back Settings..."
        '
        'mnuProgrammingBar1
        '
        Me.mnuProgrammingBar1.Name = "mnuProgrammingBar1"
        Me.mnuProgrammingBar1.Size = New System.Drawing.Size(241, 6)
        '
        'mnuClearDNS
        '
        Me.mnuClearDNS.Name = "mnuClearDNS"
        Me.mnuClearDNS.Size = New System.Drawing.Size(244, 22)
        Me.mnuClearDNS.Text = "&Clear DNS Settings..."
        '
        'mnuProgrammingBar2
        '
        Me.mnuProgrammingBar2.Name = "mnuProgrammingBar2"
        Me.mnuProgrammingBar2.Size = New System.Drawing.Size(241, 6)
        '
        'mnuChannelMode
        '
        Me.mnuChannelMode.Name = "mnuChannelMode"
        Me.mnuChannelMode.Size = New System.Drawing.Size(244, 22)
        Me.mnuChannelMode.Text = "Set Channel &Mode..."
        '
        'mnuSetFeatures
        '
        Me.mnuSetFeatures.Name = "mnuSetFeatures"
        Me.mnuSetFeatures.Size = New System.Drawing.Size(244, 22)
        Me.mnuSetFeatures.Text = "Set System &Features..."
        '
        'mnuProgrammingBar3
        '
        Me.mnuProgrammingBar3.Name = "mnuProgrammingBar3"
        Me.mnuProgrammingBar3.Size = New System.Drawing.Size(241, 6)
        '
        'mnuVolumeAdjustments
        '
        Me.mnuVolumeAdjustments.Name = "mnuVolumeAdjustments"
        Me.mnuVolumeAdjustments.Size = New System.Drawing.Size(244, 22)
        Me.mnuVolumeAdjustments.Text = "&Volume Adjustments..."
        '
        'mnuSystem
        '
        Me.mnuSystem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDialCodeLength, Me.mnuNetworkSettings, Me.mnuScope, Me.mnuVolumeOffsets, Me.mnuSystemBar1, Me.mnuStaticCache, Me.mnuGroupCache, Me.mnuGroupMember, Me.mnuCIDRinging, Me.mnuCodeTranslation, Me.mnuControlGroups})
        Me.mnuSystem.Name = "mnuSystem"
        Me.mnuSystem.Size = New System.Drawing.Size(57, 19)
        Me.mnuSystem.Text = "&System"
        '
        'mnuDialCodeLength
        '
        Me.mnuDialCodeLength.Name = "mnuDialCodeLength"
        Me.mnuDialCodeLength.Size = New System.Drawing.Size(221, 22)
        Me.mnuDialCodeLength.Text = "&Dial Code Length..."
        '
        'mnuNetworkSettings
        '
        Me.mnuNetworkSettings.Name = "mnuNetworkSettings"
        Me.mnuNetworkSettings.Size = New System.Drawing.Size(221, 22)
        Me.mnuNetworkSettings.Text = "System &Network Settings..."
        '
        'mnuScope
        '
        Me.mnuScope.Name = "mnuScope"
        Me.mnuScope.Size = New System.Drawing.Size(221, 22)
        Me.mnuScope.Text = "Global &Scope Definitions..."
        '
        'mnuVolumeOffsets
        '
        Me.mnuVolumeOffsets.Name = "mnuVolumeOffsets"
        Me.mnuVolumeOffsets.Size = New System.Drawing.Size(221, 22)
        Me.mnuVolumeOffsets.Text = "&Volume Offsets..."
        '
        'mnuSystemBar1
        '
        Me.mnuSystemBar1.Name = "mnuSystemBar1"
        Me.mnuSystemBar1.Size = New System.Drawing.Size(218, 6)
        '
        'mnuStaticCache
        '
        Me.mnuStaticCache.Name = "mnuStaticCache"
        Me.mnuStaticCache.Size = New System.Drawing.Size(221, 22)
        Me.mnuStaticCache.Text = "&Phone Book..."
        '
        'mnuGroupCache
        '
        Me.mnuGroupCache.Name = "mnuGroupCache"
        Me.mnuGroupCache.Size = New System.Drawing.Size(221, 22)
        Me.mnuGroupCache.Text = "&Audio Groups..."
        '
        'mnuGroupMember
        '
        Me.mnuGroupMember.Name = "mnuGroupMember"
        Me.mnuGroupMember.Size = New System.Drawing.Size(221, 22)
        Me.mnuGroupMember.Text = "Audio Group &Membership..."
        '
        'mnuCIDRinging
        '
        Me.mnuCIDRinging.Name = "mnuCIDRinging"
        Me.mnuCIDRinging.Size = New System.Drawing.Size(221, 22)
        Me.mnuCIDRinging.Text = "&CID Ringing..."
        '
        'mnuCodeTranslation
        '
        Me.mnuCodeTranslation.Name = "mnuCodeTranslation"
        Me.mnuCodeTranslation.Size = New System.Drawing.Size(221, 22)
        Me.mnuCodeTranslation.Text = "Code &Translation..."
        '
        'mnuControlGroups
        '
        Me.mnuControlGroups.Name = "mnuControlGroups"
        Me.mnuControlGroups.Size = New System.Drawing.Size(221, 22)
        Me.mnuControlGroups.Text = "C&ontrol Groups..."
        '
        'mnuConflicts
        '
        Me.mnuConflicts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAllConflicts, Me.mnuConflictsBar1, Me.mnuDialCodeLengthConflicts, Me.mnuDialCodeConflicts, Me.mnuIPConflicts, Me.mnuSIPConflicts, Me.mnuConflictsBar2, Me.mnuFeatureDefs, Me.mnuConflictsBar3, Me.mnuDeviceCleanup})
        Me.mnuConflicts.Name = "mnuConflicts"
        Me.mnuConflicts.Size = New System.Drawing.Size(66, 19)
        Me.mnuConflicts.Text = "Co&nflicts"
        '
        'mnuAllConflicts
        '
        Me.mnuAllConflicts.Name = "mnuAllConflicts"
        Me.mnuAllConflicts.Size = New System.Drawing.Size(203, 22)
        Me.mnuAllConflicts.Text = "View &All Conflicts..."
        '
        'mnuConflictsBar1
        '
        Me.mnuConflictsBar1.Name = "mnuConflictsBar1"
        Me.mnuConflictsBar1.Size = New System.Drawing.Size(200, 6)
        '
        'mnuDialCodeLengthConflicts
        '
        Me.mnuDialCodeLengthConflicts.Name = "mnuDialCodeLengthConflicts"
        Me.mnuDialCodeLengthConflicts.Size = New System.Drawing.Size(203, 22)
        Me.mnuDialCodeLengthConflicts.Text = "Dial Code &Lengths..."
        '
        'mnuDialCodeConflicts
        '
        Me.mnuDialCodeConflicts.Name = "mnuDialCodeConflicts"
        Me.mnuDialCodeConflicts.Size = New System.Drawing.Size(203, 22)
        Me.mnuDialCodeConflicts.Text = "&Dial Code Conflicts..."
        '
        'mnuIPConflicts
        '
        Me.mnuIPConflicts.Name = "mnuIPConflicts"
        Me.mnuIPConflicts.Size = New System.Drawing.Size(203, 22)
        Me.mnuIPConflicts.Text = "&IP Address Conflicts..."
        '
        'mnuSIPConflicts
        '
        Me.mnuSIPConflicts.Name = "mnuSIPConflicts"
        Me.mnuSIPConflicts.Size = New System.Drawing.Size(203, 22)
        Me.mnuSIPConflicts.Text = "&SIP Address Conflicts..."
        '
        'mnuConflictsBar2
        '
        Me.mnuConflictsBar2.Name = "mnuConflictsBar2"
        Me.mnuConflictsBar2.Size = New System.Drawing.Size(200, 6)
        '
        'mnuFeatureDefs
        '
        Me.mnuFeatureDefs.Name = "mnuFeatureDefs"
        Me.mnuFeatureDefs.Size = New System.Drawing.Size(203, 22)
        Me.mnuFeatureDefs.Text = "Unrecognized Features..."
        '
        'mnuConflictsBar3
        '
        Me.mnuConflictsBar3.Name = "mnuConflictsBar3"
        Me.mnuConflictsBar3.Size = New System.Drawing.Size(200, 6)
        '
        'mnuDeviceCleanup
        '
        Me.mnuDeviceCleanup.Name = "mnuDeviceCleanup"
        Me.mnuDeviceCleanup.Size = New System.Drawing.Size(203, 22)
        Me.mnuDeviceCleanup.Text = "Device &Cleanup..."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 19)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(116, 22)
        Me.mnuAbout.Text = "&About..."
        '
        'BoxContextMenu
        '
        Me.BoxContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBoxContextScan, Me.mnuBoxContextReset, Me.mnuBoxContextUpdate, Me.mnuBoxContextBar1, Me.mnuBoxContextVerify, Me.mnuBoxContextBar2, Me.mnuBoxContextRecovery, Me.mnuBoxContextReplace, Me.mnuBoxContextBar3, Me.mnuBoxContextShutdown, Me.mnuBoxContextBar4, Me.mnuBoxContextAssignIP, Me.mnuBoxContextFirmware, Me.mnuBoxContextBar5, Me.mnuBoxContextRemove, Me.mnuBoxContextRemoveIgnore, Me.mnuBoxContextBar6, Me.mnuBoxContextViewFiles})
        Me.BoxContextMenu.Name = "BoxContextMenu"
        Me.BoxContextMenu.Size = New System.Drawing.Size(182, 304)
        '
        'mnuBoxContextScan
        '
        Me.mnuBoxContextScan.Name = "mnuBoxContextScan"
        Me.mnuBoxContextScan.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextScan.Text = "&Scan Device"
        '
        'mnuBoxContextReset
        '
        Me.mnuBoxContextReset.Name = "mnuBoxContextReset"
        Me.mnuBoxContextReset.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextReset.Text = "&Reset Device"
        '
        'mnuBoxContextUpdate
        '
        Me.mnuBoxContextUpdate.Name = "mnuBoxContextUpdate"
        Me.mnuBoxContextUpdate.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextUpdate.Text = "&Update Device"
        '
        'mnuBoxContextBar1
        '
        Me.mnuBoxContextBar1.Name = "mnuBoxContextBar1"
        Me.mnuBoxContextBar1.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextVerify
        '
        Me.mnuBoxContextVerify.Name = "mnuBoxContextVerify"
        Me.mnuBoxContextVerify.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextVerify.Text = "&Verify Device..."
        '
        'mnuBoxContextBar2
        '
        Me.mnuBoxContextBar2.Name = "mnuBoxContextBar2"
        Me.mnuBoxContextBar2.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextRecovery
        '
        Me.mnuBoxContextRecovery.Name = "mnuBoxContextRecovery"
        Me.mnuBoxContextRecovery.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextRecovery.Text = "Re&cover Device..."
        '
        'mnuBoxContextReplace
        '
        Me.mnuBoxContextReplace.Name = "mnuBoxContextReplace"
        Me.mnuBoxContextReplace.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextReplace.Text = "Replace Device..."
        '
        'mnuBoxContextBar3
        '
        Me.mnuBoxContextBar3.Name = "mnuBoxContextBar3"
        Me.mnuBoxContextBar3.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextShutdown
        '
        Me.mnuBoxContextShutdown.Name = "mnuBoxContextShutdown"
        Me.mnuBoxContextShutdown.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextShutdown.Text = "Shut &Down Device..."
        '
        'mnuBoxContextBar4
        '
        Me.mnuBoxContextBar4.Name = "mnuBoxContextBar4"
        Me.mnuBoxContextBar4.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextAssignIP
        '
        Me.mnuBoxContextAssignIP.Name = "mnuBoxContextAssignIP"
        Me.mnuBoxContextAssignIP.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextAssignIP.Text = "&Assign IP Address..."
        '
        'mnuBoxContextFirmware
        '
        Me.mnuBoxContextFirmware.Name = "mnuBoxContextFirmware"
        Me.mnuBoxContextFirmware.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextFirmware.Text = "&Program Firmware..."
        '
        'mnuBoxContextBar5
        '
        Me.mnuBoxContextBar5.Name = "mnuBoxContextBar5"
        Me.mnuBoxContextBar5.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextRemove
        '
        Me.mnuBoxContextRemove.Name = "mnuBoxContextRemove"
        Me.mnuBoxContextRemove.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextRemove.Text = "Re&move Device"
        '
        'mnuBoxContextRemoveIgnore
        '
        Me.mnuBoxContextRemoveIgnore.Name = "mnuBoxContextRemoveIgnore"
        Me.mnuBoxContextRemoveIgnore.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextRemoveIgnore.Text = "R&emove And Ignore"
        '
        'mnuBoxContextBar6
        '
        Me.mnuBoxContextBar6.Name = "mnuBoxContextBar6"
        Me.mnuBoxContextBar6.Size = New System.Drawing.Size(178, 6)
        '
        'mnuBoxContextViewFiles
        '
        Me.mnuBoxContextViewFiles.Name = "mnuBoxContextViewFiles"
        Me.mnuBoxContextViewFiles.Size = New System.Drawing.Size(181, 22)
        Me.mnuBoxContextViewFiles.Text = "View Cached &Files..."
        '
        'DefaultContextMenu
        '
        Me.DefaultContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExpandNode, Me.mnuCollapseNode, Me.mnuCollapseChildren, Me.mnuDefaultContextBar1, Me.mnuExpandTree, Me.mnuCollapseTree, Me.mnuDefaultContextBar2, Me.mnuViewSubnets, Me.mnuDefaultContextBar3, Me.mnuRebuildTree})
        Me.DefaultContextMenu.Name = "DefaultContextMenu"
        Me.DefaultContextMenu.Size = New System.Drawing.Size(177, 176)
        '
        'mnuExpandNode
        '
        Me.mnuExpandNode.Name = "mnuExpandNode"
        Me.mnuExpandNode.Size = New System.Drawing.Size(176, 22)
        Me.mnuExpandNode.Text = "E&xpand Node"
        '
        'mnuCollapseNode
        '
        Me.mnuCollapseNode.Name = "mnuCollapseNode"
        Me.mnuCollapseNode.Size = New System.Drawing.Size(176, 22)
        Me.mnuCollapseNode.Text = "C&ollapse Node"
        '
        'mnuCollapseChildren
        '
        Me.mnuCollapseChildren.Name = "mnuCollapseChildren"
        Me.mnuCollapseChildren.Size = New System.Drawing.Size(176, 22)
        Me.mnuCollapseChildren.Text = "Collapse Chil&dren"
        '
        'mnuDefaultContextBar1
        '
        Me.mnuDefaultContextBar1.Name = "mnuDefaultContextBar1"
        Me.mnuDefaultContextBar1.Size = New System.Drawing.Size(173, 6)
        '
        'mnuExpandTree
        '
        Me.mnuExpandTree.Name = "mnuExpandTree"
        Me.mnuExpandTree.Size = New System.Drawing.Size(176, 22)
        Me.mnuExpandTree.Text = "&Expand Entire Tree"
        '
        'mnuCollapseTree
        '
        Me.mnuCollapseTree.Name = "mnuCollapseTree"
        Me.mnuCollapseTree.Size = New System.Drawing.Size(176, 22)
        Me.mnuCollapseTree.Text = "&Collapse Entire Tree"
        '
        'mnuDefaultContextBar2
        '
        Me.mnuDefaultContextBar2.Name = "mnuDefaultContextBar2"
        Me.mnuDefaultContextBar2.Size = New System.Drawing.Size(173, 6)
        '
        'mnuViewSubnets
        '
        Me.mnuViewSubnets.Name = "mnuViewSubnets"
        Me.mnuViewSubnets.Size = New System.Drawing.Size(176, 22)
        Me.mnuViewSubnets.Text = "View &Subnets"
        '
        'mnuDefaultContextBar3
        '
        Me.mnuDefaultContextBar3.Name = "mnuDefaultContextBar3"
        Me.mnuDefaultContextBar3.Size = New System.Drawing.Size(173, 6)
        '
        'mnuRebuildTree
        '
        Me.mnuRebuildTree.Name = "mnuRebuildTree"
        Me.mnuRebuildTree.Size = New System.Drawing.Size(176, 22)
        Me.mnuRebuildTree.Text = "&Rebuild Device Tree"
        '
        'JobInfoImages
        '
        Me.JobInfoImages.ImageStream = CType(resources.GetObject("JobInfoImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.JobInfoImages.TransparentColor = System.Drawing.Color.Transparent
        Me.JobInfoImages.Images.SetKeyName(0, "ExportLarge")
        Me.JobInfoImages.Images.SetKeyName(1, "ExportSmall")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsButtonNetworks, Me.tsButtonJobInfo, Me.tsSeparator1, Me.tsButtonSave, Me.tsSeparator2, Me.tsButtonScan, Me.tsButtonUpdate, Me.tsButtonReset, Me.tsButtonAssignIP, Me.tsSeparator3, Me.tsButtonStaticCache, Me.tsButtonGroupCache, Me.tsButtonGroupMember, Me.tsButtonControlGroups, Me.tsSeparator4, Me.tsButtonSecurity, Me.tsSeparator5, Me.tsButtonConflicts, Me.tsButtonCleanup})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 23)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(770, 39)
        Me.ToolStrip1.TabIndex = 9
        '
        'tsButtonNetworks
        '
        Me.tsButtonNetworks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonNetworks.Image = CType(resources.GetObject("tsButtonNetworks.Image"), System.Drawing.Image)
        Me.tsButtonNetworks.Name = "tsButtonNetworks"
        Me.tsButtonNetworks.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonNetworks.ToolTipText = "Networks"
        '
        'tsButtonJobInfo
        '
        Me.tsButtonJobInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonJobInfo.Image = CType(resources.GetObject("tsButtonJobInfo.Image"), System.Drawing.Image)
        Me.tsButtonJobInfo.Name = "tsButtonJobInfo"
        Me.tsButtonJobInfo.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonJobInfo.ToolTipText = "Job Information"
        '
        'tsSeparator1
        '
        Me.tsSeparator1.Name = "tsSeparator1"
        Me.tsSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'tsButtonSave
        '
        Me.tsButtonSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonSave.Image = CType(resources.GetObject("tsButtonSave.Image"), System.Drawing.Image)
        Me.tsButtonSave.Name = "tsButtonSave"
        Me.tsButtonSave.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonSave.ToolTipText = "Save Snapshot"
        '
        'tsSeparator2
        '
        Me.tsSeparator2.Name = "tsSeparator2"
        Me.tsSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'tsButtonScan
        '
        Me.tsButtonScan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonScan.DropDownButtonWidth = 18
        Me.tsButtonScan.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTSScanAll, Me.mnuTSScanMissing})
        Me.tsButtonScan.Image = CType(resources.GetObject("tsButtonScan.Image"), System.Drawing.Image)
        Me.tsButtonScan.Name = "tsButtonScan"
        Me.tsButtonScan.Size = New System.Drawing.Size(55, 36)
        Me.tsButtonScan.ToolTipText = "Scan"
        '
        'mnuTSScanAll
        '
        Me.mnuTSScanAll.Image = CType(resources.GetObject("mnuTSScanAll.Image"), System.Drawing.Image)
        Me.mnuTSScanAll.Name = "mnuTSScanAll"
        Me.mnuTSScanAll.Size = New System.Drawing.Size(186, 22)
        Me.mnuTSScanAll.Text = "Scan All Devices"
        Me.mnuTSScanAll.ToolTipText = "Scan All Devices"
        '
        'mnuTSScanMissing
        '
        Me.mnuTSScanMissing.Image = CType(resources.GetObject("mnuTSScanMissing.Image"), System.Drawing.Image)
        Me.mnuTSScanMissing.Name = "mnuTSScanMissing"
        Me.mnuTSScanMissing.Size = New System.Drawing.Size(186, 22)
        Me.mnuTSScanMissing.Text = "Scan Missing Devices"
        Me.mnuTSScanMissing.ToolTipText = "Scan Missing Devices"
        '
        'tsButtonUpdate
        '
        Me.tsButtonUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonUpdate.Image = CType(resources.GetObject("tsButtonUpdate.Image"), System.Drawing.Image)
        Me.tsButtonUpdate.Name = "tsButtonUpdate"
        Me.tsButtonUpdate.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonUpdate.ToolTipText = "Update Changed Devices"
        '
        'tsButtonReset
        '
        Me.tsButtonReset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonReset.Image = CType(resources.GetObject("tsButtonReset.Image"), System.Drawing.Image)
        Me.tsButtonReset.Name = "tsButtonReset"
        Me.tsButtonReset.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonReset.ToolTipText = "Reset Updated Devices"
        '
        'tsButtonAssignIP
        '
        Me.tsButtonAssignIP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonAssignIP.Image = CType(resources.GetObject("tsButtonAssignIP.Image"), System.Drawing.Image)
        Me.tsButtonAssignIP.Name = "tsButtonAssignIP"
        Me.tsButtonAssignIP.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonAssignIP.ToolTipText = "Assign IP Addresses"
        '
        'tsSeparator3
        '
        Me.tsSeparator3.Name = "tsSeparator3"
        Me.tsSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'tsButtonStaticCache
        '
        Me.tsButtonStaticCache.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonStaticCache.Image = CType(resources.GetObject("tsButtonStaticCache.Image"), System.Drawing.Image)
        Me.tsButtonStaticCache.Name = "tsButtonStaticCache"
        Me.tsButtonStaticCache.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonStaticCache.ToolTipText = "Phone Book"
        '
        'tsButtonGroupCache
        '
        Me.tsButtonGroupCache.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonGroupCache.Image = CType(resources.GetObject("tsButtonGroupCache.Image"), System.Drawing.Image)
        Me.tsButtonGroupCache.Name = "tsButtonGroupCache"
        Me.tsButtonGroupCache.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonGroupCache.ToolTipText = "Audio Groups"
        '
        'tsButtonGroupMember
        '
        Me.tsButtonGroupMember.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonGroupMember.Image = CType(resources.GetObject("tsButtonGroupMember.Image"), System.Drawing.Image)
        Me.tsButtonGroupMember.Name = "tsButtonGroupMember"
        Me.tsButtonGroupMember.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonGroupMember.ToolTipText = "Audio Group Membership"
        '
        'tsButtonControlGroups
        '
        Me.tsButtonControlGroups.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonControlGroups.Image = CType(resources.GetObject("tsButtonControlGroups.Image"), System.Drawing.Image)
        Me.tsButtonControlGroups.Name = "tsButtonControlGroups"
        Me.tsButtonControlGroups.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonControlGroups.ToolTipText = "Control Groups"
        '
        'tsSeparator4
        '
        Me.tsSeparator4.Name = "tsSeparator4"
        Me.tsSeparator4.Size = New System.Drawing.Size(6, 39)
        '
        'tsButtonSecurity
        '
        Me.tsButtonSecurity.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonSecurity.Image = CType(resources.GetObject("tsButtonSecurity.Image"), System.Drawing.Image)
        Me.tsButtonSecurity.Name = "tsButtonSecurity"
        Me.tsButtonSecurity.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonSecurity.ToolTipText = "Security and Permissions"
        '
        'tsSeparator5
        '
        Me.tsSeparator5.Name = "tsSeparator5"
        Me.tsSeparator5.Size = New System.Drawing.Size(6, 39)
        '
        'tsButtonConflicts
        '
        Me.tsButtonConflicts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonConflicts.Image = CType(resources.GetObject("tsButtonConflicts.Image"), System.Drawing.Image)
        Me.tsButtonConflicts.Name = "tsButtonConflicts"
        Me.tsButtonConflicts.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonConflicts.ToolTipText = "View All Conflicts"
        '
        'tsButtonCleanup
        '
        Me.tsButtonCleanup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonCleanup.Image = CType(resources.GetObject("tsButtonCleanup.Image"), System.Drawing.Image)
        Me.tsButtonCleanup.Name = "tsButtonCleanup"
        Me.tsButtonCleanup.Size = New System.Drawing.Size(36, 36)
        Me.tsButtonCleanup.ToolTipText = "Device Cleanup"
        '
        'JobStatusStrip
        '
        Me.JobStatusStrip.Dock = System.Windows.Forms.DockStyle.Top
        Me.JobStatusStrip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.JobStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdJobClear, Me.lblJobInfo, Me.lblJobUpload})
        Me.JobStatusStrip.Location = New System.Drawing.Point(0, 62)
        Me.JobStatusStrip.Name = "JobStatusStrip"
        Me.JobStatusStrip.Size = New System.Drawing.Size(770, 28)
        Me.JobStatusStrip.SizingGrip = False
        Me.JobStatusStrip.TabIndex = 10
        '
        'cmdJobClear
        '
        Me.cmdJobClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdJobClear.Image = My.Resources.Resources.BlackXSmall
        Me.cmdJobClear.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdJobClear.Name = "cmdJobClear"
        Me.cmdJobClear.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.cmdJobClear.ShowDropDownArrow = False
        Me.cmdJobClear.Size = New System.Drawing.Size(24, 26)
        Me.cmdJobClear.ToolTipText = "Clear Job Information"
        '
        'lblJobInfo
        '
        Me.lblJobInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblJobInfo.ForeColor = System.Drawing.Color.Black
        Me.lblJobInfo.IsLink = True
        Me.lblJobInfo.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblJobInfo.Name = "lblJobInfo"
        Me.lblJobInfo.Padding = New System.Windows.Forms.Padding(5)
        Me.lblJobInfo.Size = New System.Drawing.Size(93, 23)
        Me.lblJobInfo.Text = "Job Information"
        '
        'lblJobUpload
        '
        Me.lblJobUpload.ForeColor = System.Drawing.Color.Black
        Me.lblJobUpload.Image = My.Resources.Resources.InfoSmall
        Me.lblJobUpload.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblJobUpload.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.lblJobUpload.Name = "lblJobUpload"
        Me.lblJobUpload.Size = New System.Drawing.Size(638, 23)
        Me.lblJobUpload.Spring = True
        Me.lblJobUpload.Text = " Last Upload : None"
        Me.lblJobUpload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblJobUpload.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelSecure, Me.StatusLabelProtocols, Me.StatusLabelMain, Me.StatusLabelNetwork})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 521)
        Me.MainStatusStrip.Name = "MainStatusStrip"
        Me.MainStatusStrip.Size = New System.Drawing.Size(770, 28)
        Me.MainStatusStrip.TabIndex = 11
        '
        'StatusLabelSecure
        '
        Me.StatusLabelSecure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StatusLabelSecure.Image = My.Resources.Resources.LockGraySmall
        Me.StatusLabelSecure.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StatusLabelSecure.Name = "StatusLabelSecure"
        Me.StatusLabelSecure.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusLabelSecure.Size = New System.Drawing.Size(24, 23)
        '
        'StatusLabelProtocols
        '
        Me.StatusLabelProtocols.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StatusLabelProtocols.Image = My.Resources.Resources.ShieldGraySmall
        Me.StatusLabelProtocols.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StatusLabelProtocols.Name = "StatusLabelProtocols"
        Me.StatusLabelProtocols.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusLabelProtocols.Size = New System.Drawing.Size(24, 23)
        '
        'StatusLabelMain
        '
        Me.StatusLabelMain.Margin = New System.Windows.Forms.Padding(2, 3, 0, 2)
        Me.StatusLabelMain.Name = "StatusLabelMain"
        Me.StatusLabelMain.Padding = New System.Windows.Forms.Padding(4)
        Me.StatusLabelMain.Size = New System.Drawing.Size(651, 23)
        Me.StatusLabelMain.Spring = True
        Me.StatusLabelMain.Text = "Ready"
        Me.StatusLabelMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusLabelNetwork
        '
        Me.StatusLabelNetwork.IsLink = True
        Me.StatusLabelNetwork.Margin = New System.Windows.Forms.Padding(2, 3, 0, 2)
        Me.StatusLabelNetwork.Name = "StatusLabelNetwork"
        Me.StatusLabelNetwork.Padding = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.StatusLabelNetwork.Size = New System.Drawing.Size(52, 23)
        Me.StatusLabelNetwork.Text = "Network"
        '
        'SCMain
        '
        Me.SCMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SCMain.Location = New System.Drawing.Point(0, 90)
        Me.SCMain.Name = "SCMain"
        '
        'SCMain.Panel1
        '
        Me.SCMain.Panel1.Controls.Add(Me.SCItems)
        Me.SCMain.Panel1.Padding = New System.Windows.Forms.Padding(2, 2, 0, 2)
        '
        'SCMain.Panel2
        '
        Me.SCMain.Panel2.Controls.Add(Me.MainTabControl)
        Me.SCMain.Panel2.Controls.Add(Me.listHW)
        Me.SCMain.Panel2.Padding = New System.Windows.Forms.Padding(0, 2, 2, 2)
        Me.SCMain.Size = New System.Drawing.Size(770, 431)
        Me.SCMain.SplitterDistance = DEF_SPLIT_DISTANCE
        Me.SCMain.TabIndex = 12
        Me.SCMain.Visible = False
        '
        'SCItems
        '
        Me.SCItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCItems.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SCItems.IsSplitterFixed = True
        Me.SCItems.Location = New System.Drawing.Point(2, 2)
        Me.SCItems.Name = "SCItems"
        Me.SCItems.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SCItems.Panel1
        '
        Me.SCItems.Panel1.Controls.Add(Me.SCNodes)
        '
        'SCItems.Panel2
        '
        Me.SCItems.Panel2MinSize = 35
        Me.SCItems.Size = New System.Drawing.Size(248, 427)
        Me.SCItems.SplitterDistance = 390
        Me.SCItems.SplitterWidth = 2
        Me.SCItems.TabIndex = 0
        '
        'SCNodes
        '
        Me.SCNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCNodes.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SCNodes.Location = New System.Drawing.Point(0, 0)
        Me.SCNodes.Name = "SCNodes"
        Me.SCNodes.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SCNodes.Panel1
        '
        Me.SCNodes.Panel1.Controls.Add(Me.treeHW)
        '
        'SCNodes.Panel2
        '
        Me.SCNodes.Panel2.Controls.Add(Me.SCLegend)
        Me.SCNodes.Size = New System.Drawing.Size(248, 390)
        Me.SCNodes.SplitterDistance = 202
        Me.SCNodes.SplitterWidth = 2
        Me.SCNodes.TabIndex = 4
        '
        'treeHW
        '
        Me.treeHW.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeHW.HideSelection = False
        Me.treeHW.Indent = 26
        Me.treeHW.Location = New System.Drawing.Point(0, 0)
        Me.treeHW.Name = "treeHW"
        Me.treeHW.Size = New System.Drawing.Size(248, 202)
        Me.treeHW.TabIndex = 3
        '
        'SCLegend
        '
        Me.SCLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCLegend.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SCLegend.IsSplitterFixed = True
        Me.SCLegend.Location = New System.Drawing.Point(0, 0)
        Me.SCLegend.Name = "SCLegend"
        Me.SCLegend.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SCLegend.Panel1
        '
        Me.SCLegend.Panel1.Controls.Add(Me.cmdLegend)
        '
        'SCLegend.Panel2
        '
        Me.SCLegend.Panel2.Controls.Add(Me.lvLegend)
        Me.SCLegend.Size = New System.Drawing.Size(248, 186)
        Me.SCLegend.SplitterDistance = 25
        Me.SCLegend.SplitterWidth = 2
        Me.SCLegend.TabIndex = 0
        '
        'cmdLegend
        '
        Me.cmdLegend.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmdLegend.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.cmdLegend.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLegend.Image = My.Resources.Resources.DownArrowMini
        Me.cmdLegend.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLegend.Location = New System.Drawing.Point(0, 0)
        Me.cmdLegend.Name = "cmdLegend"
        Me.cmdLegend.Size = New System.Drawing.Size(248, 25)
        Me.cmdLegend.TabIndex = 0
        Me.cmdLegend.Text = "Legend"
        '
        'lvLegend
        '
        Me.lvLegend.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColLegend})
        Me.lvLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvLegend.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvLegend.HideSelection = False
        Me.lvLegend.Location = New System.Drawing.Point(0, 0)
        Me.lvLegend.MultiSelect = False
        Me.lvLegend.Name = "lvLegend"
        Me.lvLegend.Size = New System.Drawing.Size(248, 159)
        Me.lvLegend.TabIndex = 2
        Me.lvLegend.UseCompatibleStateImageBehavior = False
        Me.lvLegend.View = System.Windows.Forms.View.Details
        '
        'ColLegend
        '
        Me.ColLegend.Text = ""
        Me.ColLegend.Width = 244
        '
        'MainTabControl
        '
        Me.MainTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTabControl.Location = New System.Drawing.Point(0, 2)
        Me.MainTabControl.Name = "MainTabControl"
        Me.MainTabControl.SelectedIndex = 0
        Me.MainTabControl.Size = New System.Drawing.Size(514, 427)
        Me.MainTabControl.TabIndex = 2
        Me.MainTabControl.Visible = False
        '
        'listHW
        '
        Me.listHW.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listHW.HideSelection = False
        Me.listHW.Location = New System.Drawing.Point(0, 2)
        Me.listHW.MultiSelect = False
        Me.listHW.Name = "listHW"
        Me.listHW.Size = New System.Drawing.Size(514, 427)
        Me.listHW.TabIndex = 1
        Me.listHW.UseCompatibleStateImageBehavior = False
        Me.listHW.View = System.Windows.Forms.View.List
        '
        'ProtocolContextMenu
        '
        Me.ProtocolContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSecureAdjustContext, Me.mnuProtocolSettings})
        Me.ProtocolContextMenu.Name = "ProtocolContextMenu"
        Me.ProtocolContextMenu.Size = New System.Drawing.Size(264, 48)
        '
        'mnuSecureAdjustContext
        '
        Me.mnuSecureAdjustContext.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuSecureAdjustContext.Name = "mnuSecureAdjustContext"
        Me.mnuSecureAdjustContext.Size = New System.Drawing.Size(263, 22)
        Me.mnuSecureAdjustContext.Text = "Adjust Communication Protocols..."
        '
        'mnuProtocolSettings
        '
        Me.mnuProtocolSettings.Name = "mnuProtocolSettings"
        Me.mnuProtocolSettings.Size = New System.Drawing.Size(263, 22)
        Me.mnuProtocolSettings.Text = "Communication Protocol Settings..."
        '
        'frmMaine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(770, 549)
        Me.Controls.Add(Me.SCMain)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Controls.Add(Me.JobStatusStrip)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "frmMaine"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "VIP-102B IP Solutions Setup Tool"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.BoxContextMenu.ResumeLayout(False)
        Me.DefaultContextMenu.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.JobStatusStrip.ResumeLayout(False)
        Me.JobStatusStrip.PerformLayout()
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.SCMain.Panel1.ResumeLayout(False)
        Me.SCMain.Panel2.ResumeLayout(False)
        CType(Me.SCMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SCMain.ResumeLayout(False)
        Me.SCItems.Panel1.ResumeLayout(False)
        Me.SCItems.Panel2.ResumeLayout(False)
        Me.SCItems.Panel2.PerformLayout()
        CType(Me.SCItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SCItems.ResumeLayout(False)
        Me.SCNodes.Panel1.ResumeLayout(False)
        Me.SCNodes.Panel2.ResumeLayout(False)
        CType(Me.SCNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SCNodes.ResumeLayout(False)
        Me.SCLegend.Panel1.ResumeLayout(False)
        Me.SCLegend.Panel2.ResumeLayout(False)
        CType(Me.SCLegend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SCLegend.ResumeLayout(False)
        Me.ProtocolContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
