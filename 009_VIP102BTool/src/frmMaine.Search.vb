' Locates devices in the hardware tree from the search box and manages that search box.
' NodeTracker keeps a dictionary from each node's Name to its TreeNode. When a search result is
' clicked, HandleSearchResult turns the result's item key into a tracker key, picks a tab for
' channel and SIP results, and selects the node. CreateSearchControl must run before
' InitializeSearchControl, RefreshSearchState and RemoveSearchControl, because those use
' MainSearchControl and ehSearch without checking them first. The file also holds a cloneable set
' of per-node status flags, delegate signatures for refresh and status-setting routines, and an
' update-type enum.
#Region "Imports"

Option Explicit On
Option Strict On

Imports VIP102BTool.modVIPTool
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipShell.ATAShell
Imports VoipShell.ATAShell.VIP102BShell


Imports System.Threading.Thread

Imports VoipSearch
Imports VoipSearch.SearchControl

Imports System.Windows.Threading

Imports Nortavio.Common

#End Region

Partial Friend Class frmMaine

    Inherits System.Windows.Forms.Form

#Region "Custom Node Tracker"

    'FORMAT IS:
    '   <TYPE>:<NETWORK ADDR>[/<TYPE-SPECIFIC KEY>]
    '
    ' where <TYPE> is:
    '   B - Box
    '   K - Key (black box only)
    '   C - Channel
    '   M - master
    '
    ' where <NETWORK ADDR> is: 00-09-23-XX-XX-XX
    '
    ' and <TYPE-SPECIFIC KEY> is:
    '   Null for boxes
    '   Key DB number for keys
    '   VCS port number for channels
    '
    Private Class NodeTracker
        ''' <summary>
        ''' Tree that AddNode and ClearTree change; set once in the constructor.
        ''' </summary>
        Private m_Tree As TreeView
        ''' <summary>
        ''' Lookup keyed by TreeNode.Name in the format described above, so each tracked node needs
        ''' a non-empty name that no other tracked node uses.
        ''' </summary>
        Private m_Nodes As Dictionary(Of String, TreeNode)
        '
        Public Sub New(ByVal BoundTree As TreeView)
            Try
                '
                m_Tree = BoundTree
                m_Nodes = New Dictionary(Of String, TreeNode)
                '
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Puts Node at the tree root when Parent is Nothing, otherwise under Parent, and then
        ''' records it by name. Any exception, such as a Nothing Node, is traced and gives False, so
        ''' callers only see success or failure.
        ''' </summary>
        Public Function AddNode(ByVal Node As TreeNode, _
                                ByVal Parent As TreeNode) _
                                As Boolean
            Try
                Dim Succeeded As Boolean = False

                ' A node with an empty name, or a name already tracked, is neither added to the
                ' tree nor tracked, and the function returns False.
                If (Len(Node.Name) > 0) AndAlso Not m_Nodes.ContainsKey(Node.Name) Then
                    If (Parent Is Nothing) Then
                        m_Tree.Nodes.Add(Node)
                    Else
                        Parent.Nodes.Add(Node)
                    End If
                    m_Nodes.Add(Node.Name, Node)
                    Succeeded = True
                End If

                AddNode = Succeeded
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                AddNode = False
            End Try
        End Function

        ''' <summary>
        ''' Empties the tree and the dictionary together, so GetNode cannot return a node that is no
        ''' longer shown.
        ''' </summary>
        Public Function ClearTree() As Boolean
            Try
                '
                m_Tree.Nodes.Clear()
                m_Nodes.Clear()
                '
                ClearTree = True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                ClearTree = False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing for an unknown key and for an empty key; Len of Nothing is 0 in Visual
        ''' Basic, so a Nothing key is handled the same way. A miss therefore never throws.
        ''' </summary>
        Public Function GetNode(ByVal NodeKey As String) As TreeNode
            Try
                Dim Node As TreeNode = Nothing

                If Len(NodeKey) > 0 AndAlso _
                            m_Nodes.ContainsKey(NodeKey) Then
                    Node = m_Nodes(NodeKey)
                End If

                Return Node
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' GetNodeCount(True) counts every descendant, so a node that still has children is left in
        ''' place and False is returned; callers must remove nodes from the leaves upward. The
        ''' node's Name must still match the key it was added under, or the dictionary keeps a stale
        ''' entry.
        ''' </summary>
        Public Function RemoveNode(ByVal Node As TreeNode) As Boolean
            Try
                Dim Succeeded As Boolean = False

                If (Len(Node.Name) > 0) AndAlso _
                                (Node.GetNodeCount(True) = 0) Then   ' Only delete if all kids have been deleted.
                    Node.Remove()
                    m_Nodes.Remove(Node.Name)
                    Succeeded = True
                End If

                Return Succeeded
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

    End Class

#End Region



    ''' <summary>
    ''' Handles Result_Click from the search control. e.ItemKey is the box's data key, and
    ''' BuildBoxKey converts it to the tracker's key format before the lookup.
    ''' </summary>
    Private Sub HandleSearchResult(ByVal sender As Object, _
                                   ByVal e As SearchResult)

        Try
            If Not (e Is Nothing) Then
                '
                Dim ErrMsg As String = ""
                Dim ItemKey As String
                Dim MacStr As String
                Dim IndexVal As Integer
                Dim DevType As Integer
                Dim TabName As String = ""
                Dim Node As TreeNode = Nothing
                Dim BoxInfo As dbBox = Nothing
                Dim CardNum As Integer
                Dim CardPort As Integer
                '
                Me.Cursor = Cursors.WaitCursor

                ' Find the appropriate node...
                '
                ItemKey = e.ItemKey
                IndexVal = e.IndexValue
                MacStr = BuildBoxKey(ItemKey)
                Node = m_TreeNodes.GetNode(MacStr)

                ' The default message is used unless the box record is found and its scan state
                ' explains why the node is missing: it was ignored, or it has a bad password while
                ' bad-password devices are hidden.
                If (Node Is Nothing) Then
                    ErrMsg = "The selected device was not found in the tree."

                    ' Check why the node is not in the tree.
                    If dbAccess.Boxes_GetItem(BoxInfo, ItemKey) Then
                        If (BoxInfo.ScanState = ScanStates.StateIgnored) Then
                            ErrMsg = "The selected device has been removed or ignored."
                        ElseIf (BoxInfo.ScanState = ScanStates.StateBadPasswd) AndAlso _
                                            PASS_TRACK.HideBadPasswd Then
                            ErrMsg = "The selected device has an invalid password and is hidden."
                        End If
                    End If

                    ' The cursor is reset before the modal message box so the wait cursor is not
                    ' shown while the user reads it; the Finally below resets it again on every
                    ' path.
                    Me.Cursor = Cursors.Default

                    MsgBox(ErrMsg, _
                           (MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation), _
                           "Device Not Found")

                Else
                    ' Get the necessary tab (if matching a channel or SIP).
                    '
                    If (IndexVal >= 0) Then
                        Select Case e.CategoryID
                            Case DeviceEnums.SearchCategories.DialCode, _
                                 DeviceEnums.SearchCategories.ChannelDesc

                                ' A negative device type skips the channel setup entirely, so no
                                ' tab is chosen even for a channel result.
                                DevType = dbAccess.Boxes_GetDeviceType(ItemKey)
                                If (DevType >= 0) Then
                                    TabName = TabChannels
                                    ' Devices with serial cards pack card and port into one index,
                                    ' which VCSCardInfo splits apart. On other devices the card is
                                    ' 0 and the index is the port itself.
                                    If DEVINFO(DevType).HasSerialCards Then
                                        CardNum = VoipDeviceInfo.VCSDevice.VCSCardInfo.GetCardNum(IndexVal)
                                        CardPort = VoipDeviceInfo.VCSDevice.VCSCardInfo.GetCardPort(IndexVal)
                                    Else
                                        CardNum = 0
                                        CardPort = IndexVal
                                    End If
                                    ' The channel object needs to know this info,
                                    '   in case other fields or tabs get clicked.
                                    frmChannels.SetLastChannel(ItemKey, CardNum, CardPort)
                                End If

                            Case DeviceEnums.SearchCategories.SIPPhoneNum

                                TabName = TabSIP
                                ' The SIP account object needs to know this info,
                                '   in case other fields or tabs get clicked.
                                frmSIP.SetLastChannel(ItemKey, IndexVal)

                        End Select

                    End If

                    ' Need to un-hide the node.
                    Try
                        ' The flag is raised around the selection made in code and cleared in
                        ' Finally, so an exception while selecting cannot leave it set.
                        m_IgnoreClicks = True
                        '
                        Node.EnsureVisible()
                        treeHW.SelectedNode = Node
                        Call SetupDisplayForNode(Node.Name, TabName)
                        treeHW.Focus()
                        '
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        m_IgnoreClicks = False
                    End Try

                End If   ' (Node Is Nothing)

            End If   ' (e Is Nothing)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Stores the result count as a string in the registry; InitializeSearchControl reads it back
    ''' with CInt on the next start.
    ''' </summary>
    Private Sub HandleSearchSettings(ByVal sender As Object, _
                                     ByVal e As SettingsArgs)
        Try
            If Not (e Is Nothing) Then
                ' Save the number of results.
                SaveStringToReg(REG_KEY_SEARCH_NUM_RESULTS, CStr(e.NumResults))
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the WPF search box in its host below the tree. Called from the Load under a Try:
    ''' where WPF is absent this method cannot run and the form opens without the search box.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub CreateSearchControl()
        Me.ehSearch = New System.Windows.Forms.Integration.ElementHost()
        Me.MainSearchControl = New VoipSearch.SearchControl()
        '
        'ehSearch
        '
        Me.ehSearch.AutoSize = True
        Me.ehSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.ehSearch.Location = New System.Drawing.Point(0, 0)
        Me.ehSearch.Name = "ehSearch"
        Me.ehSearch.Size = New System.Drawing.Size(248, 35)
        Me.ehSearch.TabIndex = 0
        CType(Me.ehSearch, System.Windows.Forms.Integration.ElementHost).Child = Me.MainSearchControl
        ' The host goes into Panel2 of SCItems; InitializeSearchControl later sizes that panel
        ' from ehSearch.Height.
        Me.SCItems.Panel2.Controls.Add(Me.ehSearch)
    End Sub

    ''' <summary>
    ''' Property setting is bracketed by BeginInitProps and EndInitProps, and EndInitProps sits in
    ''' Finally so it runs even on an exception. The three handlers are attached whatever
    ''' AddSearchCategories returns. Only the layout differs: the embedded search box on success, or
    ''' the Find Device menu items with a collapsed panel on failure.
    ''' </summary>
    Private Function InitializeSearchControl() As Boolean
        Try
            Dim Succeeded As Boolean = True
            Dim HtDiff As Integer

            MainSearchControl.BeginInitProps()

            If Not AddSearchCategories() Then
                Succeeded = False
            End If
            ' Load the number of results from the registry (ignore failures).
            Try
                ' A missing value falls back to "4". A value that CInt cannot convert throws, and
                ' the error is swallowed, leaving NumResults at the control's own value.
                MainSearchControl.NumResults = CInt(GetStringFromReg(REG_KEY_SEARCH_NUM_RESULTS, "4"))
            Catch ex As Exception
            End Try

            ' Set the tooltip hint.
            MainSearchControl.Hint = "Find device in tree"

            ' Assign icons for results to display.
            MainSearchControl.ResultImages = GetSearchResultImages()

            ' Start handling search settings and result click events.
            AddHandler Me.MainSearchControl.Search, AddressOf Me.HandleSearchEvent
            AddHandler Me.MainSearchControl.Result_Click, AddressOf Me.HandleSearchResult
            AddHandler Me.MainSearchControl.SettingsChanged, AddressOf Me.HandleSearchSettings

            If Succeeded Then
                ' Show the search control.
                ehSearch.Visible = True

                ' Hide the external menu options (which were shown at designer time).
                mnuDeviceBar3.Visible = False
                mnuFindDevice.Visible = False

                ' Open the search control to the appropriate size.
                SCItems.Panel2MinSize = ehSearch.Height
                SCItems.Panel2Collapsed = False
                ' Example: with SCItems 400 high, a 35 minimum and a 4-pixel splitter, HtDiff is
                ' 361. A SplitterDistance of 380 is moved to 361, leaving Panel2 exactly 35 high.
                ' A distance already at or below 361 is not changed, so this only ever shrinks
                ' Panel1.
                HtDiff = SCItems.Height - SCItems.Panel2MinSize _
                                        - SCItems.SplitterWidth
                If (HtDiff > 0) AndAlso (HtDiff < SCItems.SplitterDistance) Then
                    SCItems.SplitterDistance = HtDiff
                End If

            Else
                ' Show the legacy search controls.
                ehSearch.Visible = False

                ' Show the external menu options.
                mnuDeviceBar3.Visible = True
                mnuFindDevice.Visible = True

                ' The minimum is dropped to 0 before collapsing so the hidden panel does not hold
                ' any height.
                SCItems.Panel2MinSize = 0
                SCItems.Panel2Collapsed = True
            End If

            Return Succeeded
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception returns False without switching to the legacy menu layout, so the
            ' visibility set at design time remains.
            Return False
        Finally
            MainSearchControl.EndInitProps()
        End Try
    End Function

    ''' <summary>
    ''' Clears old results and greys out the search box while m_ChangesPending is True. Panel2 is
    ''' given the same colour so no strip of a different colour shows around the host.
    ''' </summary>
    Private Function RefreshSearchState() As Boolean
        Try
            ' Clear any previous search results.
            MainSearchControl.ClearSearch()

            ' Disable the search bar if changes are pending.
            ehSearch.Enabled = Not m_ChangesPending
            ehSearch.BackColor = If(m_ChangesPending, _
                                    Color.LightGray, _
                                    Color.LightSteelBlue)
            ' Need the container to change color also.
            SCItems.Panel2.BackColor = ehSearch.BackColor

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses two separate Try blocks so the host is still torn down if unhooking or the dispatcher
    ''' shutdown fails. Each RemoveHandler names the same method that InitializeSearchControl
    ''' attached.
    ''' </summary>
    Private Sub RemoveSearchControl()
        Try
            If (MainSearchControl IsNot Nothing) Then
                ' Stop handling search settings and result click events.
                RemoveHandler Me.MainSearchControl.Search, AddressOf Me.HandleSearchEvent
                RemoveHandler Me.MainSearchControl.Result_Click, AddressOf Me.HandleSearchResult
                RemoveHandler Me.MainSearchControl.SettingsChanged, AddressOf Me.HandleSearchSettings
                ' Shutdown the control to avoid possible AccessViolationException.
                MainSearchControl.Dispatcher.InvokeShutdown()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Try
            If (ehSearch IsNot Nothing) Then
                ehSearch.Visible = False
                ' The WPF child is detached before the host is disposed.
                CType(ehSearch, System.Windows.Forms.Integration.ElementHost).Child = Nothing
                ehSearch.Dispose()
                ' THE PARENT MUST BE SET TO NULL AFTER DISPOSE!!!
                ehSearch.Parent = Nothing
                ' Clearing the field makes a later call skip the host teardown.
                ehSearch = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Holds status flags for one tree node, all false or 0 after construction. Every field is a
    ''' value type, so the MemberwiseClone copy in Clone is fully independent of the original.
    ''' </summary>
    Private Class clsNodeInfo
        Implements ICloneable

        Private _ScanState As Integer
        Private _WasVerified As Boolean
        Private _WasRecovered As Boolean
        Private _UpdateRequired As Boolean
        Private _ResetRequired As Boolean
        Private _FirmSuggest As Boolean
        '
        Public Sub New()
            ScanState = 0
            WasVerified = False
            WasRecovered = False
            UpdateRequired = False
            ResetRequired = False
            FirmSuggest = False
        End Sub

        Public Property ScanState() As Integer
            Get
                Return _ScanState
            End Get
            Set(ByVal value As Integer)
                _ScanState = value
            End Set
        End Property

        Public Property WasVerified() As Boolean
            Get
                Return _WasVerified
            End Get
            Set(ByVal value As Boolean)
                _WasVerified = value
            End Set
        End Property

        Public Property WasRecovered() As Boolean
            Get
                Return _WasRecovered
            End Get
            Set(ByVal value As Boolean)
                _WasRecovered = value
            End Set
        End Property

        Public Property UpdateRequired() As Boolean
            Get
                Return _UpdateRequired
            End Get
            Set(ByVal value As Boolean)
                _UpdateRequired = value
            End Set
        End Property

        Public Property ResetRequired() As Boolean
            Get
                Return _ResetRequired
            End Get
            Set(ByVal value As Boolean)
                _ResetRequired = value
            End Set
        End Property

        Public Property FirmSuggest() As Boolean
            Get
                Return _FirmSuggest
            End Get
            Set(ByVal value As Boolean)
                _FirmSuggest = value
            End Set
        End Property

        ''' <summary>
        ''' The untyped ICloneable.Clone passes through to the typed Clone, so both return the same
        ''' kind of copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public Function Clone() As clsNodeInfo
            Try
                Return CType(MemberwiseClone(), clsNodeInfo)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class


    ''' <summary>
    ''' Delegate types whose parameter lists must match the refresh and status-setting methods they
    ''' are bound to; changing one of those methods' signatures requires changing the matching
    ''' delegate.
    ''' </summary>
    Private Delegate Function RefreshDeviceDataSourceDelegate() As Boolean
    Private Delegate Function RefreshDisplayDelegate(ByVal ClearTreeFirst As Boolean, _
                                                     ByVal RebuildTree As Boolean, _
                                                     ByVal RebuildMenus As Boolean, _
                                                     ByVal SelectCurrent As Boolean, _
                                                     ByVal ForceNoClear As Boolean) As Boolean
    Private Delegate Function RefreshJobInfoBarDelegate() As Boolean
    Private Delegate Function RefreshSecureCommExtDelegate(ByVal SkipSummary As Boolean) As Boolean
    Private Delegate Function RefreshUpdateRequiredDelegate() As Boolean
    Private Delegate Function SetBoxHasCommentsDelegate(ByVal MacNum As String, ByVal HasComments As Boolean) As Boolean
    Private Delegate Sub SetConflictsExistDelegate(ByVal AnyExist As Boolean)
    Private Delegate Function SetFirmSuggestDelegate(ByVal FirmSuggest As Boolean, ByVal MacNum As String) As Boolean
    Private Delegate Function SetListResetRequiredDelegate(ByVal IsRequired As Boolean, ByVal MacList As List(Of String)) As Boolean
    Private Delegate Function SetListUpdateRequiredDelegate(ByVal IsRequired As Boolean, ByVal MacList As List(Of String)) As Boolean
    Private Delegate Sub SetNetworkStatusDelegate()
    Private Delegate Function SetRescanRequiredDelegate(ByVal MacNum As String) As Boolean
    Private Delegate Function SetResetRequiredDelegate(ByVal IsRequired As Boolean, ByVal MacNum As String) As Boolean
    Private Delegate Sub SetSaveRequiredDelegate(ByVal IsRequired As Boolean)
    Private Delegate Function SetUpdateRequiredDelegate(ByVal IsRequired As Boolean, ByVal MacNum As String) As Boolean
    Private Delegate Function SetWasVerifiedDelegate(ByVal WasVerified As Boolean, ByVal MacNum As String) As Boolean

    ''' <summary>
    ''' The values are fixed explicitly at 0 to 2, so code that stores or compares them as integers
    ''' keeps working if members are reordered.
    ''' </summary>
    Private Enum UpdateTypes As Integer
        UpdateChanged = 0
        UpdateAll = 1
        UpdateSelected = 2
    End Enum

End Class
