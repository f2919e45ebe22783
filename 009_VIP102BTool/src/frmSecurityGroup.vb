Imports VoipDataAccess
Imports VoipDataAccess.DataItems

''' <summary>
''' Edits the dialing permissions of the single group in GroupID. The caller should read
''' GroupChanged and IsSuperDest only after the dialog closes with OK.
''' </summary>
Friend Class frmSecurityGroup

    ' This form will show the permissions for ONE destination group
    ' *ALL* - Users, Audio Sources, Channel Sources

    ' ----------------------------------------------------------------------------------------
    ' Private Constants
    ' ----------------------------------------------------------------------------------------
    Private Const SourcePrefix As String = "S"

    ' ----------------------------------------------------------------------------------------
    ' Item types for group and permission lists
    ' ----------------------------------------------------------------------------------------
    Private Enum ListItemTypes
        TypeUnknown = 0
        TypeUser = 1
        ''' <summary>
        ''' DestListItemIsSuper compares this value against the image-column tag of an item.
        ''' </summary>
        TypeAudio = 2
        TypeChnlSrc = 3
        TypeChnlDst = 4
    End Enum

    ' ----------------------------------------------------------------------------------------
    ' NOTE - These items are blackboxes - logic is in GuiScaler
    ' ----------------------------------------------------------------------------------------
    Private m_Scaler As New GuiScaler      ' Scales the form correctly...

    ' ----------------------------------------------------------------------------------------
    ' List sorters
    ' ----------------------------------------------------------------------------------------
    Private m_DestSorter As clsListViewSorter = Nothing

    ' ----------------------------------------------------------------------------------------
    ' Member variables
    ' ----------------------------------------------------------------------------------------
    Private m_GroupID As String             ' Group we are working with
    Private m_IsSuperDest As Boolean        ' Is this a super destination group (everyone can call it)
    Private m_GroupChanged As Boolean
    Private m_IgnoreClicks As Boolean
    Private m_HideGlobal As Boolean
    Private m_DestPermChanged As Boolean    ' Did the destination permissions change?

    ' ----------------------------------------------------------------------------------------
    ' When the scaling of the form changes, VB.NET doesn't always scale all the fields correctly.. So we catch it and do
    ' it manually.
    ' ----------------------------------------------------------------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' The base scaling runs first so the scaler sees the new factor before images and
            ' columns are rebuilt at that size.
            MyBase.ScaleControl(factor, specified)

            ' Get the new current scale
            m_Scaler.AdjustCurrentFactor(factor)

            ' Reset our button and list view images
            '
            SetupButtonImages()
            BuildImageList()

            ' Force an adjustment to the column width
            '
            GuiScaler.ScaleListViewColumns(lvDest, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub frmSecurityGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Success As Boolean

        Try
            Success = True

            ' Setup the form first
            '
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor

            Me.Icon = My.Resources.LockIcon
            ' GroupID must be set before the form loads. Everything loaded and saved here is keyed
            ' on it.
            Me.Text = "Group Security and Permissions - ( Group " + m_GroupID + " )"

            ' Setup other defaults that are size based, because the size may change before the form is 
            ' actually loaded (viewed)
            m_HideGlobal = False

            m_DestSorter = New clsListViewSorter
            m_DestSorter.OrderForSort = SortOrder.Descending
            m_DestSorter.ColumnForSort = chDestImg.Index

            ' Set the group image information
            '
            If lvDest.SmallImageList Is Nothing Then
                If Not BuildImageList() Then
                    Success = False
                End If
            End If

            ' Fill the form
            '
            If Not LoadData() Then
                Success = False
            End If

            ' Set the dest information. This should always be called after LoadData because LoadDate sets the
            ' local variable
            '
            If Not SetupSuperDest() Then
                Success = False
            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            m_DestPermChanged = False
            ' Loading resets every output flag. IsSuperDest stays False until a save commits, even
            ' for a group that is already super.
            m_IsSuperDest = False
            m_GroupChanged = False

            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default

            If Not Success Then
                MsgBox("Errors occurred and the proper settings may not be displayed.", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Try
    End Sub

    Public Property GroupID() As String
        Get
            Return m_GroupID
        End Get
        Set(ByVal Value As String)
            m_GroupID = Value
        End Set
    End Property
    Public ReadOnly Property GroupChanged() As Boolean
        Get
            Return m_GroupChanged
        End Get
    End Property
    Public ReadOnly Property IsSuperDest() As Boolean
        Get
            Return m_IsSuperDest
        End Get
    End Property
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            m_GroupChanged = False
            m_DestPermChanged = False
            ' Clearing the flags means the caller sees GroupChanged = False after Cancel.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' On a failed save the dialog stays open, so the user can retry or cancel.
            If SaveData() Then
                DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MsgBox("Security settings for the group could not be saved at this time", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------------------
    ' Selects all the destination items
    ' ----------------------------------------------------------------------------------------
    Private Sub cmdAllDest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAllDest.Click
        Dim lvItem As ListViewItem

        Try
            For Each lvItem In lvDest.Items
                If Not lvItem.Checked Then              ' So we don't fire excess callbacks for every item changed. 
                    lvItem.Checked = True
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------------------
    ' Select no destination items - items that are supers will not be reset
    ' ----------------------------------------------------------------------------------------
    Private Sub cmdNoneDest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNoneDest.Click
        Dim lvItem As ListViewItem

        Try
            For Each lvItem In lvDest.Items
                If lvItem.Checked Then
                    ' Super items stay checked, matching the lock in lvDest_ItemCheck.
                    If Not DestListItemIsSuper(lvItem) Then
                        lvItem.Checked = False
                    End If
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------------------
    ' Set the super flag 
    ' ----------------------------------------------------------------------------------------
    Private Sub chkSuperDest_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSuperDest.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_DestPermChanged = True
            End If

            ' This runs even while m_IgnoreClicks is set, so the load-time check still switches
            ' the list and globe. The list is not refilled. A group loaded as super still shows
            ' every item checked when the box is cleared.
            SetupSuperDest()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub lvDest_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDest.ColumnClick
        Try
            If e.Column = chDestImg.Index Then
                m_DestSorter.SortOnColumnClick(Me.lvDest, e.Column, True, True)      ' Need to keep up with the size... we use it for totals... 
            Else
                m_DestSorter.SortOnColumnClick(Me.lvDest, e.Column, False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub lvDest_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvDest.ItemCheck
        Dim lvItem As ListViewItem

        Try
            If Not m_IgnoreClicks Then
                lvItem = lvDest.Items(e.Index)
                ' ItemCheck fires before the change is applied, so forcing NewValue here keeps
                ' super items checked whatever the user clicks.
                If DestListItemIsSuper(lvItem) Then
                    e.NewValue = CheckState.Checked
                End If
                ' A click that ends up with no change, such as one on a super item, does not count
                ' as an edit.
                If e.NewValue <> e.CurrentValue Then
                    m_DestPermChanged = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ----------------------------------------------------------------------------------------
    ' Create the smal icon image list..
    ' ----------------------------------------------------------------------------------------
    Private Function BuildImageList() As Boolean
        Dim ilSmall As ImageList = Nothing
        Dim ilScaledSm As ImageList = Nothing

        Try
            BuildImageList = True

            ' Set the group image information
            '
            ilSmall = SecurityImages.CreateImageList(m_Scaler.UseLargeImages)
            If ilSmall Is Nothing Then
                BuildImageList = False
            Else
                ilScaledSm = m_Scaler.ScaleImageListByCurrent(ilSmall, True, True)
            End If
        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' This always assigns, so a failed build leaves the list with no image list, not the
            ' old one.
            lvDest.SmallImageList = ilScaledSm
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Create a key name for a listitem.  Notice that this *must* match the DataAccessObjects
    ' keyname for the key
    ' ----------------------------------------------------------------------------------------
    Private Function BuildSourceKey(ByVal SecureID As Integer) As String
        Try
            ' Gives "S42" for SecureID 42. ExtractSecureID and the keys in NothingRemoved rely on
            ' this exact format.
            Return (SourcePrefix & CStr(SecureID))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' DestListItemIsSuper
    '
    ' Because of bitmaps being dependent on "ALL" destinations, any supers in the Dialing list
    ' always disply with a "check". If thats the case, when enabling or disabling a either the
    ' whole super group, or individual items, we need to re-check those items with the globe
    ' so that they don't appear as different, even though they are 'really' all selected... 
    ' ----------------------------------------------------------------------------------------
    Private Function DestListItemIsSuper(ByRef lvItem As ListViewItem) As Boolean
        Dim Found As Boolean

        Try
            Found = False

            If CInt(Val(lvItem.SubItems(chDestImg.Index).Tag)) = ListItemTypes.TypeAudio Then
                Found = True
            End If

            Return Found
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Found
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Get the secure information
    ' ----------------------------------------------------------------------------------------
    Private Function ExtractSecureID(ByVal ItemKey As String) As Integer
        Dim SecureStr As String
        Dim ItemSecureID As Integer

        Try
            ItemSecureID = 0

            ' First, make sure we have a key at all...
            '
            If Len(ItemKey) > 0 Then
                ' Next, make sure we have a source prefix at all...
                '
                If Mid(ItemKey, 1, Len(SourcePrefix)) = SourcePrefix Then
                    ' Strip off the prefix and grab the entity id
                    '
                    SecureStr = Mid(ItemKey, Len(SourcePrefix) + 1)

                    ' Make sure a SecureID was there
                    '
                    If Len(SecureStr) > 0 Then
                        ' Val stops at the first non-digit, so "S12ab" yields 12.
                        ItemSecureID = CInt(Val(SecureStr))
                    End If
                End If
            End If

            Return ItemSecureID
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ItemSecureID
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Fills the destination list. 
    '
    ' Note that this has special code to set the "supers" which would be a check in a super 
    ' group vs. individual rights for groups which are individually filled. 
    ' ----------------------------------------------------------------------------------------
    Private Function FillDestList(ByVal SuperDest As Boolean) As Boolean
        Dim Success As Boolean
        Dim i As Integer
        Dim ModelNumber As String
        Dim DevType As Integer
        Dim ListImageIndex As Integer
        Dim MapExists As Boolean
        Dim SecureStr As String
        Dim SecureID As Integer
        Dim ShouldAdded As Boolean
        Dim DevDetected As Boolean
        Dim SuperSource As Boolean
        Dim NewItem As ListViewItem
        Dim DevVersion As Version
        Dim ScopeMap As Dictionary(Of String, Integer) = Nothing            ' Key is mac address, value is # of maps
        Dim UserList As List(Of dbSecureUser) = Nothing
        Dim PortList As List(Of dbSecurePort) = Nothing
        Dim BoxList As Dictionary(Of String, dbSecureBox) = Nothing
        Dim MapDict As Dictionary(Of Integer, dbPermGroup) = Nothing

        Try
            Success = True

            ' Get rid of the old stuff
            '
            lvDest.BeginUpdate()
            lvDest.Items.Clear()

            ' Put the list in secureStr item order.. 
            '
            lvDest.ListViewItemSorter = Nothing
            lvDest.FullRowSelect = True
            lvDest.CheckBoxes = True
            lvDest.View = View.Details
            lvDest.MultiSelect = True
            lvDest.HideSelection = False

            ' Get the existing maps if we are not a super dest
            '
            If SuperDest = False Then
                ' Maps are read only for a non-super group. For a super group every item is
                ' checked regardless.
                If Not dbAccess.SecureGroupMaps_GetPermByGroup(Me.m_GroupID, MapDict) Then
                    Success = False
                End If
            End If

            ' Get all the users
            '
            If dbAccess.SecureUsers_GetAll(UserList) Then
                If UserList.Count > 0 Then
                    For i = 0 To UserList.Count - 1
                        SuperSource = UserList(i).SuperSource
                        ' With HideGlobal set, super-source users are not listed at all.
                        If ((SuperSource = False) Or (SuperSource = True And m_HideGlobal = False)) Then
                            SecureID = UserList(i).SecureID
                            SecureStr = BuildSourceKey(SecureID)
                            If Len(SecureStr) = 0 Then
                                Success = False
                            Else
                                ListImageIndex = SecurityImages.GetUserIndex(SuperSource)
                                NewItem = New ListViewItem("", ListImageIndex)
                                NewItem.Name = SecureStr
                                NewItem.SubItems.Add(UserList(i).UserDesc)
                                NewItem.SubItems.Add("User")

                                ' The image index goes on the first subitem and the item type on
                                ' the type column. DestListItemIsSuper reads the first of these.
                                NewItem.SubItems(chDestImg.Index).Tag = ListImageIndex
                                NewItem.SubItems(chDestType.Index).Tag = ListItemTypes.TypeUser

                                ' If this group is global - then everyone can dial it no matter what.. 
                                '
                                If SuperSource Or SuperDest Then
                                    ' Super sources, or every item in a super group, are shown
                                    ' checked whatever the stored maps say.
                                    NewItem.Checked = True
                                ElseIf Not (MapDict Is Nothing) Then
                                    If MapDict.ContainsKey(SecureID) Then
                                        If MapDict(SecureID).DialAllowed = True Then
                                            NewItem.Checked = True
                                        End If
                                    End If
                                End If

                                lvDest.Items.Add(NewItem)
                            End If
                        End If
                    Next
                End If
            Else
                ' A failed lookup marks the load as partial but the rest of the list is still
                ' filled.
                Success = False
            End If

            ' Get the all the ports
            '
            If dbAccess.SecurePorts_GetAll(PortList) Then
                If PortList.Count > 0 Then

                    ' Get a list of the map names
                    '
                    If Not dbAccess.SecureBoxes_GetAll(Nothing, BoxList) Then
                        Success = False
                    End If

                    ' Get a list of the scope maps
                    '
                    If Not dbAccess.Groups_GetScopeByID(Me.GroupID, ScopeMap) Then
                        Success = False
                    End If

                    ' Get the list of ports
                    '
                    For i = 0 To PortList.Count - 1
                        ' DevDetected starts true, so a port is left out only when its key is
                        ' empty or its known box lacks the scope feature. Ports with no scope
                        ' count or no box record are still listed.
                        DevDetected = True
                        MapExists = False
                        ModelNumber = PortList(i).MacNum
                        SecureID = PortList(i).SecureID
                        SuperSource = PortList(i).SuperSource

                        If ((SuperSource = False) Or (SuperSource = True And m_HideGlobal = False)) Then
                            SecureStr = BuildSourceKey(SecureID)
                            If Len(SecureStr) = 0 Then
                                Success = False
                                DevDetected = False
                            Else
                                ' Only show if a scope file exists for the device..
                                '
                                If Not ScopeMap Is Nothing Then
                                    ' A device's own entry takes precedence even when its count is
                                    ' zero. Only devices with no entry of their own fall back to
                                    ' the fixed key below.
                                    If ScopeMap.ContainsKey(ModelNumber) Then
                                        If ScopeMap(ModelNumber) > 0 Then
                                            MapExists = True
                                        End If
                                    ElseIf ScopeMap.ContainsKey("00-00-00-00-00-00") Then
                                        If ScopeMap("00-00-00-00-00-00") > 0 Then
                                            MapExists = True
                                        End If
                                    End If
                                End If

                                ' Check to see if a real map supports this feature
                                '
                                If MapExists Then
                                    If Not BoxList Is Nothing Then
                                        If BoxList.ContainsKey(ModelNumber) Then
                                            DevType = BoxList(ModelNumber).DevType
                                            DevVersion = BoxList(ModelNumber).GetVersion()
                                            ' DevType indexes DEVINFO directly, so each box's
                                            ' DevType must be a valid DEVINFO index.
                                            If Not DEVINFO(DevType).ScopeDefs.HasFeature(DevVersion) Then
                                                DevDetected = False
                                            End If
                                        End If
                                    End If
                                End If


                                ' Add it if we should
                                '
                                If DevDetected Then
                                    ListImageIndex = SecurityImages.GetChnlSrcIndex(SuperSource)
                                    NewItem = New ListViewItem("", ListImageIndex)
                                    With NewItem
                                        .Name = SecureStr
                                        .SubItems.Add(PortList(i).ToString)
                                        .SubItems.Add("Device Channel")
                                        .SubItems(chDestImg.Index).Tag = ListImageIndex
                                        .SubItems(chDestType.Index).Tag = ListItemTypes.TypeChnlSrc

                                        ' If this group is global - then everyone can dial it no matter what.. 
                                        '
                                        If SuperSource Or SuperDest Then
                                            .Checked = True
                                        ElseIf Not (MapDict Is Nothing) Then
                                            If MapDict.ContainsKey(SecureID) Then
                                                If MapDict(SecureID).DialAllowed = True Then
                                                    .Checked = True
                                                End If
                                            End If
                                        End If
                                    End With

                                    ' Add it to the list
                                    '
                                    lvDest.Items.Add(NewItem)
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                Success = False
            End If

            ' Size the type column to fit
            '
            lvDest.Columns(chDestType.Index).Width = -2
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvDest.EndUpdate()
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Load the information for the form
    ' ----------------------------------------------------------------------------------------
    Private Function LoadData() As Boolean
        Dim Success As Boolean
        Dim SuperDest As Boolean
        Dim SecureSystem As dbSecureSystem = Nothing
        Dim MemberGroup As dbSecureGroup = Nothing

        Try
            Success = True

            ' get global setting for users
            '
            m_HideGlobal = False
            If (dbAccess.SecureSystem_GetItem(SecureSystem)) Then
                m_HideGlobal = SecureSystem.HideGlobal
            End If

            ' Create a new member group for this effort
            '
            If Not dbAccess.SecureGroups_GetItem(m_GroupID, MemberGroup) Then
                Success = False
                SuperDest = False
            Else
                ' this is the real SuperDest variable
                SuperDest = MemberGroup.SuperDest
                Me.chkSuperDest.Checked = SuperDest
            End If

            ' Fill the destination list
            '
            If Not FillDestList(SuperDest) Then
                Success = False
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Save the information
    ' ----------------------------------------------------------------------------------------
    Private Function SaveData() As Boolean
        Dim Success As Boolean
        Dim SuperDest As Boolean
        Dim SecureGroup As dbSecureGroup
        Dim DestEntitiesChanged As Boolean
        Dim TransError As String = ""

        Try
            Success = True

            ' First, see if we have are editing users, if we are editing ports,
            ' or if everything has shifted in the system, it is likely that
            ' the maps will be corrupted.
            '
            DestEntitiesChanged = False
            ' When no permission changed, nothing is written and this returns True. OK then closes
            ' the dialog with GroupChanged still False.
            If m_DestPermChanged Then
                Me.Cursor = Cursors.WaitCursor

                ' Get the super flags
                '
                SuperDest = Me.chkSuperDest.Checked

                ' Fill up the group item with the information and add the grp item
                '
                SecureGroup = New dbSecureGroup
                SecureGroup.GroupID = m_GroupID
                SecureGroup.SuperDest = SuperDest

                ' Begin the transaction
                '
                If Not dbAccess.Transaction_Begin(TransError) Then
                    Success = False
                Else
                    ' Save the super destination information to the entity
                    '
                    If Success Then
                        If Not dbAccess.SecureGroups_AddEdit(SecureGroup) Then
                            Success = False
                        End If
                    End If

                    ' Save the group destination permission information
                    '
                    If Success Then
                        If Not SaveDestPermissions(SuperDest, DestEntitiesChanged) Then
                            Success = False
                        End If
                    End If

                    ' If we changed destinations, we need to synchronize the group
                    '
                    If Success Then
                        ' Synchronize only when SetPermByGroup reports that maps were added.
                        If DestEntitiesChanged Then
                            If Not dbAccess.Security_Synchronize_Mappings(m_GroupID) Then
                                Success = False
                            End If
                        End If
                    End If

                    ' This device should be "configured" next time
                    '
                    If Success Then
                        If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                            Success = False
                        End If
                    End If

                    ' Commit
                    '
                    If Not Success Then
                        dbAccess.Transaction_Rollback()
                    ElseIf Not dbAccess.Transaction_Commit() Then
                        Success = False
                    Else
                        ' GroupChanged and IsSuperDest change only after a successful commit.
                        m_GroupChanged = True
                        m_IsSuperDest = SuperDest
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(TransError)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Save the group dest perm
    ' ----------------------------------------------------------------------------------------
    Private Function SaveDestPermissions(ByVal SuperDest As Boolean, ByRef AnyMapsAdded As Boolean) As Boolean
        Dim Success As Boolean
        Dim ItemKey As String
        Dim SecureID As Integer
        Dim lvItem As ListViewItem
        Dim SecureGroupMap As dbPermGroup
        Dim NothingRemoved As HashSet(Of String)        ' Stuff we want to ignore

        Dim IdList As List(Of dbSecureID) = Nothing     ' contains the id's to put in every group 
        Dim MapList As List(Of dbPermGroup) = Nothing   ' group-id, secure-id individual map items
        Dim TempCount As Integer
        Dim IsSuper As Boolean

        Try
            Success = True
            AnyMapsAdded = False

            ' Init the emtpy id list
            '
            NothingRemoved = New HashSet(Of String)
            MapList = New List(Of dbPermGroup)

            ' First do the SuperDest and Super Source fields. This only applies if we are editing all users
            ' If superdest to true we set everone to be dialing this dest.. 
            ' If not, we remove any that are members of a super group.
            ' We also check for global membership
            '
            ' If none are in the DB, they still will have an entry that indicates them as being a member of
            ' our group. 
            '
            If (SuperDest = True) Or (m_HideGlobal = True) Then
                ' SuperDest passes False to SecureIDS_GetAll; HideGlobal alone passes True. Each
                ' returned id gets a DialAllowed = True map.
                IsSuper = ((SuperDest = False) And (m_HideGlobal = True))
                If Not dbAccess.SecureIDS_GetAll(IsSuper, IdList) Then
                    Success = False
                ElseIf IdList.Count > 0 Then
                    For TempCount = 0 To IdList.Count - 1
                        SecureID = IdList(TempCount).SecureID
                        ItemKey = BuildSourceKey(SecureID)

                        SecureGroupMap = New dbPermGroup
                        SecureGroupMap.GroupID = m_GroupID
                        SecureGroupMap.SecureID = SecureID
                        SecureGroupMap.DialAllowed = True
                        MapList.Add(SecureGroupMap)

                        ' Add to our list of stuff we do not care about later..
                        '
                        If Len(ItemKey) > 0 Then
                            ' Ids recorded here are skipped by the list loop below, so one
                            ' SecureID never gets two map entries in MapList.
                            NothingRemoved.Add(ItemKey)
                        End If
                    Next
                End If
            End If

            ' Only deal with the items we can control...
            '
            If SuperDest = False Then
                For Each lvItem In lvDest.Items
                    ItemKey = lvItem.Name

                    ' If the item is a super user or it is checked, lets add it
                    '
                    If NothingRemoved.Contains(ItemKey) = False Then
                        SecureID = ExtractSecureID(ItemKey)
                        If SecureID > 0 Then
                            SecureGroupMap = New dbPermGroup
                            SecureGroupMap.GroupID = m_GroupID
                            SecureGroupMap.SecureID = SecureID
                            ' Super items are always saved as allowed even if shown unchecked.
                            ' Unchecked items still get a map with DialAllowed = False, so every
                            ' listed id is written.
                            SecureGroupMap.DialAllowed = DestListItemIsSuper(lvItem) OrElse lvItem.Checked
                            MapList.Add(SecureGroupMap)
                        End If
                    End If
                Next
            End If

            ' Set the new list, making sure that only items actually added to list get called.
            '
            If Success = True AndAlso (MapList.Count > 0) Then
                If Not dbAccess.SecureGroupMaps_SetPermByGroup(m_GroupID, MapList, AnyMapsAdded) Then
                    Success = False
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ' ----------------------------------------------------------------------------------------
    ' Used to Show different images based on the scale of the form
    ' ----------------------------------------------------------------------------------------
    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                pbSuperDest.Image = My.Resources.GlobeLarge
            Else
                pbSuperDest.Image = My.Resources.GlobeSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------------------
    ' Setup the super
    ' ----------------------------------------------------------------------------------------
    Private Function SetupSuperDest() As Boolean
        Dim SuperDest As Boolean

        Try
            SuperDest = Me.chkSuperDest.Checked
            ' In super mode the list and its All/None buttons are hidden, because every source may
            ' dial the group.
            pbSuperDest.Visible = SuperDest
            lvDest.Visible = Not SuperDest
            cmdAllDest.Visible = Not SuperDest
            cmdNoneDest.Visible = Not SuperDest

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
