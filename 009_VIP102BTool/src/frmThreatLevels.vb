Option Strict On
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

' We need to prioritize the threat levels carefully. Every active threat group number 
' can accommodate only one threat level at a time. Each active threat group number 
' represents a specific duress condition.

Friend Class frmThreatLevels

    Private Const NO_ITEM As Integer = -1   ' Item indexes come from DB and start at zero so -1 means no item
    Private m_MacNum As String = ""         ' MAC number of unit we're viewing
    Private m_ItemIndex As Integer = NO_ITEM  ' Index number of the current tab/item
    ' Contains the list of group CheckedListBox items
    Private m_ListTracker As clsListItemTracker
    ''' <summary>
    ''' Holds the Names (group IDs) of checked list items. It is kept in lvGroups_ItemChecked even
    ''' while m_IgnoreClicks is set.
    ''' </summary>
    Private m_GroupsChecked As HashSet(Of String) 'Groups we have selected
    ''' <summary>
    ''' Set only for activation group edits. SaveData rewrites group rows only when it is True.
    ''' </summary>
    Private m_GroupsChanged As Boolean = False
    Private m_InfoChanged As Boolean = False      ' Set if we've changed a field
    Private m_IgnoreClicks As Boolean = False     ' Used to disable reentrancy
    Private m_AllRanges(,) As Integer = Nothing ' First dimension is item, second is 0=Min, 1=Max
    ''' <summary>
    ''' Indexed by indicator. Holds the group IDs as last saved, refreshed after each successful
    ''' save.
    ''' </summary>
    Private m_ActiveGroups() As HashSet(Of String) = Nothing
    ''' <summary>
    ''' Indexed by indicator. Holds the checked groups that indicator also activates. The current
    ''' item's slot is always empty.
    ''' </summary>
    Private m_SharedGroups() As HashSet(Of String) = Nothing
    ' Variables used for auto-scaling the GUI (Graphical User Interface) for users with LARGE system fonts
    Private m_Scaler As New GuiScaler

    ' Record the last box open so we don't always go to the first item
    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastIndex As Integer = 0
    Private Shared m_LastText As String = ""

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call 
    End Sub

    ''' <summary>
    ''' This runs on every scale change. The image size and tab padding follow the factor applied so
    ''' far.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            ' Set flags and resize controls as necessary when scaling
            MyBase.ScaleControl(factor, specified)
            ' Adjust the current factor for auto-scaling
            m_Scaler.AdjustCurrentFactor(factor)
            ' Use large or small images for buttons
            SetupButtonImages()
            ' We may need to adjust the TabControl spacing at higher DPI
            GuiScaler.ScaleTabControlPadding(TabControl1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmThreatLevels_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Disable reentrancy
            m_IgnoreClicks = True
            ' Reset for safety
            If m_LastText Is Nothing Then m_LastText = String.Empty
            ' This is a 7-bit ASCII field on the device. NOT Unicode!
            txtDescription.MaxLength = 30
            ' Set up the list tracker first
            m_ListTracker = New clsListItemTracker(lvGroups)
            ' Group checklist
            m_GroupsChecked = New HashSet(Of String)
            ' Loads combos for priorities 0-99
            FillPriorityLists()
            ' Nothing changed yet
            SetChangedState(False)
            ' Hide controls when appropriate until we find out how many items
            SetMainControlStates(0)
            ' Find out what items are available and load the display
            LoadData(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Enable reentrancy
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' This must be set before the form loads. Load calls LoadData(True) with it, and an empty
    ''' value leaves the group lists empty.
    ''' </summary>
    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Re-load the data from the database, thus erasing
            ' any unsaved changes, including those made to other
            ' items when LoadData is called with InitDevice True
            LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The flag keeps both combo handlers from running while the range is reset. Setting 0 to the
    ''' last value cannot give Min greater than Max.
    ''' </summary>
    Private Sub cmdFullRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFullRange.Click
        Try
            ' Disable reentrancy
            m_IgnoreClicks = True
            ' Set min and max to the first and last item
            InitMinPriority()
            InitMaxPriority()
            SetFullRangeState()
            ' Check overlapping priorities with clear group
            SetupPriorityWarning()
            ' Data changed
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Enable reentrancy
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' This skips the pass when everything is already checked. ToggleAllGroups itself marks data
    ''' changed only if some item actually changed.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            If (lvGroups.CheckedItems.Count <> lvGroups.Items.Count) Then
                ' Select all items which we know aren't set
                ToggleAllGroups(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            If (lvGroups.CheckedItems.Count > 0) Then
                ' Deselect all items which we know are set
                ToggleAllGroups(False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' ApplyChanges runs first because the copy form is given only the MAC and item index, not the
    ''' control values, so unsaved edits would be left out of the copy.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Try
            ' Save if we need to
            If ApplyChanges() = False Then
                ' Error or failed silently
            ElseIf HaveValidItem() = False Then
                ' Not a valid item to copy (may be blank)
                MsgBox("Settings cannot be copied at this time.", MsgBoxStyle.Exclamation, "Data Error")
            Else
                Me.Cursor = Cursors.WaitCursor
                Dim frmCS As New frmCopySettings
                frmCS.CopyType = frmCopySettings.CopyTypes.CopyTLI
                frmCS.MacNum = m_MacNum
                frmCS.ItemNum = m_ItemIndex
                ' Show the form
                frmCS.ShowDialog()
                ' If we got this far, the form was successful
                frmCS.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cboClearGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboClearGroup.SelectedIndexChanged
        Try
            ' Skip if we're initializing
            If (m_IgnoreClicks) Then Return
            ' Setup warning symbol if necessary
            SetupGroupWarning()
            ' Data changed
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboMaxPriority_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMaxPriority.SelectedIndexChanged
        Try
            If (m_IgnoreClicks) Then Return     ' Skip if we're initializing
            ' Enforce Min<=Max
            EnforcePriority(False)
            ' Disable button if at full range
            SetFullRangeState()
            ' Check overlapping priorities with clear group
            SetupPriorityWarning()
            ' Data changed
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboMinPriority_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMinPriority.SelectedIndexChanged
        Try
            If (m_IgnoreClicks) Then Return     ' Skip if we're initializing
            ' Enforce Min<=Max
            EnforcePriority(True)
            ' Disable button if at full range
            SetFullRangeState()
            ' Check overlapping priorities with clear group
            SetupPriorityWarning()
            ' Data changed
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvGroups_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvGroups.ItemChecked
        Try
            Dim GroupID As String = e.Item.Name
            ' m_GroupsChecked is updated before the m_IgnoreClicks test. That way it still tracks
            ' the list during loads and ToggleAllGroups, when the rest of this handler is skipped.
            If e.Item.Checked Then
                ' Add it
                m_GroupsChecked.Add(GroupID)
            Else
                ' Remove it using discard
                m_GroupsChecked.Remove(GroupID)
            End If
            If (m_IgnoreClicks) Then Return     ' Skip the rest if we're initializing
            ' At this point we can change the shared groups
            ToggleSharedGroup(e.Item.Name, e.Item.Checked)
            ' Setup warning symbol if necessary
            SetupGroupWarning()
            ' Check overlapping priorities with clear group
            SetupPriorityWarning()
            ' Data changed
            SetChangedState(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtDescription_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDescription.KeyPress
        ' Only allow characters that can be typed on the VIP-101D display (must be visible printable ASCII)!
        ' Otherwise, we'll quietly ignore it by setting KeyAscii=0
        Try
            ' Allow_ToolString_Only sets KeyAscii to 0 for keys the device cannot show, and that
            ' key is then dropped. An exception also drops the key. Pasted text does not pass
            ' through KeyPress; SaveData runs the text through FixStringForTool.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If (KeyAscii = 0) Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub FieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged, chkBlink.CheckedChanged
        Try
            ' Skip if we're initializing
            If (m_IgnoreClicks) Then Return
            ' Data changed
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Deselecting fires before SelectedIndexChanged, so the current item is saved here before
    ''' LoadData(False) switches to the new tab. A validation failure has already shown its message
    ''' and always blocks the move. Any other failure lets the user choose.
    ''' </summary>
    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Dim MsgShown As Boolean
        Try
            ' Skip if we're initializing
            If (m_IgnoreClicks) Then Return
            ' Save information for the current item
            If (SaveData(MsgShown) = False) Then
                ' Failed to save
                If (MsgShown = True) Then
                    ' Disallow the move
                    e.Cancel = True
                Else
                    ' Data error or something went wrong
                    If MsgBox("The data for the current indicator could not be saved.  Do you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
                        ' Do not allow the move
                        e.Cancel = True
                    End If
                End If

            Else
                ' Save succeeded
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If (m_IgnoreClicks) Then Return     ' Skip if we're initializing
            LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim Result As Boolean
        Dim MsgShown As Boolean
        Try
            Result = SaveData(MsgShown)
            ' SaveData shows its own message only for validation errors. Other failures are
            ' reported here.
            If Not (Result) And Not (MsgShown) Then
                ' Didn't work but nothing was done that would throw an error
                ' so we need our own message box here
                MsgBox("The data for the current indicator could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' The combos hold 0 to 99 in order, so SelectedIndex equals the priority value. Example: with
    ''' Max at 30, picking Min 50 moves Max to 50, while picking Max 20 with Min 40 moves Min to 20.
    ''' </summary>
    Private Sub EnforcePriority(ByVal CalledFromMin As Boolean)
        Dim iMin As Integer
        Dim iMax As Integer
        Try
            If (m_IgnoreClicks) Then Return     ' Skip if we're initializing
            iMin = cboMinPriority.SelectedIndex
            iMax = cboMaxPriority.SelectedIndex
            ' Make sure we have valid ranges
            If (iMin < 0) Then Return
            If (iMax < 0) Then Return
            ' Check for min>max
            If (iMin > iMax) Then
                ' Hopp the one we didnt change to the same value
                Try
                    ' Setting the other combo raises its own SelectedIndexChanged. The flag stops
                    ' that handler from running EnforcePriority again. It is reset to False
                    ' because this code is reached only when the flag was False.
                    m_IgnoreClicks = True
                    If (CalledFromMin = True) Then
                        ' Set Max to Min
                        cboMaxPriority.SelectedIndex = iMin
                    Else
                        ' Set Min to Max
                        cboMinPriority.SelectedIndex = iMax
                    End If
                Catch ex As Exception
                Finally
                    m_IgnoreClicks = False
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills both the clearing group combo and the activation list from the same group rows.
    ''' Without scope support, only groups with ScopeID 0 are listed.
    ''' </summary>
    Private Function FillGroupControls(ByVal HasScope As Boolean) As Boolean

        Dim Result As Boolean
        Dim deviceGroupList As List(Of dbGroup) = Nothing
        Dim thisItemString As String
        Dim thisLI As ListViewItem
        Try
            Result = True
            lvGroups.BeginUpdate()
            lvGroups.Sorting = SortOrder.None
            lvGroups.ListViewItemSorter = Nothing

            ' Clear everything out
            m_ListTracker.ClearList()
            m_GroupsChecked.Clear()

            cboClearGroup.BeginUpdate()
            ' Clear the dropdown clearing group list
            cboClearGroup.Items.Clear()
            ' Include an item for no clearing group
            cboClearGroup.Items.Add(New clsItemForStrList(String.Empty, String.Empty))

            If m_MacNum.Length = 0 Then
                Result = False
            ElseIf dbAccess.Groups_GetByBox(m_MacNum, deviceGroupList) = False Then
                ' Error reading groups
                Result = False
            Else
                For Each dbG As VoipDataAccess.DataItems.dbGroup In deviceGroupList
                    ' This only fills controls with groups that have the correct scope
                    If HasScope Or (Not HasScope And dbG.ScopeID = 0) Then
                        thisItemString = dbG.ToString
                        ' Add group to clear group combo
                        cboClearGroup.Items.Add(New clsItemForStrList(dbG.GroupID, thisItemString))
                        ' New listview item
                        thisLI = New ListViewItem(thisItemString)
                        thisLI.Name = dbG.GroupID  ' Set Name of listview item to be group's id
                        thisLI.Checked = False
                        ' Add item and make sure there is no duplicate ItemID key
                        If m_ListTracker.AddItem(thisLI) = False Then
                            ' An item with the same key has already been added.
                            Result = False
                        End If
                    End If
                Next
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvGroups.EndUpdate()
            cboClearGroup.EndUpdate()
            ' Set the dropdown to a blank item to indicate not yet selected
            If (cboClearGroup.Items.Count > 0) Then cboClearGroup.SelectedIndex = 0
        End Try
    End Function

    ''' <summary>
    ''' Item order makes each index equal to its value, which EnforcePriority and SetFullRangeState
    ''' rely on.
    ''' </summary>
    Private Function FillPriorityLists() As Boolean

        Dim Result = True
        Try
            Dim I As Integer
            cboMinPriority.BeginUpdate()
            cboMaxPriority.BeginUpdate()
            ' Clear combo box
            cboMinPriority.Items.Clear()
            cboMaxPriority.Items.Clear()
            ' Add 0-99
            For I = 0 To 99
                cboMinPriority.Items.Add(I)
                cboMaxPriority.Items.Add(I)
            Next
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboMinPriority.EndUpdate()
            cboMaxPriority.EndUpdate()
            ' Set min to first and max to last
            InitMinPriority()
            InitMaxPriority()
        End Try
    End Function

    Private Function GetClearGroup() As String
        If (cboClearGroup.SelectedItem IsNot Nothing) Then
            GetClearGroup = CType(cboClearGroup.SelectedItem, clsItemForStrList).ItemVal
        Else
            GetClearGroup = String.Empty
        End If
    End Function

    ''' <summary>
    ''' With nothing selected, the full 0 to 99 range is assumed.
    ''' </summary>
    Private Function GetMaxPriority() As Integer
        If (cboMaxPriority.SelectedItem IsNot Nothing) Then
            GetMaxPriority = CType(cboMaxPriority.SelectedItem, Integer)
        Else
            GetMaxPriority = 99
        End If
    End Function

    Private Function GetMinPriority() As Integer
        If (cboMinPriority.SelectedItem IsNot Nothing) Then
            GetMinPriority = CType(cboMinPriority.SelectedItem, Integer)
        Else
            GetMinPriority = 0
        End If
    End Function

    ''' <summary>
    ''' Item indexes start at 0, so any index above NO_ITEM is a real indicator.
    ''' </summary>
    Private Function HaveValidItem() As Boolean
        Dim Result As Boolean
        Try
            Result = False
            If (m_ItemIndex > NO_ITEM) Then Result = True
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Reads each indicator's saved activation groups, keyed by indicator index. Missing indexes
    ''' get an empty set, so m_ActiveGroups has no Nothing entries even when the read fails and this
    ''' returns False.
    ''' </summary>
    Private Function InitActiveGroups(ByVal NumTLI As Integer) As Boolean
        Dim I As Integer
        Dim Result As Boolean
        Dim AllActive As Dictionary(Of Integer, HashSet(Of String)) = Nothing
        Dim ThisActive As HashSet(Of String)
        Try
            Result = True
            ' Resize the array to store all of them
            m_ActiveGroups = Nothing
            If (NumTLI > 0) Then
                ReDim m_ActiveGroups(NumTLI - 1)
                ' Get the data
                If dbAccess.ThreatGroups_GetCodes(m_MacNum, AllActive) = False Then
                    Result = False
                End If
                ' Read in the ranges
                For I = 0 To NumTLI - 1
                    ThisActive = Nothing
                    If AllActive IsNot Nothing AndAlso AllActive.ContainsKey(I) Then
                        ThisActive = AllActive(I)
                    End If
                    If ThisActive Is Nothing Then
                        ThisActive = New HashSet(Of String)
                    End If
                    ' Add to array
                    m_ActiveGroups(I) = ThisActive
                Next I
            End If
            Return Result

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Chooses the starting tab. On the same MAC the last index is reused. On a different MAC a tab
    ''' with the same text is looked for, compared case-insensitively, unless the last text passes
    ''' IsDigitString. SetNumTabs names unlabeled tabs by number, so a numeric text does not
    ''' identify the same indicator.
    ''' </summary>
    Private Function InitializeTabs(ByVal NumItems As Integer, ByVal TabNameList As List(Of String)) As Boolean

        Dim Result As Boolean
        Try
            Result = True
            Dim I As Integer
            Dim ItemIndex As Integer
            Dim TabIndex As Integer = 0
            ' Make sure we have the tabs we need
            If Not SetNumTabs(NumItems, TabNameList) Then
                ' Failed
                Result = False
            ElseIf (TabControl1.TabCount) > 0 Then
                ' See if we need to adjust our selected item
                If (m_MacNum = m_LastMacNum) Then
                    ' Same box. Use last item we selected
                    If (m_LastIndex >= 0) And (m_LastIndex < TabControl1.TabCount) Then
                        TabIndex = m_LastIndex
                    End If
                ElseIf (String.IsNullOrWhiteSpace(m_LastText) = False) _
                    AndAlso (Not IsDigitString(m_LastText)) Then
                    ' Different box. Try to locate same tab text
                    For I = 1 To TabControl1.TabCount
                        ItemIndex = I - 1
                        If (StrComp(TabControl1.TabPages(ItemIndex).Text, m_LastText, CompareMethod.Text) = 0) Then
                            TabIndex = ItemIndex
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Have to do this so the tab's control will fill in properly!
            If (TabControl1.TabCount > 0) Then
                If (TabIndex >= 0) And (TabIndex < TabControl1.TabCount) Then
                    ' Go to default
                    TabControl1.SelectedIndex = TabIndex
                End If
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub InitMinPriority()
        Try
            If cboMinPriority.Items.Count > 0 Then
                cboMinPriority.SelectedIndex = 0    ' Set to first item
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub InitMaxPriority()
        Try
            If cboMaxPriority.Items.Count > 0 Then
                cboMaxPriority.SelectedIndex = cboMaxPriority.Items.Count - 1  ' Set to last item
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Indicators with no saved record are given the full range 0 to 99, so they count as
    ''' overlapping any range that shares a group.
    ''' </summary>
    Private Function InitPriorityRanges(ByVal NumTLI As Integer) As Boolean
        Dim I As Integer
        Dim thisMin As Integer
        Dim thisMax As Integer
        Dim Result As Boolean
        Dim tl As dbThreatLevel = Nothing
        Dim TLdict As Dictionary(Of Integer, dbThreatLevel) = Nothing
        Try
            Result = True
            ' Resize the array to store all of them
            m_AllRanges = Nothing
            If (NumTLI > 0) Then
                ReDim m_AllRanges(NumTLI - 1, 1)
                ' Get the data
                If dbAccess.ThreatLevels_GetAll(m_MacNum, TLdict) = False Then
                    Result = False
                End If
                ' Read in the ranges
                For I = 0 To NumTLI - 1
                    ' Set defaults
                    thisMin = 0
                    thisMax = 99
                    ' Grab values
                    If (TLdict IsNot Nothing) AndAlso TLdict.TryGetValue(I, tl) AndAlso (tl IsNot Nothing) Then
                        thisMin = tl.MinPriority
                        thisMax = tl.MaxPriority
                    End If
                    ' Add to array
                    m_AllRanges(I, 0) = thisMin
                    m_AllRanges(I, 1) = thisMax
                Next I
            End If
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Builds, for each other indicator, the set of currently checked groups that it also
    ''' activates. Example: checked {A,B} and indicator 2 activating {B,C} give m_SharedGroups(2) =
    ''' {B}. The entry at m_ItemIndex always stays empty. This must run after SetCurrentItem and
    ''' LoadItemData, because it reads both the index and the check marks.
    ''' </summary>
    Private Function InitSharedGroups() As Boolean
        ' Update the list of shared groups for this TLI
        Dim Result As Boolean
        Dim Item As Integer
        Dim GroupID As String
        Dim thisLI As ListViewItem
        Dim MaxItem As Integer
        Try
            Result = True
            ' Clear it
            m_SharedGroups = Nothing
            If (m_ActiveGroups IsNot Nothing) Then
                ' Resize it to same size as active groups
                MaxItem = m_ActiveGroups.GetUpperBound(0)
                ReDim m_SharedGroups(MaxItem)
                ' Make sure none are null
                For Item = 0 To MaxItem
                    m_SharedGroups(Item) = New HashSet(Of String)
                Next Item
                ' Checked items are to be used
                If (lvGroups.CheckedItems.Count > 0) Then
                    ' Check each item
                    For Each thisLI In lvGroups.Items
                        If thisLI.Checked Then
                            ' This item is checked so look for it in other threat levels
                            GroupID = thisLI.Name
                            ' Look for same code in other ThreatLevels
                            For Item = 0 To MaxItem
                                ' Make sure we aren't looking at our own threat level
                                If (Item <> m_ItemIndex) Then
                                    ' We trust there will not be duplicate activation codes in the list
                                    If m_ActiveGroups(Item).Contains(GroupID) Then
                                        ' If we have a structure to store it, add it
                                        m_SharedGroups(Item).Add(GroupID)
                                    End If
                                End If
                            Next Item
                        End If
                    Next
                End If
            End If

            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' InitDevice True rebuilds tabs, ranges, active groups and group controls from the database.
    ''' False only reloads the selected item. The order matters: tabs come before SetCurrentItem,
    ''' and group controls come before LoadItemData, which comes before InitSharedGroups.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim NumTLI As Integer
        Dim DevTLICount As Integer
        Dim DevType As Integer
        Dim DevVersion As Version
        Dim HasScope As Boolean
        Dim FeatList As List(Of FeatureTypes)
        Dim DeviceSet As FeatureSet = Nothing
        Dim ThisBox As dbBox = Nothing
        Dim TabNameList As New List(Of String)
        Dim SavedIgnoreClicks As Boolean
        Try
            RetVal = True
            ' Disable reentrancy
            SavedIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            ' Cleared so that SetupPriorityWarning in Finally skips the check when
            ' InitSharedGroups fails, rather than using sets built for another item.
            m_SharedGroups = Nothing    ' Reset this when loading everything or current item just loading
            ' If we have a device selected, update the lists
            If (InitDevice = True) Then
                ' Get our current device revision and type
                If dbAccess.Boxes_GetItem(ThisBox, m_MacNum) = False Then
                    ' Something went wrong
                    RetVal = False
                Else
                    ' Get type info
                    DevType = ThisBox.DevType
                    DevVersion = ThisBox.GetVersion
                    ' Is this unit scope-mode enabled?
                    HasScope = DEVINFO(DevType).ScopeDefs.HasFeature(DevVersion)
                    ' Feature types used by the threat level indicators
                    FeatList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.ThreatLevels)
                    ' Get device feature list
                    If dbAccess.Features_GetDeviceSet(DeviceSet, m_MacNum, FeatList, False) = False Then
                        ' Something went wrong
                        RetVal = False
                    Else
                        ' Get Number of supported Threat Level Indicators
                        DevTLICount = DEVINFO(DevType).GetThreatLevelCount(DeviceSet)
                        If (DevTLICount > 0) Then
                            ' Save
                            NumTLI = DevTLICount
                            TabNameList = DeviceSet.GetFeatStringList(FeatureTypes.TLI_Colors)
                        End If
                    End If
                End If
                ' Make sure our tab control has the correct tabs
                If InitializeTabs(NumTLI, TabNameList) = False Then
                    RetVal = False
                End If
                ' Set up the min and max priority values
                If InitPriorityRanges(NumTLI) = False Then
                    RetVal = False
                End If
                ' Read in the active groups
                If InitActiveGroups(NumTLI) = False Then
                    RetVal = False
                End If
                ' Set up the group controls
                If FillGroupControls(HasScope) = False Then
                    RetVal = False
                End If
                ' Set up the main controls' states
                If SetMainControlStates(NumTLI) = False Then
                    RetVal = False
                End If
            End If
            ' Set the current item
            If SetCurrentItem() = False Then
                RetVal = False
            End If
            ' Load in the data
            If LoadItemData() = False Then
                RetVal = False
            End If
            ' Load in the shared group information
            If (InitSharedGroups() = False) Then
                RetVal = False
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Validate our last known MacNum
            m_LastMacNum = m_MacNum
            ' Enable or disable the "Full Range" button
            SetFullRangeState()
            ' Set clear group symbol if needed
            SetupGroupWarning()
            ' Check overlapping priorities with clear group
            SetupPriorityWarning()
            ' Nothing has changed
            SetChangedState(False)
            ' Put cursor back
            Me.Cursor = Cursors.Default
            ' Restore reentrancy state
            m_IgnoreClicks = SavedIgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Loads the indicator at m_ItemIndex into the controls. FillGroupControls must already have
    ''' filled m_ListTracker, because checked groups are found by their ID there.
    ''' </summary>
    Private Function LoadItemData() As Boolean
        Dim Result As Boolean
        Dim HasValidItem As Boolean
        Dim Item As ListViewItem
        Dim tl As dbThreatLevel = Nothing
        Dim tg As dbThreatGroup
        Dim groupList As List(Of dbThreatGroup) = Nothing
        Try
            Result = True
            HasValidItem = False
            ' Reset all checkboxes
            If (lvGroups.CheckedItems.Count > 0) Then
                ' Each uncheck raises ItemChecked. That keeps m_GroupsChecked empty before the
                ' saved groups are checked again below.
                For Each Item In lvGroups.Items
                    ToggleItemCheck(Item, False)
                Next Item
            End If
            ' Load the item if we can
            If (HaveValidItem() = False) Then
                Result = False
            Else
                HasValidItem = True
                If dbAccess.ThreatLevels_GetItem(m_MacNum, m_ItemIndex, tl) = False Then
                    Result = False
                End If
            End If
            ' Always fill in info from structure, whether empty or not
            If (Result = False) Or (tl Is Nothing) Then
                ' Create empty record if we for some reason could not fetch actual
                ' record from database (an error occurred)
                tl = New dbThreatLevel
                ' Set default ITEM values
                InitDefaults(tl)
                ' Zero out the other fields (CHANGE AS NEEDED)
                tl.MacNum = m_MacNum
                tl.ItemIndex = m_ItemIndex
            End If
            ' Fill in the controls
            With tl
                txtDescription.Text = .Description
                chkBlink.Checked = .Blink
                ' Select in priorities
                If (SelectComboValue(cboMinPriority, .MinPriority) = False) Then
                    ' Failed
                    Result = False
                    ' Make sure it works OK--set to valid selection
                    InitMinPriority()
                End If
                If (SelectComboValue(cboMaxPriority, .MaxPriority) = False) Then
                    ' Failed
                    Result = False
                    ' Make sure it works OK--set to valid selection
                    InitMaxPriority()
                End If
                ' Select in clear group
                If SelectStrComboByValue(cboClearGroup, .ClearGroup) = False Then
                    ' Failed
                    Result = False
                    ' Select the blank item
                    SelectStrComboByValue(cboClearGroup, String.Empty)
                End If
            End With
            ' Fill in activation group checkboxes
            If HasValidItem Then
                If dbAccess.ThreatGroups_GetAll(m_MacNum, m_ItemIndex, groupList) = False Then
                    Result = False
                Else
                    For Each tg In groupList
                        ' Locate list item and check it
                        Item = m_ListTracker.GetItem(tg.GroupID)
                        If Item IsNot Nothing Then
                            Item.Checked = True
                        End If
                    Next
                End If
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ' Return True if ranges overlap or have common points
    Private Function RangesOverlap(ByVal Min1 As Integer, ByVal Max1 As Integer, ByVal Min2 As Integer, ByVal Max2 As Integer) As Boolean
        ' The end points count as inside. (10,20) and (20,30) overlap, while (10,19) and (20,30)
        ' do not. If either range has Min greater than Max, no branch runs and the function
        ' returns the default, False.
        Try
            ' Assume Max>=Min for both ranges
            ' Called only when both ranges are valid
            If (Min1 <= Max1) And (Min2 <= Max2) Then
                If (Min1 >= Min2) And (Min1 <= Max2) Then
                    ' First point in range 1 is within range 2
                    Return True
                ElseIf (Max1 >= Min2) And (Max1 <= Max2) Then
                    ' Second point in range 1 is within range 2
                    Return True
                ElseIf (Min2 >= Min1) And (Min2 <= Max1) Then
                    ' First point in range 2 is within range 1
                    Return True
                ElseIf (Max2 >= Min1) And (Max2 <= Max1) Then
                    ' Second point in range 2 is within range 1
                    Return True
                Else
                    ' No overlap
                    Return False
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Return default
        End Try
    End Function

    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean
        Dim ChangeWasSuccess As Boolean
        Dim tl As dbThreatLevel = Nothing
        ' transactionID for the current changes saves an unneeded query
        Dim transactionID As String = ""
        Dim delCount As Boolean
        Try
            Result = True
            ChangeWasSuccess = False
            MsgShown = False
            ' Saves the current item data
            If m_InfoChanged = False Then
                ' Can't save the same stuff again
                ChangeWasSuccess = True
            ElseIf (HaveValidItem() = False) Then
                ' Not a valid threat level indicator
                Result = False
            ElseIf (VerifyData(MsgShown) = False) Then
                ' Data error
            Else
                Me.Cursor = Cursors.WaitCursor
                ' Get the threat level from the database
                If dbAccess.ThreatLevels_GetItem(m_MacNum, m_ItemIndex, tl) = False Then
                    tl = New dbThreatLevel
                    ' Set default ITEM values
                    InitDefaults(tl)
                    ' Indicate new record
                    tl.MacNum = m_MacNum
                    tl.ItemIndex = m_ItemIndex
                End If
                ' Fill structure with data from control values
                tl.Description = FixStringForTool(txtDescription.Text)
                tl.Blink = chkBlink.Checked
                tl.MinPriority = GetMinPriority()
                tl.MaxPriority = GetMaxPriority()
                tl.ClearGroup = GetClearGroup()

                Dim groupList As New List(Of dbThreatGroup)
                ' Rows are built only for checked items with a non-blank Name. When
                ' m_GroupsChanged is False, the list stays empty and is not written, so a
                ' description-only edit leaves the saved groups as they are.
                If (m_GroupsChanged) AndAlso (lvGroups.CheckedItems.Count > 0) Then
                    For Each item As ListViewItem In lvGroups.Items
                        If (item.Checked) Then
                            Dim GroupID As String = item.Name
                            ' If we have another proper GroupID...
                            If String.IsNullOrWhiteSpace(GroupID) = False Then
                                ' Add it

                                Dim tg As New dbThreatGroup()
                                tg.MacNum = m_MacNum
                                tg.ItemIndex = m_ItemIndex
                                tg.GroupID = GroupID
                                groupList.Add(tg)
                            End If
                        End If
                    Next
                End If

                ' Make this whole transaction atomic
                If CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Begin(transactionID) = False Then
                    Result = False
                Else

                    ' Save the threat level
                    If Result = True AndAlso dbAccess.ThreatLevels_AddEdit(tl) = False Then
                        Result = False
                    End If

                    ' The old group rows are deleted and the new list is written only when the
                    ' activation groups were edited. If every group was unchecked, groupList is
                    ' empty, so all rows for this indicator are deleted and none are added.
                    If Result = True AndAlso m_GroupsChanged AndAlso dbAccess.ThreatGroups_Delete(m_MacNum, m_ItemIndex, delCount) = False Then
                        Result = False
                    End If

                    If Result = True AndAlso m_GroupsChanged AndAlso dbAccess.ThreatGroups_Add(groupList) = False Then
                        Result = False
                    End If

                    ' Set update required
                    If Result = True AndAlso dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                        Result = False
                    End If

                    If Result = False Then
                        CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback()
                    Else

                        ChangeWasSuccess = CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Commit()

                        ' Capture m_GroupsChanged before calling SetChangedState(False), which
                        ' clears it. Reading it after that call would always give False, and
                        ' m_ActiveGroups would never pick up the new selection.
                        If ChangeWasSuccess Then

                            ' Current Threat Level was changed
                            Dim tlUpdated As Boolean = m_GroupsChanged

                            ' Change main form database status if anything changed
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            ' Make label, buttons show changes are saved
                            SetChangedState(False)

                            ' Update the priority ranges in memory
                            If (m_AllRanges IsNot Nothing) AndAlso (m_ItemIndex <= m_AllRanges.GetUpperBound(0)) Then
                                m_AllRanges(m_ItemIndex, 0) = tl.MinPriority
                                m_AllRanges(m_ItemIndex, 1) = tl.MaxPriority
                            End If

                            ' Update the active groups in memory
                            ' Only if we have changed the group selection
                            If tlUpdated AndAlso (m_ActiveGroups IsNot Nothing) AndAlso (m_ItemIndex <= m_ActiveGroups.GetUpperBound(0)) Then
                                ' Clear out old records for this item
                                m_ActiveGroups(m_ItemIndex).Clear()
                                ' Replace with current selection
                                For Each tg As dbThreatGroup In groupList
                                    m_ActiveGroups(m_ItemIndex).Add(tg.GroupID)
                                Next
                            End If

                        Else    ' Transaction commit error
                        End If
                    End If
                End If
            End If

            ' Returns the commit result, not Result. With nothing changed it returns True. With no
            ' valid item it returns False and leaves MsgShown False, so the caller has to show its
            ' own message.
            Return ChangeWasSuccess

        Catch ex As Exception
            Result = False
            CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback(transactionID) ' mark a rollback if exception happens more than once

            Trace.WriteLine(ex.ToString)
            Return ChangeWasSuccess
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' The button stays enabled until the range is already the first through the last value.
    ''' </summary>
    Private Sub SetFullRangeState()
        Dim Enable As Boolean
        Dim LastIndex As Integer
        Try
            Enable = False
            ' Make sure we have something to check (min or max is 0-99)
            If (cboMinPriority.Items.Count > 0) Then
                If cboMinPriority.SelectedIndex <> 0 Then Enable = True
            End If
            If (cboMaxPriority.Items.Count > 0) Then
                LastIndex = cboMaxPriority.Items.Count - 1
                If cboMaxPriority.SelectedIndex <> LastIndex Then Enable = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            cmdFullRange.Enabled = Enable
        End Try
    End Sub

    Private Function SetChangedState(ByVal ChangedState As Boolean, Optional ByVal ForMainGroups As Boolean = False) As Boolean
        Try
            ' Enable or disable action buttons
            If (m_InfoChanged <> ChangedState) Or (ChangedState = False) Then
                frmMaine.DefInstance.SetChangesPending(ChangedState)
                cmdApply.Enabled = ChangedState
                cmdCancel.Enabled = ChangedState
                m_InfoChanged = ChangedState
            End If
            ' m_GroupsChanged is raised only by activation group edits and cleared by any reset to
            ' unchanged. A description edit made after a group edit leaves it set.
            If ForMainGroups Or Not ChangedState Then m_GroupsChanged = ChangedState
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetCurrentItem() As Boolean
        Dim Result As Boolean
        Dim tabText As String = String.Empty
        Try
            m_ItemIndex = NO_ITEM
            If (TabControl1.TabCount > 0) AndAlso (TabControl1.SelectedTab IsNot Nothing) Then
                m_ItemIndex = TabControl1.SelectedIndex
                tabText = TabControl1.SelectedTab.Text
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally             ' Update our last-known values
            ' This runs in Finally, so the shared last-index and last-text values are updated even
            ' after a failure. NO_ITEM is stored as -1, and InitializeTabs ignores negative
            ' indexes.
            m_LastIndex = m_ItemIndex
            m_LastText = tabText
        End Try
    End Function

    ''' <summary>
    ''' The panels stay hidden unless the tab count matches the indicator count. Load calls this
    ''' with 0 so nothing shows before the data is read.
    ''' </summary>
    Private Function SetMainControlStates(ByVal NumItems As Integer) As Boolean
        Dim Result As Boolean
        Dim Enabled As Boolean
        Try
            If (NumItems > 0) AndAlso (TabControl1.TabCount = NumItems) Then Enabled = True
            PanelCtrls.Visible = Enabled
            PanelButtons.Visible = Enabled
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Adds tabs named "1".."N" or removes them from the end, then names each from TabNameList,
    ''' falling back to its number when the entry is blank or missing. Example: NeedCount 4 with
    ''' names "Low","","High" gives "Low","2","High","4". It returns True only when the final count
    ''' equals NeedCount.
    ''' </summary>
    Private Function SetNumTabs(ByVal NeedCount As Integer, ByVal TabNameList As List(Of String)) As Boolean
        Dim Result As Boolean
        Dim I As Integer
        Dim I2 As Integer
        Dim J As Integer
        Dim SaveString As String
        Dim CompareString As String
        Dim tPage As TabPage
        Try
            ' No negative tab count
            If (NeedCount < 0) Then NeedCount = 0
            I = TabControl1.TabCount
            If NeedCount > I Then
                ' Need new tabs
                For J = (I + 1) To NeedCount
                    TabControl1.TabPages.Add(CStr(J))
                Next
            ElseIf NeedCount < I Then
                ' Remove tabs
                For J = I To (NeedCount + 1) Step -1
                    tPage = TabControl1.TabPages(J - 1)
                    TabControl1.TabPages.Remove(tPage)
                    ' Removed pages are no longer owned by the TabControl, so they are disposed
                    ' here.
                    tPage.Dispose()
                    tPage = Nothing
                Next
            End If
            ' Rename all tabs
            For I = 1 To TabControl1.TabCount
                I2 = I - 1                          ' Index of current  tab to work with
                SaveString = CStr(I)    ' Default name of tab
                ' Preface with TL# if provided
                CompareString = TabControl1.TabPages(I2).Text
                If TabNameList IsNot Nothing AndAlso I2 < TabNameList.Count _
                    AndAlso String.IsNullOrWhiteSpace(TabNameList(I2)) = False Then
                    SaveString = TabNameList(I2)
                End If
                ' Write if necessary
                If (StrComp(CompareString, SaveString) <> 0) Then
                    TabControl1.TabPages(I2).Text = SaveString
                End If
            Next
            If TabControl1.TabCount = NeedCount Then Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    Private Sub SetupButtonImages()
        ' Sets the image for a button based on the CurrentScaleFactorH for auto-scaling
        Try

            If m_Scaler.UseLargeImages Then
                ' Large images
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                cmdFullRange.Image = My.Resources.UndoLarge
                ' Tip images are large
                pbWarnPriority.Image = My.Resources.WarningLarge
                pbWarnGroup.Image = My.Resources.WarningLarge
            Else
                ' Small images
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                cmdFullRange.Image = My.Resources.UndoSmall
                ' Tip images are small
                pbWarnPriority.Image = My.Resources.WarningSmall
                pbWarnGroup.Image = My.Resources.WarningSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the icon when activation groups are chosen but no clearing group is set, or when the
    ''' clearing group is also checked. Only the second case stops a save.
    ''' </summary>
    Private Sub SetupGroupWarning()
        ' Color the group and show warning if necessary
        Dim Text As String = String.Empty
        Try
            If m_GroupsChecked.Count > 0 Then
                ' See if we can do this far faster indexing on a string or pulling out lvItem by key
                Dim CG As String = GetClearGroup()
                If String.IsNullOrWhiteSpace(CG) Then
                    Text = "A Clearing Group should be entered when Activation Groups are selected."
                Else
                    Dim ThisLI As ListViewItem = m_ListTracker.GetItem(CG)
                    If (ThisLI IsNot Nothing) AndAlso (ThisLI.Checked) Then
                        Text = String.Format("The Clearing Group '{0}' cannot also be used as an Activation Group.", CG)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ToolTip1.SetToolTip(pbWarnGroup, Text)
            pbWarnGroup.Visible = Not (String.IsNullOrWhiteSpace(Text))
        End Try
    End Sub

    ''' <summary>
    ''' The warning is only advice. VerifyData does not test for overlap, so the save still goes
    ''' ahead.
    ''' </summary>
    Private Sub SetupPriorityWarning()
        ' Looks for overlapping priority ranges with shared active groups
        ' Whether or not a selection here changes others, something should be shared:
        ' 1) We select active groups that are shared
        ' 2) We take groups away and we are cleared by one of them
        Dim Text As String = String.Empty
        Try
            ' Make sure we have stuff we can check
            If (m_AllRanges Is Nothing = False) And (m_SharedGroups Is Nothing = False) Then
                ' Make sure we have active groups to verify
                If (m_GroupsChecked.Count > 0) Then
                    Dim I As Integer
                    Dim Min1 As Integer
                    Dim Max1 As Integer
                    Dim iMax As Integer
                    Dim iHighGroup As Integer
                    iMax = m_AllRanges.GetUpperBound(0)
                    iHighGroup = m_SharedGroups.GetUpperBound(0)
                    ' Make sure same upper bound on both arrays
                    If iMax = iHighGroup Then
                        Dim Min2 As Integer = GetMinPriority()
                        Dim Max2 As Integer = GetMaxPriority()
                        ' Look at every range, looking for a shared group
                        For I = 0 To iMax
                            ' Make sure this is not ourself
                            If I <> m_ItemIndex Then
                                ' Only indicators sharing at least one activation group matter.
                                ' Overlapping priorities with no common group raise no warning.
                                If m_SharedGroups(I).Count > 0 Then   ' At least one selected here is selected in other
                                    ' Shared range, so this must not overlap other shared ranges
                                    Min1 = m_AllRanges(I, 0)    ' Find Min and Max
                                    Max1 = m_AllRanges(I, 1)
                                    ' Now we see if ranges overlap even up to the last item
                                    ' Avoid duplicate representations by looking at ranges other
                                    If RangesOverlap(Min2, Max2, Min1, Max1) Then
                                        ' We have an overlap with a shared range so don't save
                                        Text = "Overlapping priorities with the same Activation Groups" & vbCrLf _
                                        & "as other indicators on this device may cause multiple" & vbCrLf _
                                        & "indicators to be active at the same time."
                                        Exit For
                                    End If
                                End If
                            End If
                        Next I
                    Else
                        ' No warning since all groups must be inactive
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ToolTip1.SetToolTip(pbWarnPriority, Text)
            pbWarnPriority.Visible = Not (String.IsNullOrWhiteSpace(Text))
        End Try
    End Sub

    ''' <summary>
    ''' The flag suppresses per-item ItemChecked work. Shared groups and warnings are then rebuilt
    ''' once in Finally, and only when at least one item actually changed.
    ''' </summary>
    Private Sub ToggleAllGroups(ByVal CheckedState As Boolean)
        Dim ItemsToggled As Boolean
        Dim SavedIgnoreClicks As Boolean
        Dim thisLI As ListViewItem
        Try
            ' Disable reentrancy
            SavedIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.lvGroups.BeginUpdate()
            If lvGroups.Items.Count > 0 Then
                For Each thisLI In lvGroups.Items
                    ' Checks or unchecks item
                    If ToggleItemCheck(thisLI, CheckedState) = True Then
                        ItemsToggled = True
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.lvGroups.EndUpdate()
            ' Restored before the rebuild, so these calls run with the caller's state.
            m_IgnoreClicks = SavedIgnoreClicks
            If ItemsToggled = True Then
                ' Update activation group and priority warnings
                InitSharedGroups()
                SetupGroupWarning()
                SetupPriorityWarning()
                ' Somethings changed in our groups
                SetChangedState(True, True)
            End If
        End Try
    End Sub

    ' Checks or unchecks the ListView item
    Private Function ToggleItemCheck(ByRef lvItem As ListViewItem, ByVal CheckedState As Boolean) As Boolean
        Try
            ' Toggles an items check if necessary
            If lvItem.Checked <> CheckedState Then
                lvItem.Checked = CheckedState
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ' Adds or removes from shared group list as needed depending on whether we are
    ' using the group, using an existing group judiciously
    Private Sub ToggleSharedGroup(ByVal GroupID As String, ByVal CheckedState As Boolean)
        Dim Item As Integer
        Try
            ' Makes sure shared group is toggled for current item data
            If String.IsNullOrWhiteSpace(GroupID) = False Then
                If (m_SharedGroups Is Nothing = False) Then
                    ' Look for same code in other ThreatLevels
                    For Item = 0 To m_SharedGroups.GetUpperBound(0)
                        If Item <> m_ItemIndex Then
                            If CheckedState Then
                                ' Store it in shared group if it's common
                                If m_ActiveGroups(Item).Contains(GroupID) Then
                                    m_SharedGroups(Item).Add(GroupID)
                                Else
                                    m_SharedGroups(Item).Remove(GroupID)
                                End If
                            Else
                                ' Remove always when unchecking
                                m_SharedGroups(Item).Remove(GroupID)
                            End If
                        End If
                    Next Item
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the entries before a save and shows at most one message. MsgShown tells callers not
    ''' to show a second one. A missing clearing group is not an error here; it only triggers the
    ''' warning icon.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean
        Dim ValidData As String
        Dim FocusCtrl As Control = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            Result = False
            MsgShown = False
            ' Verifies data before save
            ' Serious errors should always show, even if an error already shows
            ValidData = ""
            ' Make sure min and max range is good
            If (ValidData = "") And (MsgShown = False) Then
                Dim Min As Integer = GetMinPriority()
                Dim Max As Integer = GetMaxPriority()
                If Min > Max Then
                    ValidData = "The Minimum Priority cannot be greater than the Maximum."
                End If
            End If
            ' Make sure it's a valid clear group and not one of the active groups
            If (ValidData = "") And (MsgShown = False) Then
                If (lvGroups.CheckedItems.Count > 0) Then
                    ' Need to check better by keying fields listview item by group ID, but there aren't THAT many!
                    ' See if we can do this far faster indexing on a string or trapping item index
                    Dim CG As String = GetClearGroup()
                    ' A group cannot be both the clearing group and an activation group of the
                    ' same indicator, so the save is blocked.
                    If String.IsNullOrWhiteSpace(CG) = False Then
                        Dim ThisLI As ListViewItem = m_ListTracker.GetItem(CG)
                        If (ThisLI IsNot Nothing) AndAlso (ThisLI.Checked) Then
                            ValidData = "The Clearing Group '{0}' cannot also be used as an Activation Group for this indicator.  Please change either option so they are unique and mutually exclusive."
                            ValidData = String.Format(ValidData, CG)
                            FocusCtrl = cboClearGroup
                        End If
                    End If
                End If
            End If
            ' ========== ROUTINE FOOTER FOR ALL DATA VERIFICATION =================
            If (ValidData = "") And (MsgShown = False) Then
                Result = True
            Else
                ' Report error
                If MsgShown = False Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(ValidData, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                ' Select problem entry
                If (FocusCtrl IsNot Nothing) AndAlso (FocusCtrl.Enabled) Then FocusCtrl.Focus()
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
