' Lets the user pick a group and tick which device channels belong to it, then writes the changes
' back through dbAccess. On load, LoadMainData builds one cached ListViewItem per eligible box
' channel and fills the group combo. LoadGroupSettings then shows the cached items allowed for the
' current group, through FillListForGroup, and ticks its existing members. Ticks made by the user
' set m_InfoChanged, and SaveData compares the ticks with the stored per-box membership and writes
' only the boxes that differ, in one transaction. The current group is saved before switching to
' another group and again on closing, while m_IgnoreClicks keeps ticks and selections set by code
' from counting as edits.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common

Friend Class frmGroupMembers
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Subitem indexes of lv1. LoadMainData adds subitems in exactly this order, so
	''' FillListForGroup and SaveData can read the MAC, device type, version and channel from these
	''' positions.
	''' </summary>
	Private Const BoxCol As Integer = 0
	Private Const ChannelCol As Integer = 1
	Private Const CodeCol As Integer = 2
	Private Const DescCol As Integer = 3
	Private Const CIDCol As Integer = 4
	Private Const MacCol As Integer = 5
	Private Const DevTypeCol As Integer = 6
	Private Const VersCol As Integer = 7

	''' <summary>
	''' Set from dbAccess.Groups_AnyScoped. When False, every cached item is shown for every group
	''' and the list is filled only once.
	''' </summary>
	Private m_AnyScoped As Boolean = False
	''' <summary>
	''' True only after the user changes a tick. SaveData does nothing while it is False, and
	''' LoadGroupSettings resets it after loading a group.
	''' </summary>
	Private m_InfoChanged As Boolean = False
	''' <summary>
	''' While True, tick and selection events are not treated as user edits, so they raise no change
	''' flag and cause no save or reload on a group change.
	''' </summary>
	Private m_IgnoreClicks As Boolean = False
	''' <summary>
	''' GroupID of the group whose ticks are on screen; empty when nothing is selected.
	''' </summary>
	Private m_CurrentGroup As String = ""
	''' <summary>
	''' Set by SaveData when devices with the GroupMemList condition were marked for update, so that
	''' closing the form refreshes the main form once.
	''' </summary>
	Private m_MainNeedsRefresh As Boolean
	Private m_ListSorter As clsListViewSorter
	Private m_ListTracker As clsListItemTracker
	''' <summary>
	''' Every item built by LoadMainData, kept across group changes; FillListForGroup copies the
	''' allowed subset into lv1.
	''' </summary>
	Private m_ListItems As List(Of ListViewItem)
	''' <summary>
	''' Channel count per MAC, taken from the first channel row seen for each box. It is passed to
	''' GroupMemList_GetLoadedByID and used by SaveData to size new member records.
	''' </summary>
	Private m_ChannelCounts As Dictionary(Of String, Integer) = Nothing

	Public Sub New()
		MyBase.New()
		' Keeps events raised while the designer sets properties from saving or reloading before
		' the form has loaded any data.
		m_IgnoreClicks = True
		InitializeComponent()
		m_IgnoreClicks = False
	End Sub
	''' <summary>
	''' Keeps the list column widths in step with the form when it is scaled.
	''' </summary>
	Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
		Try
			MyBase.ScaleControl(factor, specified)
			GuiScaler.ScaleListViewColumns(lv1, factor)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	Private Sub frmGroupsMembers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' Held True through loading so that selecting the first group inside LoadMainData only
			' records m_CurrentGroup; the group is then loaded once, explicitly, below.
			m_IgnoreClicks = True
			Me.Cursor = Cursors.WaitCursor
			Me.Icon = My.Resources.BoxGray
			' The tracker adds and clears lv1 items and finds them again by key in
			' LoadGroupSettings.
			m_ListTracker = New clsListItemTracker(lv1)
			m_ListSorter = New clsListViewSorter
			LoadMainData()
			LoadGroupSettings(m_CurrentGroup)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' Cleared even on failure, so a main-form refresh is only requested for saves made
			' after loading.
			m_MainNeedsRefresh = False
			m_IgnoreClicks = False
			Me.Cursor = Cursors.Default
		End Try
	End Sub
	Private Sub frmGroupMembers_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Try
			Dim DoClose As Boolean = False
			' Select Case True evaluates the cases in order and stops at the first True one, so
			' the question is asked only when SaveData fails.
			Select Case True
				Case SaveData(m_CurrentGroup)
					DoClose = True
				Case MsgBox("All data for the group '" & m_CurrentGroup & "' could not be saved.  " & "Continue to close?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), "Data Error") = MsgBoxResult.Yes
					DoClose = True
			End Select
			If DoClose = True Then
				' The main form is refreshed once here rather than after each save, because
				' several group switches may each have marked devices.
				If m_MainNeedsRefresh = True Then
					Me.Cursor = Cursors.WaitCursor
					frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
				End If
			Else
				' Keeps the form open when the user declines to close with unsaved data.
				e.Cancel = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub
	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try
			Me.Close()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
		Try
			Dim TheItem As ListViewItem
			' Skips the loop when every item is already ticked. Each tick that does change raises
			' ItemChecked, which marks the data as changed.
			If lv1.CheckedItems.Count <> lv1.Items.Count Then
				Try
					lv1.BeginUpdate()
					For Each TheItem In lv1.Items
						If TheItem.Checked = False Then
							TheItem.Checked = True
						End If
					Next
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
	Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
		Try
			Dim TheItem As ListViewItem
			' Skips the loop when nothing is ticked. Each untick raises ItemChecked, which marks
			' the data as changed.
			If lv1.CheckedItems.Count > 0 Then
				Try
					lv1.BeginUpdate()
					For Each TheItem In lv1.Items
						If TheItem.Checked = True Then
							TheItem.Checked = False
						End If
					Next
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
	Private Sub cboGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGroup.SelectedIndexChanged
		Try
			If m_IgnoreClicks = False Then
				' The previous group is saved before m_CurrentGroup is replaced. If the save
				' fails, the user is warned but the switch still happens, and LoadGroupSettings
				' then replaces the unsaved ticks with the new group's stored ones.
				If SaveData(m_CurrentGroup) = False Then
					MsgBox("All data for the group '" & m_CurrentGroup & "' could not be saved at this time.", _
						   MsgBoxStyle.Exclamation, "Data Error")
				End If
			End If
			If cboGroup.SelectedItem Is Nothing Then
				m_CurrentGroup = ""
			Else
				' The combo items are the dbGroup objects added by LoadMainData.
				m_CurrentGroup = CType(cboGroup.SelectedItem, dbGroup).GroupID
			End If
			' Skipped during Load, because the form's Load handler loads the group itself.
			If m_IgnoreClicks = False Then
				LoadGroupSettings(m_CurrentGroup)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
		Try
			' The Channel column is sorted with different sorter options from every other column.
			If e.Column = ChannelCol Then
				m_ListSorter.SortOnColumnClick(lv1, e.Column, True, True)
			Else
				m_ListSorter.SortOnColumnClick(lv1, e.Column, False)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	Private Sub lv1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked
		Try
			' Only user changes count; ticks set by code happen while m_IgnoreClicks is set.
			If m_IgnoreClicks = False Then
				m_InfoChanged = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	''' <summary>
	''' PageUp and PageDown on any control of the form step to the previous or next group. This runs
	''' the save-and-reload path of cboGroup_SelectedIndexChanged, and selection stops at either end
	''' of the list without wrapping.
	''' </summary>
	Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdAll.KeyDown, cmdClose.KeyDown, cmdNone.KeyDown, cboGroup.KeyDown, lv1.KeyDown
		Try
			If e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.PageDown Then
				Dim CurSel As Integer = cboGroup.SelectedIndex
				If e.KeyCode = Keys.PageUp Then
					If CurSel > 0 Then
						cboGroup.SelectedIndex = CurSel - 1
					End If
				Else
					If CurSel < cboGroup.Items.Count - 1 Then
						cboGroup.SelectedIndex = CurSel + 1
					End If
				End If
				' Stops the focused control from also acting on the key, for example by scrolling
				' lv1.
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

#Region "Private Functions (Input List)"
	''' <summary>
	''' Builds the key stored in each ListViewItem's Name: a MAC "&lt;mac&gt;" with channel 3 gives
	''' "&lt;mac&gt;;3". An empty MAC or a negative channel gives an empty string, which
	''' LoadMainData treats as a failure.
	''' </summary>
	Private Function BuildItemKey(ByVal MacNum As String, ByVal Channel As Integer) As String

		Dim ReturnVal As String = ""
		Try
			If (Len(MacNum) > 0) And (Channel >= 0) Then
				ReturnVal = MacNum & ";" & CStr(Channel)
			End If
			BuildItemKey = ReturnVal
		Catch
			BuildItemKey = ReturnVal
		End Try

	End Function
	''' <summary>
	''' Rebuilds lv1 from m_ListItems for the given group and returns False if clearing, the scope
	''' lookup or adding an item fails. When no group is scoped, the list is filled only while it is
	''' empty, so later group changes reuse the same items. Otherwise it is rebuilt on every call,
	''' because the visible set depends on the group's scope.
	''' </summary>
	Private Function FillListForGroup(ByVal GroupID As String) As Boolean
        Try

            Dim ReturnVal As Boolean = True
            Dim FillList As Boolean = False
            Dim BoxScoped As Boolean
            Dim Dev1Scoped As Boolean
            Dim ScopeKey As String
            Dim DevType As Integer
            Dim GroupScope As Dictionary(Of String, Integer) = Nothing

            Dim BoxItem As ListViewItem
            Dim DevVer As Version

            'Add the items which apply to this group

            If m_ListItems IsNot Nothing AndAlso m_ListItems.Count > 0 Then
                If lv1.Items.Count = 0 Then
                    FillList = True
                ElseIf m_AnyScoped = True Then
                    'Group changed, must reload
                    FillList = True
                End If
            End If

            If FillList = True Then
                Try
                    lv1.BeginUpdate()
                    ' Removing the sorter avoids a re-sort on every insert; SortListView applies
                    ' the current sort once at the end.
                    lv1.ListViewItemSorter = Nothing
                    ' -2 is the ListView auto-size width, applied both before and after the
                    ' rebuild.
                    lv1.Columns(CIDCol).Width = -2

                    If m_ListTracker.ClearList() = False Then
                        ReturnVal = False
                    End If

                    ' The scope table maps a MAC to a number, and only entries above zero restrict
                    ' a box.
                    If m_AnyScoped = True Then
                        If dbAccess.Groups_GetScopeByID(GroupID, GroupScope) = False Then
                            ReturnVal = False
                        End If
                    End If

                    ' If clearing or the scope lookup failed, nothing is added and the list stays
                    ' empty.
                    If ReturnVal = True Then
                        For Each BoxItem In m_ListItems
                            BoxScoped = False
                            Dev1Scoped = False
                            ' Items are reused between fills, so old ticks are cleared here;
                            ' LoadGroupSettings sets the current group's ticks afterwards.
                            BoxItem.Checked = False
                            If m_AnyScoped = False Then
                                'No boxes are scoped so it doesn't matter which group is selected
                                BoxScoped = True
                            Else
                                ' Looks up the box MAC first and falls back to the all-zero entry
                                ' only when the MAC has no entry of its own.
                                ScopeKey = BoxItem.SubItems(MacCol).Text
                                If GroupScope IsNot Nothing Then
                                    If GroupScope.ContainsKey(ScopeKey) = True Then
                                        If GroupScope(ScopeKey) > 0 Then
                                            Dev1Scoped = True
                                        End If
                                    ElseIf GroupScope.ContainsKey("00-00-00-00-00-00") = True Then
                                        If GroupScope("00-00-00-00-00-00") > 0 Then
                                            Dev1Scoped = True
                                        End If
                                    End If
                                End If
                                ' A box the scope does not restrict is shown. A restricted box is
                                ' shown only when its version text parses and its device type's
                                ' scope definitions report the feature for that version. For
                                ' example, with scope {box MAC: 1} and version text "2.1", the box
                                ' is shown only if HasFeature(2.1) is True, and an unparsable
                                ' version hides it.
                                If Dev1Scoped = False Then
                                    BoxScoped = True
                                Else
                                    DevType = CInt(Val(BoxItem.SubItems(DevTypeCol).Text))
										DevVer = Nothing
										If Version.TryParse(BoxItem.SubItems(VersCol).Text, DevVer) Then
											If DEVINFO(DevType).ScopeDefs.HasFeature(DevVer) Then
												BoxScoped = True
											End If
										End If
                                End If
                            End If
                            ' A failed add is remembered, but the remaining items are still added.
                            If BoxScoped = True Then
                                If m_ListTracker.AddItem(BoxItem) = False Then
                                    ReturnVal = False
                                End If
                            End If
                        Next
                    End If

                    lv1.Columns(CIDCol).Width = -2
                    'Sort the list
                    m_ListSorter.SortListView(lv1)
                Catch ex As Exception
                    ReturnVal = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    lv1.EndUpdate()
                End Try
            End If

            FillListForGroup = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillListForGroup = False
        End Try
    End Function
    ''' <summary>
    ''' Shows the given group: refills lv1 through FillListForGroup, unticks everything, then ticks
    ''' each channel that the stored membership marks. For example, a member record for a box with
    ''' ItemChannels 4 and channels 0 and 2 set ticks the items keyed "&lt;mac&gt;;0" and
    ''' "&lt;mac&gt;;2". Members whose item is not in the list, for example because the box is out
    ''' of scope, are skipped. Returns False if the fill or the member lookup fails.
    ''' </summary>
    Private Function LoadGroupSettings(ByVal GroupID As String) As Boolean
        Dim IgnoreClicks As Boolean
        Try

            Dim ReturnVal As Boolean = True
            Dim Channel As Integer
            Dim ItemMac As String
            Dim ItemChannels As Integer
            Dim MemberIsMember As Boolean
            Dim MemberKey As String
            Dim MemberItem As ListViewItem
            Dim MemberObject As dbGroupMember
            Dim GroupMembers As Dictionary(Of String, dbGroupMember) = Nothing

            'Select items which already have group members
            IgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            If FillListForGroup(GroupID) = False Then
                ReturnVal = False
            End If
            lv1.BeginUpdate()
            For Each MemberItem In lv1.Items
                ' Also unticks items reused without a refill, so ticks from the previous group
                ' never carry over.
                MemberItem.Checked = False
            Next
            If dbAccess.GroupMemList_GetLoadedByID(GroupID, m_ChannelCounts, GroupMembers) = False Then
                ReturnVal = False
            Else
                If GroupMembers.Count > 0 Then
                    For Each MemberObject In GroupMembers.Values
                        ItemMac = MemberObject.ItemMac
                        ItemChannels = MemberObject.ItemChannels
                        If ItemChannels > 0 Then
                            For Channel = 0 To ItemChannels - 1
                                MemberIsMember = MemberObject.IsMember(Channel)
                                If MemberIsMember Then
                                    MemberKey = BuildItemKey(ItemMac, Channel)
                                    MemberItem = m_ListTracker.GetItem(MemberKey)
                                    If MemberItem IsNot Nothing Then
                                        MemberItem.Checked = True
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            LoadGroupSettings = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadGroupSettings = False
        Finally
            lv1.EndUpdate()
            m_IgnoreClicks = IgnoreClicks
            ' Whatever was just loaded becomes the unchanged baseline, so SaveData has nothing to
            ' write until the user edits a tick.
            m_InfoChanged = False
            Me.Cursor = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the group combo and the cache of list items, one per box channel that may be a
    ''' group member, and selects the first group. It also fills m_ChannelCounts and sets
    ''' m_AnyScoped. Returns False if any lookup fails, while keeping whatever could be built.
    ''' </summary>
    Private Function LoadMainData() As Boolean
        Try

            Dim ReturnVal As Boolean = True

            Dim DevType As Integer 'actual value
            Dim ServerItem As ListViewItem
            Dim DataSetA As List(Of dbGroup) = Nothing
            Dim DataSetB As List(Of dbChannelInfo) = Nothing
            Dim iNum As Integer
            Dim Channel As Integer
            Dim NumChannels As Integer
            Dim MacNum As String
            Dim BoxName As String
            Dim ObjState As GlobalMemStates
            Dim ItemCompleteKey As String
            Dim ItemPortIndexString As String
            Dim ItemDisplayCID As String
            Dim GroupsWithMems As HashSet(Of Integer) = Nothing
            Dim ItemCanBeMember As Boolean
            Dim DevVer As Version
            Dim BoxFeatures As FeatureSet
            Dim DevIsScoped As Boolean
            Dim CardConfigs As Dictionary(Of String, List(Of Integer)) = Nothing
            Dim LoadedIn1s As List(Of Integer) = Nothing
            Dim FeatureDic As Dictionary(Of String, FeatureSet) = Nothing
            Dim FeatureTypes As List(Of FeatureTypes)
            Dim CurChanItems As HashSet(Of String)

            ReturnVal = True
            m_ListItems = New List(Of ListViewItem)
            m_ChannelCounts = New Dictionary(Of String, Integer)

            m_AnyScoped = dbAccess.Groups_AnyScoped()

            'Load a list of members for boxes with serial cards
            CardConfigs = New Dictionary(Of String, List(Of Integer))

            cboGroup.BeginUpdate()
            cboGroup.Items.Clear()

            If dbAccess.Groups_GetAllAvail(DataSetA, False, False, False) = False Then
                ReturnVal = False
            Else
                If DataSetA.Count > 0 Then
                    For iNum = 0 To DataSetA.Count - 1
                        cboGroup.Items.Add(DataSetA.Item(iNum))
                    Next

                    ' Device types that already have members in some group, used for the
                    ' ShowWhenMembers types below.
                    If dbAccess.GroupMemList_GetTypesWithMems(GroupsWithMems) = False Then
                        ReturnVal = False
                    End If

                    If dbAccess.Channels_GetForGroupMems(DataSetB) = False Then
                        ReturnVal = False
                    ElseIf DataSetB.Count > 0 Then

                        'Set to prevent the same channel being added twice (audio cards)
                        CurChanItems = New HashSet(Of String)

                        ' Features are fetched only for the feature types of the VPH group, and
                        ' only when there are any. Otherwise BoxFeatures stays Nothing and
                        ' AllowChannelCID receives Nothing.
                        FeatureTypes = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)
                        If FeatureTypes.Count > 0 Then
                            If dbAccess.Features_GetMultiSet(FeatureDic, FeatureTypes, Nothing, False) = False Then
                                ReturnVal = False
                            End If
                        End If

                        For Each BoxChan As dbChannelInfo In DataSetB
                            BoxFeatures = Nothing
                            ItemCanBeMember = False
                            DevIsScoped = False
                            ItemDisplayCID = String.Empty
                            MacNum = BoxChan.MacNum
                            BoxName = BoxChan.BoxName
                            DevType = BoxChan.DevType
                            Channel = BoxChan.Channel
                            NumChannels = BoxChan.NumChannels
                            DevVer = BoxChan.GetVersion

                            ObjState = DEVINFO(DevType).GlobalMemState

                            If FeatureDic IsNot Nothing Then
                                If FeatureDic.ContainsKey(MacNum) = True Then
                                    BoxFeatures = FeatureDic(MacNum)
                                End If
                            End If

                            ' Only the first channel row of a box sets its count.
                            If m_ChannelCounts.ContainsKey(MacNum) = False Then
                                m_ChannelCounts.Add(MacNum, NumChannels)
                            End If

                            ' Unnamed boxes are shown by their MAC.
                            If Len(BoxName) = 0 Then BoxName = MacNum

                            ' NeverShow types are never listed. ShowWhenMembers types are listed only
                            ' when some group already has members of that device type. All other
                            ' types are listed.
                            Select Case ObjState
                                Case GlobalMemStates.NeverShow
                                    ItemCanBeMember = False
                                Case GlobalMemStates.ShowWhenMembers
                                    If GroupsWithMems IsNot Nothing Then
                                        If GroupsWithMems.Contains(DevType) = True Then
                                            ItemCanBeMember = True
                                        End If
                                    End If
                                Case Else
                                    ItemCanBeMember = True
                            End Select

                            If ItemCanBeMember = True Then
                                ' Devices without serial cards list every channel. Devices with
                                ' serial cards list a channel only when the loaded card
                                ' configuration gives that channel group members.
                                If DEVINFO(DevType).HasSerialCards = False Then
                                    DevIsScoped = True
                                    If DEVINFO(DevType).AllowChannelCID(BoxFeatures, DevVer) Then
                                        ItemDisplayCID = BoxChan.CIDName
                                    End If
                                Else
                                    If DEVINFO(DevType).CardInfo IsNot Nothing Then
                                        If CardConfigs.ContainsKey(MacNum) Then
                                            LoadedIn1s = CardConfigs.Item(MacNum)
                                        Else
                                            LoadedIn1s = New List(Of Integer)
                                            If dbAccess.SerialCards_GetConfig(MacNum, DevType, LoadedIn1s) = True Then
                                                CardConfigs.Add(MacNum, LoadedIn1s)
                                            Else
                                                ' A failed configuration read is not cached, so a
                                                ' later channel of the same box tries again, and
                                                ' this channel is checked with a Nothing
                                                ' configuration.
                                                ReturnVal = False
                                                LoadedIn1s = Nothing
                                            End If
                                        End If
                                        If (DEVINFO(DevType).CardInfo.HasGroupMems(Channel, LoadedIn1s) = True) Then
                                            DevIsScoped = True
                                            ' The caller ID is shown only when the device allows
                                            ' it for these features and this version, and, for
                                            ' card devices, only when the channel is an input.
                                            If DEVINFO(DevType).AllowChannelCID(BoxFeatures, DevVer) AndAlso
                                                DEVINFO(DevType).CardInfo.HasInput(Channel, LoadedIn1s) Then
                                                ItemDisplayCID = BoxChan.CIDName
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If ItemCanBeMember And DevIsScoped Then
                                ItemCompleteKey = BuildItemKey(MacNum, Channel)
                                ' An empty key marks a failure and skips the row; a key already
                                ' seen skips a duplicate row for the same channel.
                                If Len(ItemCompleteKey) = 0 Then
                                    ReturnVal = False
                                ElseIf CurChanItems.Contains(ItemCompleteKey) = False Then
                                    ServerItem = New ListViewItem(BoxName)
                                    ' Name holds the same key that LoadGroupSettings builds to
                                    ' find items through m_ListTracker.
                                    ServerItem.Name = ItemCompleteKey
                                    ItemPortIndexString = DEVINFO.GetPortIndexString(DevType, Channel, -1)
                                    ServerItem.SubItems.Add(ItemPortIndexString)
                                    ' The numeric channel is kept in the Tag because the displayed
                                    ' text is a port string; SaveData reads it back from here.
                                    ServerItem.SubItems(ChannelCol).Tag = CType(Channel, Object)
                                    ServerItem.SubItems.Add(BoxChan.DialCode)
                                    ServerItem.SubItems.Add(BoxChan.Description)
                                    ServerItem.SubItems.Add(ItemDisplayCID)
                                    ServerItem.SubItems.Add(MacNum)
                                    ServerItem.SubItems.Add(CStr(DevType))
                                    ' FillListForGroup parses this text back into a Version for
                                    ' its scope check.
                                    ServerItem.SubItems.Add(DevVer.ToString)
                                    ServerItem.Checked = False
                                    CurChanItems.Add(ItemCompleteKey)
                                    m_ListItems.Add(ServerItem)
                                End If
                            End If

                        Next
                    End If
                End If
            End If

            If cboGroup.Items.Count > 0 Then
                ' Runs while m_IgnoreClicks is True during Load, so the selection change only
                ' records m_CurrentGroup.
                cboGroup.SelectedIndex = 0
            End If
            LoadMainData = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadMainData = False
        Finally
            cboGroup.EndUpdate()
        End Try

    End Function
#End Region

#Region "Private Functions (Save Database)"
	''' <summary>
	''' Writes the ticks in lv1 to the group's stored membership when the user changed anything, and
	''' returns False on any failure. Membership is stored per box, keyed by MAC, with one flag per
	''' channel, so each list row updates one channel of its box's record. The unchanged record and
	''' an updated clone are kept apart so that dbAccess receives both the old and the new state.
	''' Changed boxes are marked as needing an update inside one transaction, which is rolled back
	''' if an exception escapes.
	''' </summary>
	Private Function SaveData(ByVal GroupID As String) As Boolean
        Dim ErrLoc As String = ""
        Try

            Dim ReturnVal As Boolean = True
            Dim ItemCompleteKey As String
            Dim ItemChannels As Integer
            Dim ItemChannel As Integer
            Dim UpdateHub As Boolean
            Dim ItemListState As Boolean
            Dim ItemInList As Boolean
            Dim BoxItem As ListViewItem
            Dim Component As dbGroupMember
            Dim UpdateMember As dbGroupMember
            Dim BoxList As List(Of String)
            Dim AllMembers As Dictionary(Of String, dbGroupMember) = Nothing
            Dim UpdateMembers As Dictionary(Of String, dbGroupMember) = Nothing

            If m_InfoChanged = True AndAlso lv1.Items.Count > 0 Then
                Me.Cursor = Cursors.WaitCursor

                If dbAccess.GroupMemList_GetLoadedByID(GroupID, m_ChannelCounts, AllMembers) = False Then
                    ReturnVal = False
                    GoTo Function_Exit
                End If

                UpdateMembers = New Dictionary(Of String, dbGroupMember)
                For Each BoxItem In lv1.Items
                    Component = Nothing
                    UpdateMember = Nothing
                    ItemInList = False
                    ItemListState = False
                    ' Holds the box MAC, which keys the member records, m_ChannelCounts and the
                    ' box updates below.
                    ItemCompleteKey = BoxItem.SubItems(MacCol).Text
                    ' Reads the channel from the Tag set by LoadMainData.
                    ItemChannel = CInt(Val(BoxItem.SubItems(ChannelCol).Tag))
                    If m_ChannelCounts.ContainsKey(ItemCompleteKey) = True Then
                        ItemChannels = m_ChannelCounts.Item(ItemCompleteKey)
                    Else
                        ItemChannels = 0
                    End If
                    ' A row with no known channel count or a negative channel cannot be stored;
                    ' the failure is recorded and the other rows continue.
                    If (ItemChannel < 0) Or (ItemChannels <= 0) Then
                        ReturnVal = False
                    Else
                        ' A clone already updated for an earlier row of the same box takes
                        ' priority, so changes to several channels of one box build up in a single
                        ' record. For example, take a 4-channel box with no record where the user
                        ' ticks channels 1 and 3. The first row creates a record, clones it and
                        ' sets channel 1, and the second row starts from that clone and adds
                        ' channel 3.
                        If UpdateMembers.ContainsKey(ItemCompleteKey) Then
                            Component = UpdateMembers.Item(ItemCompleteKey)
                        ElseIf AllMembers.ContainsKey(ItemCompleteKey) Then
                            Component = AllMembers.Item(ItemCompleteKey)
                        Else
                            Component = Nothing
                        End If
                        ItemListState = BoxItem.Checked
                        If Component Is Nothing Then
                            ItemInList = False
                        Else
                            ItemInList = Component.IsMember(ItemChannel)
                        End If
                        ' Only rows whose tick differs from the stored flag produce an update.
                        If ItemInList <> ItemListState Then
                            If Component Is Nothing Then
                                Component = New dbGroupMember(ItemChannels)
                                Component.MacNum = "00-00-00-00-00-00"
                                Component.ItemMac = ItemCompleteKey
                                Component.GroupID = GroupID
                                ' The new blank record is added to AllMembers so the write step
                                ' below finds an original to pair with the update.
                                AllMembers.Add(ItemCompleteKey, Component)
                            End If
                            ' Cloning keeps the original record unchanged for
                            ' GroupMemList_UpdateMembers.
                            UpdateMember = Component.Clone
                            If UpdateMember.SetMember(ItemChannel, ItemListState) = False Then
                                ReturnVal = False
                            Else
                                If UpdateMembers.ContainsKey(ItemCompleteKey) Then
                                    UpdateMembers.Item(ItemCompleteKey) = UpdateMember
                                Else
                                    UpdateMembers.Add(ItemCompleteKey, UpdateMember)
                                End If
                            End If
                        End If
                    End If
                Next BoxItem

                'Write any changes to disk
                If UpdateMembers.Count > 0 Then
                    ' ErrLoc is shared with Transaction_Rollback in the exception handler below.
                    If dbAccess.Transaction_Begin(ErrLoc) = False Then
                        ReturnVal = False
                        GoTo Function_Exit
                    End If

                    BoxList = New List(Of String)
                    ' Each changed box gets one membership write and one update-required flag, and
                    ' boxes whose flag was set are collected for the main form.
                    For Each UpdateMember In UpdateMembers.Values
                        ItemCompleteKey = UpdateMember.ItemMac
                        Component = AllMembers.Item(ItemCompleteKey)
                        If dbAccess.GroupMemList_UpdateMembers(Component, UpdateMember) = False Then
                            ReturnVal = False
                        End If
                        If dbAccess.Boxes_SetUpdateRequired(True, ItemCompleteKey) = False Then
                            ReturnVal = False
                        Else
                            BoxList.Add(ItemCompleteKey)
                        End If
                    Next

                    ' Devices with the GroupMemList condition are also marked. UpdateHub records
                    ' this so that the main form is refreshed when this form closes.
                    If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.GroupMemList) = True Then
                        If dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.GroupMemList) = True Then
                            UpdateHub = True
                        End If
                    End If

                    ' The main form is told about the marked boxes only after a successful commit.
                    If dbAccess.Transaction_Commit = False Then
                        ReturnVal = False
                    Else
                        frmMaine.DefInstance.SetListUpdateRequired(True, BoxList)
                        If UpdateHub = True Then
                            m_MainNeedsRefresh = True
                        End If
                    End If
                End If

            End If

' A failed member read or transaction start jumps here, skipping the writes.
Function_Exit:

            SaveData = ReturnVal
        Catch ex As Exception
            ' Rolls back any open transaction when an exception escapes.
            dbAccess.Transaction_Rollback(ErrLoc)
            Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function
#End Region

End Class
