' Builds and maintains the main window's hardware tree and the right-hand pane beside it. Box
' records from the database are arranged as subnet (or Miscellaneous), device-type and box nodes,
' and the box context menu is enabled from a box's record. SetupHWTree rebuilds or updates the
' tree. RefreshDisplay and RefreshDeviceDataSource marshal onto the UI thread and call it, and
' RefreshDisplay then calls SetupDisplayForNode to show either a tab page for the node in
' m_CurrNodeKey or a list of that node's children. Node kinds are told apart only by key prefixes
' (BuildBoxKey, BuildDeviceKey, BuildSubnetKey, MISC_KEY), so every node name must come from those
' builders. Box nodes carry a clsNodeInfo in Tag and list items carry clones of it, so
' SetBoxNodeInfo updates both copies.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Windows.Forms
Imports System.Linq
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports Nortavio.Common
Imports System.Collections.Generic
Imports System.Drawing

Partial Class frmMaine
    Inherits Form

#Region "  private data "

    'Inhibit box click processing

    'self maintained tracker for selected node

    'tracker for list level in tree

    'tracker for list view items

    'to flag whether any config changes pending
    ' by extension this means the pending config changes havent yet been written

#End Region

#Region " menu items , controls "

#End Region

#Region "  box context menu "
    'Disable/enable context menu selections based on device type and scan condition
    Private Sub SetupBoxContextMenu(ByVal MacNum As String, ByVal FromTree As Boolean)

        ' Every menu decision is taken from the box's database record fetched below, not from the
        ' tree node's Tag, so the menu follows the stored scan state and device type even when the
        ' tree has not been refreshed yet.
        Dim DevTypeID As Integer
        Dim ScanState As Integer
        Dim FirmVers As Version
        Dim ToolVers As Version
        Dim ReqVers As Version
        Dim BoxItem As dbBox = Nothing
        Dim DevTypeItem As dbDevType = Nothing
        Dim GotBox As Boolean
        Dim WasRecovered As Boolean
        Dim SendRestart As Boolean

        ' Any exception is only traced, and menu items set before the failure keep the values
        ' given so far.
        Try

            'default to not available, make available based on action
            mnuBoxContextBar4.Visible = False
            ' Shutdown and its separator are hidden again on every call, and only the
            ' AllowShutdown branch shows them. Without this, a menu first opened on a box that
            ' allows shutdown would still show the item when later opened on one that does not.
            mnuBoxContextShutdown.Visible = False
            mnuBoxContextShutdown.Enabled = False

            ' Boxes_GetItem fills BoxItem ByRef and returns False when no record matches the MAC.
            ' In that case every box action is disabled and nothing else is evaluated.
            GotBox = dbAccess.Boxes_GetItem(BoxItem, MacNum)
            If Not GotBox Then

                mnuBoxContextReset.Enabled = False
                mnuBoxContextScan.Enabled = False
                mnuBoxContextVerify.Enabled = False
                mnuBoxContextUpdate.Enabled = False
                mnuBoxContextAssignIP.Enabled = False
                mnuBoxContextRecovery.Enabled = False
                mnuBoxContextReplace.Enabled = False
                mnuBoxContextFirmware.Enabled = False

            Else

                DevTypeID = BoxItem.DevType
                ScanState = BoxItem.ScanState
                WasRecovered = BoxItem.WasRecovered

                FirmVers = BoxItem.GetVersion
                ToolVers = BoxItem.GetToolVersion

                ' Reset, Scan and Verify depend on the scan state alone, so they are set even for
                ' a box whose device type is not chosen yet.
                mnuBoxContextReset.Enabled = DeviceInfo.StateAllowsReset(ScanState)
                mnuBoxContextScan.Enabled = DeviceInfo.StateAllowsSelectScan(ScanState)
                mnuBoxContextVerify.Enabled = DeviceInfo.StateAllowsVerification(ScanState)

                ' While configuration edits are unsaved and the menu was opened from the tree,
                ' Update is offered whatever the scan state, so the pending edits can still be
                ' written. SetupDisplayForNode clears this flag whenever another node is shown.
                If m_ChangesPending And FromTree Then
                    mnuBoxContextUpdate.Enabled = True
                Else
                    mnuBoxContextUpdate.Enabled = DeviceInfo.StateAllowsUpdate(ScanState)
                End If

                ' A negative device type means none is selected. DEVINFO is only indexed in the
                ' Else branch, and all four type-dependent actions stay disabled here.
                If DevTypeID < 0 Then 'blank dev type not selected

                    mnuBoxContextAssignIP.Enabled = False
                    mnuBoxContextRecovery.Enabled = False
                    mnuBoxContextReplace.Enabled = False
                    mnuBoxContextFirmware.Enabled = False

                Else

                    ' Fixed-network device types never offer Assign IP. For the others, the scan
                    ' state decides.
                    If DEVINFO(DevTypeID).FixedNetwork Then
                        mnuBoxContextAssignIP.Enabled = False
                    Else
                        mnuBoxContextAssignIP.Enabled = DeviceInfo.StateAllowsAssignIP(ScanState)
                    End If

                    ' Sample devices, recognised by MAC, get neither Recovery nor Firmware.
                    ' Because the shutdown check sits in the Else branch, Shutdown also stays
                    ' hidden for them.
                    If DeviceInfo.IsSampleDevice(MacNum) Then

                        mnuBoxContextRecovery.Enabled = False
                        mnuBoxContextFirmware.Enabled = False

                    Else

                        ' Each of these actions is gated first by the device type's capability and
                        ' only then by the scan state. For Recovery, whether the box was already
                        ' recovered is also passed in.
                        If Not DEVINFO(DevTypeID).AllowRecovery Then
                            mnuBoxContextRecovery.Enabled = False
                        Else
                            mnuBoxContextRecovery.Enabled = _
                                DeviceInfo.StateAllowsRecovery(ScanState, WasRecovered)
                        End If

                        If Not DEVINFO(DevTypeID).AllowProgramFirmware Then
                            mnuBoxContextFirmware.Enabled = False
                        Else
                            mnuBoxContextFirmware.Enabled = DeviceInfo.StateAllowsFirmware(ScanState)
                        End If

                        If DEVINFO(DevTypeID).AllowShutdown Then
                            mnuBoxContextBar4.Visible = True
                            mnuBoxContextShutdown.Visible = True
                            mnuBoxContextShutdown.Enabled = DeviceInfo.StateAllowsCommandShell(ScanState)
                        End If

                    End If

                    ' Replace is enabled only when every check passes: scan state 4 (working);
                    ' VersFuncs.MeetsVersion of WhoAmIVers against the box's tool version with the
                    ' third argument False; the device type record is found; and the box firmware
                    ' meets that type's required version. Any failed check leaves SendRestart
                    ' False.
                    SendRestart = False
                    If ScanState = 4 Then 'DEVSCAN_WORKING
                        If VersFuncs.MeetsVersion(WhoAmIVers, ToolVers, False) Then
                            If dbAccess.DevTypes_GetItem(DevTypeID, DevTypeItem) Then
                                ReqVers = DevTypeItem.GetReqVersion
                                If VersFuncs.MeetsVersion(FirmVers, ReqVers) Then
                                    SendRestart = True
                                End If
                            End If
                        End If
                    End If
                    mnuBoxContextReplace.Enabled = SendRestart

                End If

            End If

        Catch ex As Exception
            ' Errors while building the menu are only traced; the menu still opens with whatever
            ' states were reached.
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

#Region "  set displayed info "

    'Setup display lists, call this sub to update method for no node key
    Private Function SetupDisplayForNode(ByVal NodeKey As String) As Boolean

        ' Same as the two-argument form with an empty initial tab, and any exception there is
        ' traced here and reported as False.
        Dim Result As Boolean = False

        Try
            Result = SetupDisplayForNode(NodeKey, "")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result

    End Function

    'Setup display lists, optionally specifying initial tab
    Private Function SetupDisplayForNode(ByVal NodeKey As String, _
        ByVal InitialTab As String) As Boolean

        ' Chooses one of three right-pane layouts from NodeKey. With no node for the key, the pane
        ' is cleared and the empty list is shown. A box node gets the tab control. Any other node
        ' gets a list of its children. m_CurrNodeKey is set in each branch (to "" in the first),
        ' and RefreshDisplay relies on it to find the node again later.
        Dim ExistTreeNode As TreeNode = Nothing
        Dim ChildKey As String = ""
        Dim CountDevices As Integer
        Dim NewListItem As ListViewItem
        Dim Result As Boolean

        Try

            Result = False
            ExistTreeNode = Nothing

            ExistTreeNode = m_TreeNodes.GetNode(NodeKey)

            ' Pending changes are dropped on every switch, whichever branch follows, so the Update
            ' override in SetupBoxContextMenu only applies to the node whose page recorded them.
            SetChangesPending(False)

            If ExistTreeNode Is Nothing Then 'no custom info from selected node

                ' With no current node, CloseCurrentForm closes the open page and the list is
                ' emptied, leaving the pane blank.
                m_CurrNodeKey = ""
                CloseCurrentForm()
                m_ListTracker.ClearList()

                listHW.Visible = True
                MainTabControl.Visible = False

                Result = True

            ElseIf IsBoxNode(NodeKey) Then 'show properties in tab control

                ' For a box the list is emptied and the tabs are prepared with InitialTab before
                ' the box's information is loaded into them. RefreshDisplay passes the tab that
                ' was open so the same page comes back.
                m_ListTracker.ClearList()

                m_CurrNodeKey = NodeKey

                SetupTabsForBox(NodeKey, InitialTab)

                listHW.Visible = False
                MainTabControl.Visible = True

                SetupInfoForBox(NodeKey)

                Result = True

            Else 'save node key, save selected child, setup list view

                ' For subnet and device nodes the list mirrors the node's direct children. The key
                ' of the first selected item is remembered so that, after the list is rebuilt, the
                ' item with the same name is selected again. For example, a selected box still
                ' under the same device node stays selected after a refresh.
                listHW.Visible = True
                MainTabControl.Visible = False

                'save current selected child
                If listHW.Items.Count > 0 Then
                    If listHW.SelectedItems.Count > 0 Then
                        ChildKey = listHW.SelectedItems(0).Name
                    End If
                End If

                ' BeginUpdate holds painting while all items are replaced; it is matched by
                ' EndUpdate here and again in Finally.
                listHW.BeginUpdate()
                m_ListTracker.ClearList()

                m_CurrNodeKey = NodeKey

                ' Only a device node's children are boxes, so only at that level are item Tags
                ' copied and the count row added.
                Dim IsDeviceLevel As Boolean
                IsDeviceLevel = IsDeviceNode(NodeKey)

                For Each TestNode As TreeNode In ExistTreeNode.Nodes

                    NewListItem = New ListViewItem(TestNode.Text)
                    NewListItem.ImageIndex = TestNode.ImageIndex
                    NewListItem.Name = TestNode.Name
                    NewListItem.ForeColor = TestNode.ForeColor
                    If IsDeviceLevel Then
                        If Not TestNode.Tag Is Nothing Then
                            ' Each list item gets its own clone of the node's clsNodeInfo, so the
                            ' list and the tree hold separate objects. This is why SetBoxNodeInfo
                            ' has to update both.
                            NewListItem.Tag = CType(TestNode.Tag, clsNodeInfo).Clone
                        End If
                    End If

                    m_ListTracker.AddItem(NewListItem)

                    If NewListItem.Name = ChildKey Then
                        NewListItem.Selected = True
                    End If

                Next

                ' The count row is placed at index 0 with the COUNT_NODE_KEY name and the parent's
                ' image. The count is read from listHW after the children were added, so 1 child
                ' gives "1 device" and 3 give "3 devices". DoListSelect finds no tree node for
                ' this row, so opening it does nothing.
                If IsDeviceLevel Then

                    CountDevices = listHW.Items.Count
                    If CountDevices = 1 Then
                        NewListItem = New ListViewItem("1 device")
                    Else
                        NewListItem = New ListViewItem(CountDevices & " devices")
                    End If
                    NewListItem.Name = COUNT_NODE_KEY
                    NewListItem.ImageIndex = ExistTreeNode.ImageIndex
                    m_ListTracker.InsertItem(0, NewListItem)

                End If

                listHW.EndUpdate()

                Result = True

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs on every path, including the box and empty branches that never called
            ' BeginUpdate.
            listHW.EndUpdate()
        End Try

        Return Result

    End Function

#End Region

#Region "  check tree "

    ''' <summary>
    ''' Brings treeHW in line with the working box records and returns False if any step failed,
    ''' while still carrying on with the rest. Boxes are placed in two passes. Pass 1 takes every
    ''' record. A box whose VM parent has no node yet is deferred to lstHardError, and pass 2 places
    ''' it after the parents added in pass 1. If the parent still has no node in pass 2, the box is
    ''' placed under its own subnet and device nodes like any other box. Without ClearTreeFirst,
    ''' existing nodes are updated or moved in place.
    ''' </summary>
    Private Function SetupHWTree(ByVal ClearTreeFirst As Boolean) As Boolean

        Dim Result As Boolean
        Dim StoreIgnore As Boolean
        Dim HasNodes As Boolean

        Dim MacNum As String
        Dim DeviceName As String
        Dim IPAddr As String
        Dim DevTypeID As Integer
        Dim ScanState As Integer
        Dim WasVerified As Boolean
        Dim WasRecovered As Boolean
        Dim UpdateRequired As Boolean
        Dim ResetRequired As Boolean
        Dim FirmSuggest As Boolean

        Dim HaveIP As Boolean
        Dim ImageType As Integer
        Dim ImageDev As Integer

        Dim subText As String

        Dim boxKey As String
        Dim privNodeKey As String
        Dim subnetNodeKey As String
        Dim deviceNodeKey As String

        Dim BoxInfo As dbBox
        Dim nodeInfo As clsNodeInfo = Nothing
        Dim TestSubnet As dbSubnet
        Dim lstDisplayBoxes As List(Of dbBox) = Nothing
        Dim lstHardError As List(Of dbBox) = Nothing
        Dim lstWorkingBoxes As List(Of dbBox) = Nothing
        Dim lstDevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim lstVMLookup As Dictionary(Of String, String) = Nothing
        Dim numOneWay As VoipDeviceInfo.DeviceEnums.OneWayModes

        Dim nodeBox As TreeNode
        Dim nodeSub As TreeNode
        Dim nodeDev As TreeNode
        Dim VMNode As TreeNode
        Dim OldParent As TreeNode
        Dim OldSubnet As TreeNode
        Dim moveChilds As List(Of TreeNode)

        Dim CanSetBox As Boolean
        Dim ExpSubnets As Boolean
        Dim ExpDevices As Boolean
        Dim ExpBoxVM As Boolean
        Dim MovedBox As Boolean
        Dim ChangeParent As Boolean
        Dim PrivBoxKey As String
        Dim DeviceDesc As String
        Dim NumDisplayed As Integer
        Dim NumBusy As Integer
        Dim NumHardErr As Integer

        Dim CollapsedNodes As HashSet(Of String)

        Try

            Result = True
            ' The previous m_IgnoreClicks value is saved and restored in Finally, so a rebuild
            ' nested inside RefreshDisplay does not reset the flag its caller raised.
            StoreIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            NumDisplayed = 0
            NumBusy = 0
            NumHardErr = 0

            ' Fold state is captured before anything changes, including before a clear. Rebuilt
            ' and newly attached nodes are only auto-expanded when their key was not folded
            ' before, so a full rebuild keeps the user's collapsed branches.
            CollapsedNodes = GetCollapsedNodeKeys(treeHW.Nodes)

            treeHW.BeginUpdate()
            ' Sorting is switched off while nodes are added. The tree is sorted once in Finally,
            ' and only when it started empty.
            treeHW.Sorted = False

            'this can be called from startup and also to update for moved box,

            If ClearTreeFirst Then
                ' A full rebuild empties the list and the tree first. A failure of either is
                ' recorded in Result, but building continues.
                If Not m_ListTracker.ClearList Then
                    Result = False
                End If
                If Not m_TreeNodes.ClearTree() Then
                    Result = False
                End If
            End If

            ' HasNodes is set when the tree holds no nodes at this point, including right after
            ' the clear. It is the only case where Finally sorts the tree and scrolls to its first
            ' node.
            If treeHW.Nodes.Count = 0 Then
                HasNodes = True
            End If

            ' With no working boxes the tree is left untouched, and Finally still updates the
            ' status line with zero counts and checks the empty-tree layout.
            If dbAccess.Boxes_GetNumWorking() > 0 Then

                'get all the working boxes
                If Not dbAccess.Boxes_GetAll(lstDisplayBoxes, New BoxConditions()) Then
                    Result = False
                Else
                    ' NumDisplayed is the number of records returned. It is shown on the status
                    ' line even though boxes hidden for bad passwords are among them.
                    NumDisplayed = lstDisplayBoxes.Count
                End If

                'only proceed if finding working boxes
                If NumDisplayed > 0 Then

                    'these are only needed to find the corresponding parents from the vm info table
                    'and also the device image types
                    If Not dbAccess.DevTypes_GetAll(lstDevTypes) Then
                        Result = False
                    End If
                    ' The lookup maps a box's MAC to the MAC of its VM parent box (the value is
                    ' passed to BuildBoxKey below). A failed read leaves it Nothing, and every box
                    ' is then placed as a normal box.
                    If Not dbAccess.VMInfo_GetParentLookup(lstVMLookup) Then
                        Result = False
                    End If

                    moveChilds = New List(Of TreeNode)
                    lstHardError = New List(Of dbBox)

                    ' Example: VM box B with parent A arrives before A. Pass 1 finds no node for A
                    ' and defers B. Once A is added later in pass 1, pass 2 finds A's node and
                    ' puts B under it. If A never gets a node (for instance it is hidden as a
                    ' bad-password box), B goes under its device node in pass 2.
                    For LoopNum = 1 To 2

                        If LoopNum = 1 Then
                            lstWorkingBoxes = lstDisplayBoxes
                        Else
                            lstWorkingBoxes = lstHardError
                        End If

                        If Not (lstWorkingBoxes Is Nothing) Then

                            For Each BoxInfo In lstWorkingBoxes

                                ' All per-box flags, keys and node references are reset at the top
                                ' of each iteration, so nothing from the previous box carries into
                                ' this one.
                                CanSetBox = True
                                HaveIP = False
                                MovedBox = False
                                ExpBoxVM = False
                                ExpSubnets = False
                                ExpDevices = False
                                ChangeParent = False

                                privNodeKey = ""
                                boxKey = ""
                                subnetNodeKey = ""
                                deviceNodeKey = ""

                                nodeSub = Nothing
                                nodeDev = Nothing
                                nodeBox = Nothing
                                VMNode = Nothing
                                OldSubnet = Nothing
                                OldParent = Nothing
                                nodeInfo = Nothing
                                PrivBoxKey = String.Empty
                                moveChilds.Clear()

                                numOneWay = CType(0, DeviceEnums.OneWayModes)
                                MacNum = BoxInfo.MacNum

                                'get the parent from the vm table if a vm type
                                If Not lstVMLookup Is Nothing Then

                                    ' TryGetValue leaves PrivBoxKey empty or Nothing for boxes
                                    ' with no VM parent, and a blank value is treated as no
                                    ' parent.
                                    If lstVMLookup.TryGetValue(MacNum, PrivBoxKey) Then

                                        'check for already added parent if a vm type
                                        If Not String.IsNullOrWhiteSpace(PrivBoxKey) Then

                                            privNodeKey = BuildBoxKey(PrivBoxKey)
                                            VMNode = m_TreeNodes.GetNode(privNodeKey)

                                            ' Deferral happens only in pass 1. In pass 2 a missing
                                            ' parent simply leaves VMNode Nothing, so no box is
                                            ' deferred twice and pass 2 always ends.
                                            If LoopNum = 1 And VMNode Is Nothing Then
                                                CanSetBox = False
                                                lstHardError.Add(BoxInfo)
                                            End If

                                        End If

                                    End If

                                End If

                                If CanSetBox Then

                                    DevTypeID = BoxInfo.DevType
                                    IPAddr = BoxInfo.IPAddr
                                    ScanState = BoxInfo.ScanState
                                    DeviceName = BoxInfo.BoxName
                                    WasVerified = BoxInfo.WasVerified
                                    WasRecovered = BoxInfo.WasRecovered
                                    UpdateRequired = BoxInfo.UpdateRequired
                                    ResetRequired = BoxInfo.ResetRequired
                                    FirmSuggest = BoxInfo.FirmSuggest

                                    ' HaveIP comes from the device type's one-way mode. For
                                    ' Dual types, the box flag is used only when the type
                                    ' supports it globally; otherwise HaveIP keeps False from the
                                    ' reset. HaveIP is part of the device key, so one device type
                                    ' can appear as two device nodes under a subnet.
                                    numOneWay = DEVINFO.OneWayMode(DevTypeID)
                                    Select Case numOneWay

                                        Case DeviceEnums.OneWayModes.FixedOW
                                            HaveIP = True
                                        Case DeviceEnums.OneWayModes.FixedTB
                                            HaveIP = False
                                        Case DeviceEnums.OneWayModes.Dual
                                            If DEVINFO.SupportsOneWayGlobal(DevTypeID) Then
                                                HaveIP = BoxInfo.OneWayFlag
                                            End If

                                    End Select

                                    ' Unnamed boxes are shown under their MAC.
                                    If String.IsNullOrWhiteSpace(DeviceName) Then
                                        DeviceName = MacNum
                                    End If

                                    ' With HideBadPasswd set, boxes in scan state 8 (bad password)
                                    ' are only counted for the status line. No node is created or
                                    ' updated for them.
                                    If PASS_TRACK.HideBadPasswd And ScanState = 8 Then 'DEVSCAN_TIMEOUT_BADPASSWD Then
                                        NumHardErr = NumHardErr + 1
                                    Else

                                        'box has working info,
                                        'assign node keys, build subnet key and desc

                                        TestSubnet = Nothing
                                        ' Subnets are looked up only when the subnet view is on.
                                        ' With it off, or when no subnet contains the address, the
                                        ' box goes under the Miscellaneous node, whose text keeps
                                        ' its surrounding spaces.
                                        If m_ViewSubnets Then
                                            'find the outside address subnet if need be
                                            TestSubnet = dbAccess.Subnets_FindForAddress(IPAddr, True, m_SubnetLookup)
                                        End If

                                        If TestSubnet Is Nothing Then
                                            subnetNodeKey = MISC_KEY
                                            subText = " Miscellaneous "
                                        Else
                                            subnetNodeKey = BuildSubnetKey(TestSubnet.SubnetID)
                                            subText = TestSubnet.NameString
                                        End If

                                        DeviceDesc = String.Empty
                                        If Not lstDevTypes Is Nothing Then
                                            If lstDevTypes.ContainsKey(DevTypeID) Then
                                                DeviceDesc = lstDevTypes(DevTypeID).Description
                                            End If
                                        End If
                                        ' The description starts from the device type's database
                                        ' record (blank when the type is missing) and is completed
                                        ' by BuildDevTypeDesc with HaveIP, so a type's one-way and
                                        ' talk-back nodes can be labelled differently.
                                        DeviceDesc = DEVINFO.BuildDevTypeDesc(DeviceDesc, DevTypeID, HaveIP)

                                        'build device node id on HaveIP
                                        nodeSub = m_TreeNodes.GetNode(subnetNodeKey)
                                        ' The device key combines type, subnet key and HaveIP, so
                                        ' the same type in two subnets, or with both one-way
                                        ' states in one subnet, yields separate device nodes.
                                        deviceNodeKey = BuildDeviceKey(DevTypeID, subnetNodeKey, HaveIP)
                                        nodeDev = m_TreeNodes.GetNode(deviceNodeKey)
                                        boxKey = BuildBoxKey(MacNum)
                                        nodeBox = m_TreeNodes.GetNode(boxKey)

                                        'recheck if the box is already present, if so and the parent
                                        'node key is different then old and new are different parents

                                        If Not nodeBox Is Nothing Then

                                            ChangeParent = False
                                            ' An existing box node is moved when its current
                                            ' parent differs from where it now belongs: the VM
                                            ' parent node when one was found, else the device node
                                            ' for this subnet and type. Example: a box whose
                                            ' address moved from subnet S1 to S2 still sits under
                                            ' a device key built from S1, the new key is built
                                            ' from S2, so ChangeParent is set.
                                            OldParent = nodeBox.Parent

                                            If Not VMNode Is Nothing Then

                                                'current and new are both VMs, check if current parent
                                                ' is the same as the new
                                                If VMNode.Name <> OldParent.Name Then
                                                    ChangeParent = True
                                                End If

                                            Else 'no VM node yet

                                                'check if old parent name not the same as our device node
                                                If deviceNodeKey <> OldParent.Name Then
                                                    ChangeParent = True
                                                End If

                                            End If

                                            If ChangeParent Then

                                                'if the box already had a node and
                                                'the parent nodes are different, remove nodes from old path

                                                'store child nodes and remove parent
                                                If nodeBox.Nodes.Count > 0 Then

                                                    Dim mvtNode As TreeNode

                                                    ' The box's child nodes (its VM boxes) are detached
                                                    ' first and kept in moveChilds, to be attached again
                                                    ' once the box node is re-added. ToList copies the
                                                    ' collection because removing nodes changes it
                                                    ' during the loop.
                                                    For Each mvtNode In nodeBox.Nodes.Cast(Of TreeNode)().ToList()
                                                        moveChilds.Add(mvtNode)
                                                        If Not m_TreeNodes.RemoveNode(mvtNode) Then
                                                            Result = False
                                                        End If
                                                    Next

                                                End If

                                                If Not m_TreeNodes.RemoveNode(nodeBox) Then
                                                    Result = False
                                                Else
                                                    MovedBox = True

                                                    'box node gone,
                                                    'remove parent if a device node and has no devices now
                                                    If IsDeviceNode(OldParent.Name) Then

                                                        ' GetNodeCount(True) counts descendants at every
                                                        ' depth, so the old device node is removed only when
                                                        ' nothing at all is left under it.
                                                        If OldParent.GetNodeCount(True) = 0 Then

                                                            OldSubnet = OldParent.Parent

                                                            If m_TreeNodes.RemoveNode(OldParent) Then

                                                                'remove the subnet node too if need be
                                                                If IsSubnetNode(OldSubnet.Name) Then
                                                                    ' The old subnet is removed only when it is empty
                                                                    ' and the box is not headed back into that same
                                                                    ' subnet. In the same-subnet case, nodeSub was
                                                                    ' already fetched above and is reused below, so that
                                                                    ' node has to stay.
                                                                    If VMNode IsNot Nothing Or subnetNodeKey <> OldSubnet.Name Then
                                                                        If OldSubnet.GetNodeCount(True) = 0 Then
                                                                            If Not m_TreeNodes.RemoveNode(OldSubnet) Then
                                                                                Result = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                Result = False
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'add subnet key or embedd parent node
                                        If Not VMNode Is Nothing Then

                                            'NO OP
                                            'for now nothing to do, vm parent nodes only displayed if they have busy children

                                        Else

                                            'continue with subnet key or embedd parent node

                                            If Not nodeSub Is Nothing Then

                                                'check if the displayed text of the node is different
                                                'from the current subnet text

                                                If StrComp(nodeSub.Text, subText, CompareMethod.Binary) <> 0 Then
                                                    'change text
                                                    nodeSub.Text = subText
                                                End If

                                            Else

                                                ' A subnet node seen for the first time is added at
                                                ' the root with image 0. It is expanded at the end
                                                ' of this iteration unless its key was folded before
                                                ' the rebuild.
                                                nodeSub = New TreeNode(subText, 0, 0)
                                                nodeSub.Name = subnetNodeKey
                                                If Not m_TreeNodes.AddNode(nodeSub, Nothing) Then
                                                    Result = False
                                                Else
                                                    If Not CollapsedNodes.Contains(subnetNodeKey) Then
                                                        ExpSubnets = True
                                                    End If
                                                End If

                                            End If

                                        End If

                                        ' Device nodes are created only for boxes placed under a
                                        ' device node. VM children go straight under their parent
                                        ' box and leave no subnet or device node behind.
                                        If VMNode Is Nothing AndAlso nodeDev Is Nothing Then

                                            'evaluate device image for child type or parent
                                            ImageDev = GetDeviceImage(DevTypeID, HaveIP)

                                            nodeDev = New TreeNode(DeviceDesc, ImageDev, ImageDev)
                                            nodeDev.Name = deviceNodeKey

                                            If Not m_TreeNodes.AddNode(nodeDev, nodeSub) Then
                                                Result = False
                                            Else
                                                If Not CollapsedNodes.Contains(deviceNodeKey) Then
                                                    ExpDevices = True
                                                End If
                                            End If

                                        End If

                                        'select the proper image for the box
                                        Select Case ScanState
                                            ' Scan states 12 and 4 are also counted as busy for
                                            ' the status line. For a working box the flags are
                                            ' tested in priority order: recovered, update
                                            ' required, reset required, firmware suggested. A
                                            ' working box with both UpdateRequired and
                                            ' ResetRequired set gets image 7. A recovered working
                                            ' box and any state not listed here both get image 6.
                                            Case 0 'DEVSCAN_NOT_STARTED
                                                ImageType = 5
                                            Case 5 'DEVSCAN_NOT_RESPONDING
                                                ImageType = 9
                                            Case 8 'DEVSCAN_TIMEOUT_BADPASSWD
                                                ImageType = BoxOrangeImg
                                            Case 12 'DEVSCAN_BUSY_WITH_OTHER
                                                NumBusy = NumBusy + 1
                                                ImageType = 4
                                            Case 4 'DEVSCAN_WORKING
                                                NumBusy = NumBusy + 1
                                                If WasRecovered Then
                                                    ImageType = 6
                                                ElseIf UpdateRequired Then
                                                    ImageType = 7
                                                ElseIf ResetRequired Then
                                                    ImageType = 8
                                                ElseIf FirmSuggest Then
                                                    ImageType = BoxPurpleImg
                                                Else
                                                    ImageType = 4
                                                End If
                                            Case Else
                                                ImageType = 6
                                        End Select

                                        'add child node to the parent
                                        If nodeBox Is Nothing Then

                                            ' An existing node's clsNodeInfo is reused and
                                            ' overwritten in place. List items hold clones and are
                                            ' not changed by this; the next SetupDisplayForNode or
                                            ' SetBoxNodeInfo brings them in line.
                                            nodeInfo = New clsNodeInfo

                                        ElseIf nodeBox.Tag Is Nothing Then

                                            nodeInfo = New clsNodeInfo

                                        Else

                                            nodeInfo = CType(nodeBox.Tag, clsNodeInfo)

                                        End If
                                        nodeInfo.ScanState = ScanState
                                        nodeInfo.WasVerified = WasVerified
                                        nodeInfo.WasRecovered = WasRecovered
                                        nodeInfo.UpdateRequired = UpdateRequired
                                        nodeInfo.ResetRequired = ResetRequired
                                        nodeInfo.FirmSuggest = FirmSuggest

                                        'now just add the node if the node is new other wise

                                        If nodeBox Is Nothing Then

                                            ' A new box node's text falls back to the MAC, its
                                            ' colour shows whether the box was verified, and its
                                            ' Tag holds the state just filled in. It is attached
                                            ' under the VM parent when there is one, else under
                                            ' the device node.
                                            nodeBox = New TreeNode(DeviceName, ImageType, ImageType)
                                            nodeBox.Name = boxKey

                                            ' set color based on verification state
                                            If WasVerified Then
                                                nodeBox.ForeColor = ColorVerified
                                            Else
                                                nodeBox.ForeColor = ColorUnverified
                                            End If

                                            nodeBox.Tag = CType(nodeInfo, Object)

                                            If VMNode Is Nothing Then

                                                If Not m_TreeNodes.AddNode(nodeBox, nodeDev) Then
                                                    Result = False
                                                End If

                                            Else

                                                If Not m_TreeNodes.AddNode(nodeBox, VMNode) Then
                                                    Result = False
                                                Else
                                                    If Not CollapsedNodes.Contains(VMNode.Name) Then
                                                        ExpBoxVM = True
                                                    End If
                                                End If

                                            End If

                                        Else

                                            ' Text and both image indexes are assigned only when
                                            ' they differ from the new values.
                                            If StrComp(nodeBox.Text, DeviceName, CompareMethod.Binary) <> 0 Then
                                                nodeBox.Text = DeviceName
                                            End If

                                            If (nodeBox.ImageIndex <> ImageType) Then
                                                nodeBox.ImageIndex = ImageType
                                            End If
                                            If (nodeBox.SelectedImageIndex <> ImageType) Then
                                                nodeBox.SelectedImageIndex = ImageType
                                            End If

                                            ' set color based on verification state
                                            If WasVerified Then
                                                nodeBox.ForeColor = ColorVerified
                                            Else
                                                nodeBox.ForeColor = ColorUnverified
                                            End If

                                            nodeBox.Tag = CType(nodeInfo, Object)

                                            ' A moved box was removed from the tree above and is
                                            ' attached again here under its new parent. Its saved
                                            ' VM children are then re-attached under it, and the
                                            ' box is expanded unless it had been folded.
                                            If MovedBox Then

                                                If VMNode Is Nothing Then

                                                    If Not m_TreeNodes.AddNode(nodeBox, nodeDev) Then
                                                        Result = False
                                                    End If

                                                Else

                                                    If Not m_TreeNodes.AddNode(nodeBox, VMNode) Then
                                                        Result = False
                                                    Else
                                                        If Not CollapsedNodes.Contains(VMNode.Name) Then
                                                            ExpBoxVM = True
                                                        End If
                                                    End If
                                                End If

                                                If moveChilds.Count > 0 Then
                                                    For Each mvtNode In moveChilds
                                                        If Not m_TreeNodes.AddNode(mvtNode, nodeBox) Then
                                                            Result = False
                                                        Else
                                                            If Not nodeBox.IsExpanded AndAlso _
                                                                      Not CollapsedNodes.Contains(nodeBox.Name) Then
                                                                nodeBox.Expand()
                                                            End If
                                                        End If
                                                    Next
                                                End If

                                            End If

                                        End If

                                        'all box entries expand
                                        If ExpSubnets AndAlso Not nodeSub Is Nothing Then
                                            ' Each expansion flag is set only when this iteration
                                            ' created a node or attached a box under a VM parent,
                                            ' and the key was not folded before the rebuild, so
                                            ' existing folded branches stay as they were.
                                            nodeSub.Expand()
                                        End If
                                        If ExpDevices AndAlso Not nodeDev Is Nothing Then
                                            nodeDev.Expand()
                                        End If
                                        If ExpBoxVM AndAlso Not VMNode Is Nothing Then
                                            VMNode.Expand()
                                        End If

                                    End If

                                End If

                            Next

                        End If

                    Next

                End If

            End If

        Catch ex As Exception

            ' Any exception marks the whole refresh as failed. Finally still restores painting,
            ' the status line and the click flag.
            Result = False
            Trace.WriteLine(ex.ToString)

        Finally

            Try

                ' The inner Try makes sure EndUpdate runs even if sorting or scrolling throws.
                ' Otherwise the tree would stay frozen.
                If (treeHW.Nodes.Count > 0) And HasNodes Then
                    treeHW.Sort()
                    treeHW.Nodes(0).EnsureVisible()
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                treeHW.EndUpdate()
            End Try

            'make sure status line is up to date
            SetStatusText(NumDisplayed, NumBusy, NumHardErr)

            ' If the tree ended up empty and the current node is gone, this clears the page and
            ' shows the empty list.
            RefreshForNoBoxes(False)
            ' Restores the click flag saved at the start rather than clearing it.
            m_IgnoreClicks = StoreIgnore

        End Try

        Return Result

    End Function


#End Region



#Region "  tree and list helpers "

    ''' <summary>
    ''' Brings the window up to date with the database. ClearTreeFirst rebuilds the tree from
    ''' empty (RebuildTree updates it in place), RebuildMenus refreshes the update/reset state and
    ''' the status bars, SelectCurrent selects the current node again and reloads its page. With
    ''' ForceNoClear the open page is kept even when its node is gone (used while a page saves).
    ''' Thread safe.
    ''' </summary>
    Public Function RefreshDisplay(ByVal ClearTreeFirst As Boolean, ByVal RebuildTree As Boolean,
                                   ByVal RebuildMenus As Boolean, ByVal SelectCurrent As Boolean,
                                   Optional ByVal ForceNoClear As Boolean = False) As Boolean

        Dim Result As Boolean = True
        Dim StoreIgnore As Boolean
        Dim CurTab As String = ""
        Dim Node As TreeNode

        ' Calls from other threads re-run the same call on the UI thread through Invoke and return
        ' its Boolean result.
        If Me.InvokeRequired Then
            Return CBool(Invoke(New RefreshDisplayDelegate(AddressOf RefreshDisplay),
                                ClearTreeFirst, RebuildTree, RebuildMenus, SelectCurrent, ForceNoClear))
        End If

        StoreIgnore = m_IgnoreClicks

        Try
            m_IgnoreClicks = True

            ' The open tab is remembered before the tree changes, so reloading the current box can
            ' reopen the same tab.
            If MainTabControl.Visible AndAlso MainTabControl.SelectedTab IsNot Nothing Then
                CurTab = MainTabControl.SelectedTab.Name
            End If

            ' ClearTreeFirst alone already forces a rebuild, even when RebuildTree is False.
            If RebuildTree Or ClearTreeFirst Then
                If Not SetupHWTree(ClearTreeFirst) Then Result = False
            End If

            If RebuildMenus Then
                ' The form-level update and reset flags are read again from the database before
                ' the security and job bars are redrawn.
                m_UpdateRequired = dbAccess.Boxes_AnyRequireUpdate(False)
                m_ResetRequired = dbAccess.Boxes_AnyRequireReset(False)
                RefreshSecureComm(True)
                RefreshJobInfoBar()
            End If

            Node = m_TreeNodes.GetNode(m_CurrNodeKey)
            If Node Is Nothing Then
                ' The current node is gone: the window shows no selection
                If Not ForceNoClear AndAlso (SelectCurrent Or Len(m_CurrNodeKey) > 0) Then
                    treeHW.SelectedNode = Nothing
                    If Not SetupDisplayForNode("") Then Result = False
                End If
            Else
                ' Selection is set only when it differs, and m_IgnoreClicks is raised at this
                ' point.
                If treeHW.SelectedNode IsNot Node Then treeHW.SelectedNode = Node
                If SelectCurrent Then
                    ' The node is reloaded with the tab captured before the rebuild.
                    If Not SetupDisplayForNode(Node.Name, CurTab) Then Result = False
                End If
            End If

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The click flag goes back to its earlier value even after an exception.
            m_IgnoreClicks = StoreIgnore
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Updates the tree from the database (after another form changed device records) without
    ''' reloading the open page. Thread safe.
    ''' </summary>
    Public Function RefreshDeviceDataSource() As Boolean

        ' Same cross-thread marshalling as RefreshDisplay.
        If Me.InvokeRequired Then
            Return CBool(Invoke(New RefreshDeviceDataSourceDelegate(AddressOf RefreshDeviceDataSource)))
        End If

        Try
            ' Updates the tree in place without a clear, and neither the selection nor the open
            ' page is reloaded.
            Return SetupHWTree(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' With no device in the tree, the right side shows the empty list instead of a page.
    ''' ForceClear does this even while a node is still recorded as current.
    ''' </summary>
    Private Sub RefreshForNoBoxes(ByVal ForceClear As Boolean)

        Try
            ' Acts only when the tree has no nodes at all. Without ForceClear it also requires
            ' that the recorded current node has no node, so a page whose node still exists is
            ' left open.
            If treeHW.Nodes.Count = 0 AndAlso (ForceClear OrElse m_TreeNodes.GetNode(m_CurrNodeKey) Is Nothing) Then
                m_CurrNodeKey = ""
                CloseCurrentForm()
                m_ListTracker.ClearList()
                listHW.Visible = True
                MainTabControl.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the box's node (and its list item), then its device and subnet nodes when they are
    ''' left empty. Returns False when the node could not be removed cleanly, so that the caller
    ''' rebuilds the tree instead.
    ''' </summary>
    Private Function RemoveBoxNode(ByVal MacNum As String) As Boolean

        Dim Result As Boolean = True
        Dim BoxKey As String
        Dim BoxNode As TreeNode
        Dim ParentNode As TreeNode
        Dim NextParent As TreeNode

        Try
            ' The list item is dropped before the tree node is examined, so the list loses the
            ' item even when the tree removal later fails.
            BoxKey = BuildBoxKey(MacNum)
            BoxNode = m_TreeNodes.GetNode(BoxKey)

            If m_ListTracker.ContainsItem(BoxKey) Then m_ListTracker.RemoveItem(BoxKey)

            If BoxNode IsNot Nothing Then
                ' Child boxes (VM) hold their own records, so they are rebuilt by the caller
                If BoxNode.Nodes.Count > 0 Then Return False

                ' The parent is taken before removal because the node's Parent is no longer usable
                ' for the walk once it is out of the tree.
                ParentNode = BoxNode.Parent
                If Not m_TreeNodes.RemoveNode(BoxNode) Then Return False

                ' Empty device and subnet nodes go too
                Do While ParentNode IsNot Nothing AndAlso Not IsBoxNode(ParentNode.Name) AndAlso ParentNode.Nodes.Count = 0
                    ' The walk climbs while each parent is an empty non-box node, and stops at a
                    ' box parent so a VM parent box stays. Example: the only box of a device node
                    ' in a subnet holding nothing else removes the box, then the device node, then
                    ' the subnet, and the loop ends at the root with Nothing.
                    NextParent = ParentNode.Parent
                    If Not m_TreeNodes.RemoveNode(ParentNode) Then
                        Result = False
                        Exit Do
                    End If
                    ParentNode = NextParent
                Loop

                ' If the removed box was the current node, its page is closed and no node is
                ' current any more.
                If m_CurrNodeKey = BoxKey Then
                    m_CurrNodeKey = ""
                    CloseCurrentForm()
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The box chosen for a box command: the selected list item when the list is shown, else the
    ''' selected tree node. DevName is the name shown for it.
    ''' </summary>
    Private Function GetSelectedBoxInfo(ByRef MacNum As String, ByRef DevName As String) As Boolean

        Try
            MacNum = ""
            DevName = ""

            ' When the list is showing, its selected item wins. The count row and non-box items do
            ' not count, and the selected tree node is used instead.
            If listHW.Visible AndAlso listHW.SelectedItems.Count > 0 Then
                If IsBoxNode(listHW.SelectedItems(0).Name) Then
                    MacNum = ExtractBoxMac(listHW.SelectedItems(0).Name)
                    DevName = listHW.SelectedItems(0).Text
                End If
            End If

            If Len(MacNum) = 0 AndAlso treeHW.SelectedNode IsNot Nothing Then
                If IsBoxNode(treeHW.SelectedNode.Name) Then
                    MacNum = ExtractBoxMac(treeHW.SelectedNode.Name)
                    DevName = treeHW.SelectedNode.Text
                End If
            End If

            ' True only when a box MAC was found; then DevName holds the displayed text of the
            ' same item or node.
            Return (Len(MacNum) > 0)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens the node of the list item that was double-clicked or entered (the count row has no
    ''' node).
    ''' </summary>
    Private Sub DoListSelect()

        Dim Node As TreeNode

        ' Only the first selected item is used. EnsureVisible expands the node's parents and
        ' scrolls to it before the tree selection changes.
        If listHW.SelectedItems.Count > 0 Then
            Node = m_TreeNodes.GetNode(listHW.SelectedItems(0).Name)
            If Node IsNot Nothing Then
                ' Selecting the node saves the open page first (BeforeSelect)
                Node.EnsureVisible()
                treeHW.SelectedNode = Node
            End If
        End If

    End Sub

    ''' <summary>
    ''' Strips the box prefix. A key made of BOX_PREFIX followed by M returns M; keys of other kinds
    ''' return "".
    ''' </summary>
    Private Function ExtractBoxMac(ByVal NodeKey As String) As String

        If IsBoxNode(NodeKey) Then
            Return NodeKey.Substring(BOX_PREFIX.Length)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' The key must be longer than the prefix, so the bare prefix is not a box key. Len of Nothing
    ''' is 0 in VB, so Nothing returns False. The comparison is ordinal and case-sensitive.
    ''' </summary>
    Private Function IsBoxNode(ByVal NodeKey As String) As Boolean

        Return (Len(NodeKey) > BOX_PREFIX.Length AndAlso NodeKey.StartsWith(BOX_PREFIX, StringComparison.Ordinal))

    End Function

    ''' <summary>
    ''' Same rule as IsBoxNode for the device prefix.
    ''' </summary>
    Private Function IsDeviceNode(ByVal NodeKey As String) As Boolean

        Return (Len(NodeKey) > DEVICE_PREFIX.Length AndAlso NodeKey.StartsWith(DEVICE_PREFIX, StringComparison.Ordinal))

    End Function

    ''' <summary>
    ''' Subnet nodes, and the Miscellaneous node that takes the boxes of no subnet.
    ''' </summary>
    Private Function IsSubnetNode(ByVal NodeKey As String) As Boolean

        ' The Miscellaneous key is matched exactly first, so it counts as a subnet node even
        ' though it may not carry the subnet prefix.
        Return (NodeKey = MISC_KEY) OrElse
               (Len(NodeKey) > SUBNET_PREFIX.Length AndAlso NodeKey.StartsWith(SUBNET_PREFIX, StringComparison.Ordinal))

    End Function

    ''' <summary>
    ''' Keys of the nodes, at any depth, that have children and are folded.
    ''' </summary>
    Private Function GetCollapsedNodeKeys(ByVal Nodes As TreeNodeCollection) As HashSet(Of String)

        ' Only nodes with children are looked at, since folding means nothing for a leaf. The walk
        ' recurses into every node that has children, whether folded or not. If an exception
        ' occurs, the keys gathered so far are returned.
        Dim Keys As New HashSet(Of String)

        Try
            For Each Node As TreeNode In Nodes
                If Node.Nodes.Count > 0 Then
                    If Not Node.IsExpanded Then Keys.Add(Node.Name)
                    Keys.UnionWith(GetCollapsedNodeKeys(Node.Nodes))
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Keys

    End Function

    ''' <summary>
    ''' Tree image for a device type; speakers that can talk back show as one-way speakers when
    ''' OneWay is set.
    ''' </summary>
    Private Function GetDeviceImage(ByVal DevType As Integer, ByVal OneWay As Boolean) As Integer

        ' The device type number is cast to the DeviceTypes enum. Any value not listed, including
        ' an unknown or negative type, falls through to GenericImg. OneWay only matters for the
        ' talk-back speaker group.
        Select Case CType(DevType, DeviceEnums.DeviceTypes)
            Case DeviceEnums.DeviceTypes.DevPage, DeviceEnums.DeviceTypes.DevPageIC, DeviceEnums.DeviceTypes.DevPageAmped
                Return PageImg
            Case DeviceEnums.DeviceTypes.DevStation
                Return StnImg
            Case DeviceEnums.DeviceTypes.DevTrunk
                Return TrunkImg
            Case DeviceEnums.DeviceTypes.DevOWSpkr, DeviceEnums.DeviceTypes.DevOWSpkrPlus, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC
                Return OWSpkrImg
            Case DeviceEnums.DeviceTypes.DevTBSpkr, DeviceEnums.DeviceTypes.DevSpkrPlus, DeviceEnums.DeviceTypes.DevSpkrPlusIC
                Return If(OneWay, OWSpkrImg, TBSpkrImg)
            Case DeviceEnums.DeviceTypes.DevTieLine
                Return TieLineImg
            Case DeviceEnums.DeviceTypes.DevIOUnit
                Return IOUnitImg
            Case DeviceEnums.DeviceTypes.DevFeatureServer, DeviceEnums.DeviceTypes.DevDistrict, DeviceEnums.DeviceTypes.DevPhoneServer,
                 DeviceEnums.DeviceTypes.DevCCServer, DeviceEnums.DeviceTypes.DevIPHeadend, DeviceEnums.DeviceTypes.DevSiteManager
                Return ServerImg
            Case DeviceEnums.DeviceTypes.DevPagingServer
                Return PagingServerImg
            Case DeviceEnums.DeviceTypes.DevAppServer, DeviceEnums.DeviceTypes.DevAppServerPro
                Return AppServerImg
            Case DeviceEnums.DeviceTypes.DevSoftPage
                Return SoftPageImg
            Case DeviceEnums.DeviceTypes.DevNortelStn
                Return NortelStnImg
            Case DeviceEnums.DeviceTypes.DevNortelTrunk
                Return NortelTrunkImg
            Case DeviceEnums.DeviceTypes.DevCisco
                Return CiscoImg
            Case DeviceEnums.DeviceTypes.DevDigitalClock
                Return DigitalClockImg
            Case DeviceEnums.DeviceTypes.DevAnalogClock
                Return AnalogClockImg
            Case DeviceEnums.DeviceTypes.DevVCSHybrid
                Return VCSSysImg
            Case DeviceEnums.DeviceTypes.DevTBGateway
                Return TBGatewayImg
            Case DeviceEnums.DeviceTypes.DevVEM
                Return VEMImg
            Case DeviceEnums.DeviceTypes.DevELaunch
                Return ELaunchImg
            Case DeviceEnums.DeviceTypes.DevSign, DeviceEnums.DeviceTypes.DevSignIC
                Return SignImg
            Case DeviceEnums.DeviceTypes.DevRouter
                Return RouterImg
            Case DeviceEnums.DeviceTypes.DevClockCtrl, DeviceEnums.DeviceTypes.DevClockGW
                Return MasterClockImg
            Case DeviceEnums.DeviceTypes.DevMailServer
                Return MailImg
            Case DeviceEnums.DeviceTypes.DevEmergTower, DeviceEnums.DeviceTypes.DevEmergTowerIC
                Return EmergTowerImg
            Case DeviceEnums.DeviceTypes.DevVCSAdmin
                Return VCSAdminImg
            Case DeviceEnums.DeviceTypes.DevSignSpkr, DeviceEnums.DeviceTypes.DevSignSpkrIC, DeviceEnums.DeviceTypes.DevDualSignSpkr,
                 DeviceEnums.DeviceTypes.DevOWSignSpkr, DeviceEnums.DeviceTypes.DevOWDualSignSpkr
                Return SignSpkrImg
            Case DeviceEnums.DeviceTypes.DevVideoDoor
                Return VideoImg
            Case DeviceEnums.DeviceTypes.DevVCSExpand
                Return VCSExpImg
            Case DeviceEnums.DeviceTypes.DevSerialGW
                Return SerialImg
            Case DeviceEnums.DeviceTypes.DevStrobe
                Return StrobeImg
            Case DeviceEnums.DeviceTypes.DevStnPgCtl
                Return StnPgCtlImg
            Case DeviceEnums.DeviceTypes.DevVAlert
                Return VAlertImg
            Case DeviceEnums.DeviceTypes.DevSipCtl
                Return SipCtlImg
            Case DeviceEnums.DeviceTypes.DevIPConsole
                Return IPConsoleImg
            Case DeviceEnums.DeviceTypes.DevRCA
                Return RCAImg
            Case DeviceEnums.DeviceTypes.DevTLI
                Return TLIImg
            Case Else
                Return GenericImg
        End Select

    End Function

    ''' <summary>
    ''' Box image for the node's state, as SetupHWTree chooses it.
    ''' </summary>
    Private Function GetBoxImage(ByVal Info As clsNodeInfo) As Integer

        ' Uses the same scan-state priority as the image choice in SetupHWTree. For a working box,
        ' recovered takes precedence over update required, update required over reset required,
        ' and reset required over firmware suggested. Unlisted states get the red box.
        Select Case Info.ScanState
            Case 0 'DEVSCAN_NOT_STARTED
                Return BoxFadedImg
            Case 5 'DEVSCAN_NOT_RESPONDING
                Return BoxYellowImg
            Case 8 'DEVSCAN_TIMEOUT_BADPASSWD
                Return BoxOrangeImg
            Case 12 'DEVSCAN_BUSY_WITH_OTHER
                Return BoxImg
            Case 4 'DEVSCAN_WORKING
                If Info.WasRecovered Then
                    Return BoxRedImg
                ElseIf Info.UpdateRequired Then
                    Return BoxBlueImg
                ElseIf Info.ResetRequired Then
                    Return BoxGreenImg
                ElseIf Info.FirmSuggest Then
                    Return BoxPurpleImg
                Else
                    Return BoxImg
                End If
            Case Else
                Return BoxRedImg
        End Select

    End Function

    ''' <summary>
    ''' Changes the state held for a box's tree node and list item, and their images with it.
    ''' </summary>
    Private Function SetBoxNodeInfo(ByVal MacNum As String, ByVal SetInfo As Action(Of clsNodeInfo)) As Boolean

        ' The caller's SetInfo is applied separately to the tree node's clsNodeInfo and to the
        ' list item's clone, since the two are different objects, and each image is then
        ' recomputed with GetBoxImage. A node or item without a Tag is skipped. List items have
        ' only one image index to set.
        Dim BoxKey As String
        Dim tn As TreeNode
        Dim lv As ListViewItem
        Dim Info As clsNodeInfo
        Dim ImageType As Integer

        Try
            ' An empty MAC is treated as nothing to update and reported as success.
            If Len(MacNum) = 0 Then Return True
            BoxKey = BuildBoxKey(MacNum)

            tn = m_TreeNodes.GetNode(BoxKey)
            If tn IsNot Nothing AndAlso tn.Tag IsNot Nothing Then
                Info = DirectCast(tn.Tag, clsNodeInfo)
                SetInfo(Info)
                ImageType = GetBoxImage(Info)
                If tn.ImageIndex <> ImageType Then tn.ImageIndex = ImageType
                If tn.SelectedImageIndex <> ImageType Then tn.SelectedImageIndex = ImageType
            End If

            lv = m_ListTracker.GetItem(BoxKey)
            If lv IsNot Nothing AndAlso lv.Tag IsNot Nothing Then
                Info = DirectCast(lv.Tag, clsNodeInfo)
                SetInfo(Info)
                ImageType = GetBoxImage(Info)
                If lv.ImageIndex <> ImageType Then lv.ImageIndex = ImageType
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
