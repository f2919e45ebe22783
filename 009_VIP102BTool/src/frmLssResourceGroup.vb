''' <summary>
''' Extends the resource form with a checklist of the current box's groups, so the user can choose
''' which groups a resource belongs to. FillDeviceLists fills the base lists and then lists the
''' box's groups, each item keyed by its group ID. LoadGroupSettings then ticks the groups stored
''' for the selected accessory and resource. A tick made by the user sets m_GroupsChanged and the
''' changed state, while m_IgnoreClicks suppresses this during filling and loading.
''' GetGroupsIfChanged turns the ticked items into membership records, but only after a change.
''' </summary>
Friend Class frmLssResourceGroup
    Inherits frmLssResource
    ''' <summary>
    ''' Set by user ticks and cleared by LoadGroupSettings; GetGroupsIfChanged builds records only
    ''' while it is True.
    ''' </summary>
    Protected m_GroupsChanged As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()          ' This call is required by the Windows Form Designer.
    End Sub


#Region "Control Events"
    ''' <summary>
    ''' Ticks only the unticked items. Each tick raises ItemCheck, so unless m_IgnoreClicks is set,
    ''' this marks the groups as changed.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAllGroups.Click
        Try
            For Each lItem As ListViewItem In lvGroups.Items
                If (lItem.Checked = False) Then lItem.Checked = True
            Next
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNoneGroups.Click
        Try
            ClearAllGroups()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Any toggle counts as a change, even one that returns an item to its stored state.
    ''' </summary>
    Private Sub lvGroups_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvGroups.ItemCheck
        Try
            If (m_IgnoreClicks = False) Then
                m_GroupsChanged = True
                SetChangedState(True)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Unticks only the ticked items. When called from LoadGroupSettings, m_IgnoreClicks is already
    ''' True, so these ItemCheck events don't mark a change.
    ''' </summary>
    Protected Sub ClearAllGroups()
        Try
            For Each lItem As ListViewItem In lvGroups.Items
                If (lItem.Checked = True) Then lItem.Checked = False
            Next
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Protected Function FillAvailableGroups() As Boolean
        Dim bSts As Boolean
        Dim PrevState As Boolean = False
        Dim BoxItem As VoipDataAccess.DataItems.dbBox = Nothing
        Dim GroupList As System.Collections.Generic.List(Of VoipDataAccess.DataItems.dbGroup) = Nothing

        Try
            bSts = True
            ' Saves the caller's ignore state so the Finally block restores it rather than forcing
            ' False, which keeps a nested call from re-enabling change tracking too early.
            PrevState = m_IgnoreClicks
            m_IgnoreClicks = True
            lvGroups.BeginUpdate()
            ' The list is cleared on every call, so with no MAC number it is left empty and the
            ' result is True.
            lvGroups.Items.Clear()

            If (Len(m_MacNum) > 0) Then
                If (modVIPTool.dbAccess.Groups_GetByBox(m_MacNum, GroupList) = False) Then
                    bSts = False
                Else
                    If (GroupList.Count > 0) Then
                        If (modVIPTool.dbAccess.Boxes_GetItem(BoxItem, m_MacNum) = False) Then
                            bSts = False
                        Else
                            ' When the box's software version has the scope feature, every group
                            ' is listed; otherwise only groups with ScopeID 0 are. For example, a
                            ' group with ScopeID 3 is hidden on a box without the feature.
                            Dim CheckForScope As Boolean = modVIPTool.DEVINFO.Item(BoxItem.DevType).ScopeDefs.HasFeature(BoxItem.SoftwareMajor, BoxItem.SoftwareMinor, BoxItem.SoftwareBuild)
                            For i As Integer = 0 To GroupList.Count - 1
                                If (CheckForScope = True Or (CheckForScope = False And GroupList.Item(i).ScopeID = 0)) Then
                                    Dim lItem As ListViewItem = New ListViewItem(GroupList.Item(i).ToString)
                                    ' The item Name holds the group ID, so LoadGroupSettings can
                                    ' find items by key and GetGroupsIfChanged can read the ID
                                    ' back.
                                    lItem.Name = GroupList.Item(i).GroupID
                                    lItem.Checked = False
                                    lvGroups.Items.Add(lItem)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            Return bSts
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvGroups.EndUpdate()
            m_IgnoreClicks = PrevState
        End Try
    End Function

    Protected Overrides Function FillDeviceLists() As Boolean
        Try
            Dim bSts As Boolean = True

            ' Both fills run even if the first one fails; the result is False if either fails.
            If (MyBase.FillDeviceLists() = False) Then bSts = False
            If (FillAvailableGroups() = False) Then bSts = False

            Return bSts
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Protected Function GetGroupsIfChanged(ByRef MemList As System.Collections.Generic.List(Of VoipDataAccess.DataItemsLSS.dbLSSGroupMemList)) As Boolean
        Dim bSts As Boolean

        Try
            bSts = True
            ' MemList is always replaced by a new list. True with an empty list means either that
            ' nothing changed or that every group was unticked.
            MemList = New System.Collections.Generic.List(Of VoipDataAccess.DataItemsLSS.dbLSSGroupMemList)

            If (m_GroupsChanged = True) Then
                If (Len(m_MacNum) = 0) Then
                    bSts = False
                ElseIf (ValidResourceVisible() = False) Then
                    bSts = False
                Else
                    For Each lItem As ListViewItem In lvGroups.Items
                        If (lItem.Checked = True) Then
                            Dim Item As New VoipDataAccess.DataItemsLSS.dbLSSGroupMemList
                            Item.MacNum = m_MacNum
                            Item.AccessoryNum = m_CurrAccessory
                            Item.ResourceType = m_ResourceType
                            Item.ResourceIndex = m_CurrResource
                            Item.GroupID = lItem.Name
                            MemList.Add(Item)
                        End If
                    Next
                End If
            End If

            Return bSts
        Catch ex As Exception
            bSts = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' On failure MemList is emptied, so the caller never receives a partial list.
            If (bSts = False) Then
                If (MemList Is Nothing = False) Then MemList.Clear()
            End If
        End Try
    End Function

    Protected Function LoadGroupSettings() As Boolean
        Dim PrevState As Boolean
        Dim ResGroupList As System.Collections.Generic.List(Of String) = Nothing

        Try
            Dim bSts As Boolean = True

            PrevState = m_IgnoreClicks
            m_IgnoreClicks = True
            ' If no groups are listed, nothing is cleared or loaded and the result is True.
            If (lvGroups.Items.Count > 0) Then
                ClearAllGroups()

                If (ValidResourceVisible() = True) Then
                    If (modVIPTool.dbAccess.LssGroupMemList_GetMembers(m_MacNum, m_CurrAccessory, m_ResourceType, m_CurrResource, ResGroupList) = False) Then
                        bSts = False
                    Else
                        For Each sGroupID As String In ResGroupList
                            ' Stored group IDs without a listed item, such as scoped groups hidden
                            ' by FillAvailableGroups, are skipped.
                            If (lvGroups.Items.ContainsKey(sGroupID) = True) Then
                                lvGroups.Items(sGroupID).Checked = True
                            End If
                        Next
                    End If
                End If
            End If

            Return bSts
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs even on failure, so after any load the current ticks count as unchanged until
            ' the user edits them.
            m_GroupsChanged = False
            m_IgnoreClicks = PrevState
        End Try
    End Function
End Class
