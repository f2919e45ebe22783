' Edits the security settings of one device channel, named by the MAC and channel number that the
' caller sets through MacNum and ChannelNum before the form loads. Load reads the system, box and
' feature records to decide whether the destination and source tabs exist. It fills two checkbox
' list views from secure users, ports, groups and channels, then clears three change flags. Event
' handlers set those flags only while m_IgnoreClicks is False, and they keep the channel's own
' rows in the two lists checked alike. OK runs SaveData, which writes the port record, the channel
' record and the permission mappings inside one transaction, identifying each list row by the key
' stored in its Name.
Option Strict On
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Used as a dialog: DialogResult becomes OK only after SaveData succeeds, and Cancel after the
''' change flags are cleared; a failed save shows a message and keeps the form open.
''' </summary>
Friend Class frmSecurityChannel
    Inherits System.Windows.Forms.Form

    '*************************************************************************************************
    '* Form used to update secure data for a single secure channel.
    '*************************************************************************************************
    Private Enum ListItemTypes
        ''' <summary>
        ''' These values are stored in the Tag of each row's type subitem by the fill routines and
        ''' read back with Val during save. TypeUser and TypeChnlSrc rows only appear in the
        ''' destination list; TypeAudio and TypeChnlDst rows only appear in the source list.
        ''' </summary>
        TypeUnknown = 0
        TypeUser = 1
        TypeAudio = 2
        TypeChnlSrc = 3
        TypeChnlDst = 4
    End Enum

    ''' <summary>
    ''' Prefixes of the keys kept in ListViewItem.Name: channel rows use "C;mac;channel", group rows
    ''' use "G" plus the group ID, and user or port rows use "S" plus the secure ID. The extract
    ''' functions test only the leading character against these, so the prefixes must stay distinct.
    ''' </summary>
    Private Const ChanPrefix As String = "C"
    Private Const GroupPrefix As String = "G"
    Private Const SourcePrefix As String = "S"

    ''' <summary>
    ''' Shared by all instances of the form, so the tab the user last chose is restored the next
    ''' time any channel is opened in this process. It is only written and read when both tabs are
    ''' present.
    ''' </summary>
    Private Shared m_LastTabName As String = ""

    ''' <summary>
    ''' True while the form changes check states itself, during Load and while mirroring the paired
    ''' local rows. While it is set, the change handlers do not mark data as dirty and the ItemCheck
    ''' handlers neither veto nor mirror.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    Private m_MacNum As String
    Private m_ChannelNum As Integer
    ''' <summary>
    ''' Feature flags filled by LoadData from the device type and version: the destination tab, the
    ''' source tab, scope definitions, and the accept-insecure option. The accept-insecure option is
    ''' only looked up when the destination feature is present.
    ''' </summary>
    Private m_HasDest As Boolean
    Private m_HasSource As Boolean
    Private m_HasScope As Boolean
    Private m_HasAcceptInsecure As Boolean
    ''' <summary>
    ''' Copied from the secure system record. When True, global users, ports, groups and channels
    ''' are left out of the lists, except the channel's own entry, and the save routines map them
    ''' through a separate database query.
    ''' </summary>
    Private m_HideGlobal As Boolean
    ''' <summary>
    ''' The row in each list that stands for this same channel. In the destination list it is the
    ''' port entry whose MAC and channel match; in the source list it is the matching channel entry.
    ''' Checking or unchecking one is mirrored onto the other, and each stays Nothing when the
    ''' channel has no such record.
    ''' </summary>
    Private m_LocalDestItem As ListViewItem = Nothing
    Private m_LocalSourceItem As ListViewItem = Nothing
    ''' <summary>
    ''' Dirty flags for the destination permissions (including the super-destination and
    ''' accept-insecure boxes), the port's own option values, and the source permissions. Load and
    ''' Cancel clear them, and SaveData writes nothing unless at least one is set.
    ''' </summary>
    Private m_DestPermChanged As Boolean
    Private m_SourceValsChanged As Boolean
    Private m_SourcePermChanged As Boolean
    ''' <summary>
    ''' Tracks the current scaling factor so that images and column widths match the display.
    ''' ScaleControl updates it before the images are rebuilt.
    ''' </summary>
    Private m_Scaler As New GuiScaler
    ''' <summary>
    ''' Sort state for each list. Both are created in Load with descending order on the image
    ''' column, and they are applied only when a column header is clicked.
    ''' </summary>
    Private m_DestSorter As clsListViewSorter = Nothing
    Private m_SourceSorter As clsListViewSorter = Nothing

    ''' <summary>
    ''' Windows Forms calls this when the form is scaled. The factor is recorded in m_Scaler before
    ''' anything else, so BuildImageList and the column and tab padding scaling all use the new
    ''' value. Any failure is only traced and leaves the base scaling in place.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            '***************************************************************************************************
            'Scale the form
            '***************************************************************************************************
            MyBase.ScaleControl(factor, specified)
            Me.m_Scaler.AdjustCurrentFactor(factor)

            'Rescale any images as necessary
            SetupButtonImages()
            ' The images are rebuilt at the new size before the columns are scaled. The globe
            ' pictures are swapped as well, because UseLargeImages may have changed.
            BuildImageList()
            GuiScaler.ScaleListViewColumns(Me.lvSource, factor)
            GuiScaler.ScaleListViewColumns(Me.lvDest, factor)
            GuiScaler.ScaleTabControlPadding(TabControl1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters. LoadData sets the super checkboxes and the local rows before
    ''' SetupSuperSource and SetupSuperDest read them. Tab images and the remembered tab are applied
    ''' only after LoadData has removed any unsupported tab. The explicit Setup calls cover a
    ''' checkbox that stays False, because CheckedChanged does not fire then.
    ''' </summary>
    Private Sub frmSecurityChannel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Success As Boolean

        Try
            Success = True
            ' Keeps the change handlers from treating the programmatic filling of controls as user
            ' edits.
            m_IgnoreClicks = True
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Icon = My.Resources.LockIcon

            '************************************************************************************************
            'Initialize values
            '************************************************************************************************
            m_HasDest = False
            m_HasSource = False
            m_HasAcceptInsecure = False
            m_HideGlobal = False
            m_LocalDestItem = Nothing
            m_LocalSourceItem = Nothing

            ' Each list starts sorted descending on its image column. The sorter is only attached
            ' when a header is clicked.
            m_DestSorter = New clsListViewSorter
            m_SourceSorter = New clsListViewSorter
            m_DestSorter.OrderForSort = SortOrder.Descending
            m_DestSorter.ColumnForSort = chDestImg.Index
            m_SourceSorter.OrderForSort = SortOrder.Descending
            m_SourceSorter.ColumnForSort = chSrcImg.Index

            '************************************************************************************************
            'Load data
            '************************************************************************************************
            If Not LoadData() Then Success = False
            If Not SetupSuperSource() Then Success = False
            If Not SetupSuperDest() Then Success = False
            SetupTabImages()
            SelectLastTab()

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The flags are cleared in Finally, so nothing set during loading, even after an
            ' error, counts as a user change. The warning tells the user that the settings shown
            ' may be incomplete.
            m_DestPermChanged = False
            m_SourceValsChanged = False
            m_SourcePermChanged = False

            m_IgnoreClicks = False
            Me.Cursor = System.Windows.Forms.Cursors.Default
            If Not Success Then MsgBox("Errors occurred and the proper settings may not be displayed.", MsgBoxStyle.Exclamation, "Warning")
        End Try
    End Sub

    ''' <summary>
    ''' Identifies the channel to edit. Set it before the form loads, because LoadData and every
    ''' save use it as a record key.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' The channel number that pairs with MacNum. It is compared directly with port and channel
    ''' records to find this channel's own rows.
    ''' </summary>
    Public Property ChannelNum() As Integer
        Get
            Return m_ChannelNum
        End Get
        Set(ByVal value As Integer)
            m_ChannelNum = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing the flags is enough to discard the edits, because only SaveData writes to the
    ''' database and nothing is written before OK.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            '**********************************************************************************************
            'CLICKED: User wants to exit the form without making any changes to device settings
            '**********************************************************************************************
            m_DestPermChanged = False
            m_SourceValsChanged = False
            m_SourcePermChanged = False
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SaveData returns True without touching the database when no flag is set, so OK then just
    ''' closes the form. On failure the form stays open so the user can retry or cancel.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            '**********************************************************************************************
            'CLICKED: User wants to exit the form after sending changes to the device if necessary
            '**********************************************************************************************
            If SaveData() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MsgBox("Security settings for the channel could not be saved at this time", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each Checked assignment raises lvDest_ItemCheck, which marks the destination permissions
    ''' dirty and mirrors the local row onto the source list.
    ''' </summary>
    Private Sub cmdAllDest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllDest.Click
        Dim NextItem As ListViewItem

        Try

            '*************************************************************************************************
            'CLICKED: User wants to select all Destinations 
            '*************************************************************************************************
            For Each NextItem In Me.lvDest.Items
                If Not NextItem.Checked Then
                    NextItem.Checked = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each Checked assignment raises lvSource_ItemCheck, which sets m_SourcePermChanged and
    ''' mirrors the local channel row onto the destination list.
    ''' </summary>
    Private Sub cmdAllSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllSource.Click
        Dim NextItem As ListViewItem

        Try

            '*************************************************************************************************
            'CLICKED: User wants to select all Sources
            '*************************************************************************************************
            For Each NextItem In Me.lvSource.Items
                If Not NextItem.Checked Then
                    NextItem.Checked = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rows reported as super by DestListItemIsSuper are left checked. lvDest_ItemCheck would force
    ''' them back to checked in any case.
    ''' </summary>
    Private Sub cmdNoneDest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNoneDest.Click
        Dim NextItem As ListViewItem

        Try

            '*************************************************************************************************
            'CLICKED: User wants to un-select all Destinations
            '*************************************************************************************************
            For Each NextItem In Me.lvDest.Items
                If NextItem.Checked() Then
                    If Not DestListItemIsSuper(NextItem) Then
                        NextItem.Checked = False
                    End If
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rows reported as super by SourceListItemIsSuper stay checked, matching the veto in
    ''' lvSource_ItemCheck.
    ''' </summary>
    Private Sub cmdNoneSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNoneSource.Click
        Dim NextItem As ListViewItem

        Try

            '*************************************************************************************************
            'CLICKED: User wants to un-select all Sources
            '*************************************************************************************************
            For Each NextItem In Me.lvSource.Items
                If NextItem.Checked() Then
                    If Not SourceListItemIsSuper(NextItem) Then
                        NextItem.Checked = False
                    End If
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The option is saved with the channel record, so a change counts as a destination change.
    ''' SaveData only writes it when the device has the accept-insecure feature.
    ''' </summary>
    Private Sub chkAcceptInsecure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAcceptInsecure.CheckedChanged
        Try

            '************************************************************************************************
            'Allow user to change the value?
            '************************************************************************************************
            If Not m_IgnoreClicks Then m_DestPermChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SetupSuperDest runs even while clicks are ignored, so the list's visibility follows the
    ''' checkbox when LoadData sets it. Turning super-destination on also checks both local rows.
    ''' </summary>
    Private Sub chkSuperDest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSuperDest.CheckedChanged
        Try

            '************************************************************************************************
            'Allow user to change the value?
            '************************************************************************************************
            If Not m_IgnoreClicks Then m_DestPermChanged = True
            SetupSuperDest()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SetupSuperSource runs even during load, so the source list hides as soon as LoadData checks
    ''' this box. Turning super-source on also checks both local rows.
    ''' </summary>
    Private Sub chkSuperSource_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSuperSource.CheckedChanged
        Try

            '************************************************************************************************
            'Allow user to change the value?
            '************************************************************************************************
            If Not m_IgnoreClicks Then m_SourcePermChanged = True
            SetupSuperSource()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the three port options that are stored in the port record. This is
    ''' separate from m_SourcePermChanged, which covers the mapping list.
    ''' </summary>
    Private Sub SourceValsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllowOverride.CheckedChanged, chkUserOverPort.CheckedChanged, chkRequireID.CheckedChanged
        Try

            '************************************************************************************************
            'Allow user to change the value?
            '************************************************************************************************
            If Not m_IgnoreClicks Then m_SourceValsChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the image column passes two additional True arguments to the sorter; other columns
    ''' use the plain call.
    ''' </summary>
    Private Sub lvDest_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDest.ColumnClick
        Try
            '*************************************************************************************************
            'CLICKED: Column clicked, sort the list
            '*************************************************************************************************
            If e.Column = chDestImg.Index Then
                Me.m_DestSorter.SortOnColumnClick(Me.lvDest, e.Column, True, True)
            Else
                Me.m_DestSorter.SortOnColumnClick(Me.lvDest, e.Column, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so assigning e.NewValue overrides the user's
    ''' change. First, rows judged super stay checked. Next, if this is the local port row, its
    ''' state is copied to the local channel row in the source list, and it is forced to checked
    ''' while super-source is on. Last, the dirty flag is set only when the final value differs.
    ''' Example: unchecking a super row sets NewValue back to Checked, which equals CurrentValue, so
    ''' nothing is marked dirty.
    ''' </summary>
    Private Sub lvDest_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvDest.ItemCheck
        Dim ListItem As ListViewItem

        Try
            '*************************************************************************************************
            'Allow user to change the value?
            '*************************************************************************************************
            If Not m_IgnoreClicks Then
                '************************************************************************************************
                'Don't allow change if super-destination is selected
                '************************************************************************************************
                ListItem = Me.lvDest.Items(e.Index)
                If DestListItemIsSuper(ListItem) Then
                    e.NewValue = CheckState.Checked
                End If

                '************************************************************************************************
                'Check if local dest is being changed
                '************************************************************************************************
                If m_HasSource Then
                    ' This only applies when the source tab exists, because m_LocalSourceItem is
                    ' only filled by FillSourceList.
                    If (Not m_LocalDestItem Is Nothing) AndAlso m_LocalDestItem.Name = ListItem.Name Then
                        Try
                            ' Set so that the Checked assignment below does not run
                            ' lvSource_ItemCheck's logic and bounce the state back. The inner
                            ' Finally restores it even if the assignment throws.
                            m_IgnoreClicks = True
                            If Me.chkSuperSource.Checked Then e.NewValue = CheckState.Checked
                            ' Any state other than Unchecked counts as checked.
                            If Not m_LocalSourceItem Is Nothing Then m_LocalSourceItem.Checked = (e.NewValue <> CheckState.Unchecked)
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            m_IgnoreClicks = False
                        End Try
                    End If
                End If

                '*************************************************************************************************
                'Does it need to be saved?
                '*************************************************************************************************
                If e.NewValue <> e.CurrentValue Then m_DestPermChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvSource_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvSource.ColumnClick
        Try
            '*************************************************************************************************
            'Column clicked, sort the list
            '*************************************************************************************************
            If e.Column = chSrcImg.Index Then
                Me.m_SourceSorter.SortOnColumnClick(Me.lvSource, e.Column, True, True)
            Else
                Me.m_SourceSorter.SortOnColumnClick(Me.lvSource, e.Column, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Works like lvDest_ItemCheck for the source list. Super rows stay checked. The local channel
    ''' row's state is copied to the local port row in the destination list when the destination tab
    ''' exists, forced to checked while super-destination is on. m_SourcePermChanged is set only
    ''' when the value really changes.
    ''' </summary>
    Private Sub lvSource_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvSource.ItemCheck
        Dim ListItem As ListViewItem

        Try
            '************************************************************************************************
            'Allow user to change the value?
            '************************************************************************************************
            If Not m_IgnoreClicks Then
                '********************************************************************************************
                'Don't allow change if super-source is selected
                '********************************************************************************************
                ListItem = Me.lvSource.Items(e.Index)
                If SourceListItemIsSuper(ListItem) Then
                    e.NewValue = CheckState.Checked
                End If

                '********************************************************************************************
                'Check if local source is being changed
                '********************************************************************************************
                If m_HasDest Then
                    ' m_IgnoreClicks is raised around the mirrored assignment so that
                    ' lvDest_ItemCheck does not act on it.
                    If (Not m_LocalSourceItem Is Nothing) AndAlso m_LocalSourceItem.Name = ListItem.Name Then
                        Try
                            m_IgnoreClicks = True
                            If Me.chkSuperDest.Checked Then e.NewValue = CheckState.Checked
                            If Not m_LocalDestItem Is Nothing Then m_LocalDestItem.Checked = (e.NewValue <> CheckState.Unchecked)
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            m_IgnoreClicks = False
                        End Try
                    End If
                End If

                '*************************************************************************************************
                'Does it need to be saved?
                '*************************************************************************************************
                If e.NewValue <> e.CurrentValue Then m_SourcePermChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The tab is recorded only when both tabs exist. When only one tab exists, the stored name is
    ''' left unchanged for a later channel that shows both.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If Me.m_HasDest And Me.m_HasSource Then
                m_LastTabName = Me.TabControl1.SelectedTab.Name
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Example: MAC "AB12" and channel 3 give "C;AB12;3". An empty MAC or a negative channel gives
    ''' an empty string, which callers treat as a failed key. ExtractChannelInfo reverses this
    ''' format.
    ''' </summary>
    Private Function BuildChannelKey(ByVal ItemMac As String, ByVal ItemChannel As Integer) As String
        Try
            '**********************************************************************************
            'Format:  "C" & ";" & MAC# & ";" & Channel#
            '**********************************************************************************
            If Len(ItemMac) > 0 And ItemChannel >= 0 Then
                Return ChanPrefix & ";" & ItemMac & ";" & CStr(ItemChannel)
            Else
                Return ""
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns False when SecurityImages yields no list or an error occurs. The Finally block
    ''' assigns the results even then. The tab control gets the unscaled list, and both list views
    ''' share the copy scaled by the current factor, so a failure can leave them with Nothing.
    ''' </summary>
    Private Function BuildImageList() As Boolean
        Dim SmallImages As ImageList = Nothing
        Dim ScaledImages As ImageList = Nothing

        Try
            BuildImageList = True

            '***************************************************************************************
            'Get a list of the correct size
            '***************************************************************************************
            SmallImages = SecurityImages.CreateImageList(m_Scaler.UseLargeImages)
            If SmallImages Is Nothing Then
                BuildImageList = False
            Else
                ScaledImages = m_Scaler.ScaleImageListByCurrent(SmallImages, True, True)
            End If

        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString)
        Finally
            '***************************************************************************************
            'In all cases set images for the tabs and lists
            '***************************************************************************************
            TabControl1.ImageList = SmallImages
            Me.lvSource.SmallImageList = ScaledImages
            Me.lvDest.SmallImageList = ScaledImages
        End Try
    End Function

    ''' <summary>
    ''' Example: group ID "12" gives "G12", and an empty ID gives an empty string. The ID is
    ''' appended unchanged, so SaveSourcePermissions can match these keys against the row Names
    ''' built in FillSourceList.
    ''' </summary>
    Private Function BuildGroupKey(ByVal GroupID As String) As String
        Try
            '**********************************************************************************
            'Format:  "G" & GroupID(string)
            '**********************************************************************************
            If Len(GroupID) > 0 Then
                Return GroupPrefix & GroupID
            Else
                Return ""
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Example: secure ID 42 gives "S42", and ExtractSecureID turns that back into 42. User rows
    ''' and port rows both use this form of key because their mappings are both stored per secure
    ''' ID.
    ''' </summary>
    Private Function BuildSourceKey(ByVal SecureID As Integer) As String
        Try
            '**********************************************************************************
            'Format:  "S" & ID#
            '**********************************************************************************
            Return SourcePrefix & CStr(SecureID)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses keys built by BuildChannelKey: "C;AB12;3" splits into three parts, giving MAC "AB12"
    ''' and channel 3. Any other shape returns False, such as a wrong prefix, a part count other
    ''' than three, or empty MAC or channel text. Val reads the leading number, so "3x" yields 3 and
    ''' non-numeric text yields 0, which still passes. The Finally block runs after the return value
    ''' is fixed and resets the ByRef outputs to empty and -1 on every failure, including
    ''' exceptions.
    ''' </summary>
    Private Function ExtractChannelInfo(ByVal ItemKey As String, ByRef ItemMac As String, ByRef ItemChannel As Integer) As Boolean
        Dim Success As Boolean
        Dim KeyArr() As String

        Try
            ItemMac = ""
            ItemChannel = -1
            Success = False
            If Len(ItemKey) > 0 AndAlso Mid(ItemKey, 1, Len(ChanPrefix)) = ChanPrefix Then
                KeyArr = Split(ItemKey, ";")
                If KeyArr.Length = 3 AndAlso (Len(KeyArr(1)) > 0 And Len(KeyArr(2)) > 0) Then
                    ItemMac = KeyArr(1)
                    ItemChannel = CInt(Val(KeyArr(2)))
                    If Len(ItemMac) > 0 And ItemChannel >= 0 Then Success = True
                End If
            End If
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not Success Then
                ItemMac = ""
                ItemChannel = -1
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the number after the "S" prefix; for example, "S42" gives 42. Keys of other kinds
    ''' ("G..." or "C;...") and empty text give 0, which callers treat as no secure ID. A number too
    ''' large for Integer makes CInt throw, and 0 is then returned.
    ''' </summary>
    Private Function ExtractSecureID(ByVal ItemKey As String) As Integer
        Dim SecureIDStr As String
        Dim SecureID As Integer

        Try
            SecureID = 0
            If Len(ItemKey) > 0 AndAlso Mid(ItemKey, 1, Len(SourcePrefix)) = SourcePrefix Then
                SecureIDStr = Mid(ItemKey, Len(SourcePrefix) + 1)
                If Len(SecureIDStr) > 0 Then SecureID = CInt(Val(SecureIDStr))
            End If
            Return SecureID
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return SecureID
        End Try
    End Function

    ''' <summary>
    ''' Reads the Tag on the row's image-column subitem, converts it with Val, and reports the row
    ''' as super only when the value equals TypeAudio. Any exception, such as a missing subitem, is
    ''' traced and gives False, so that row behaves as an ordinary row.
    ''' </summary>
    Private Function DestListItemIsSuper(ByRef lvItem As ListViewItem) As Boolean
        Dim lvType As ListItemTypes
        Dim IsSuper As Boolean
        Try
            IsSuper = False
            lvType = CType(Val(lvItem.SubItems(chDestImg.Index).Tag), ListItemTypes)
            If lvType = ListItemTypes.TypeAudio Then IsSuper = True
            Return IsSuper
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsSuper
        End Try
    End Function

    ''' <summary>
    ''' Applies the same test to the source list's image column: the row is super only when Val of
    ''' that Tag equals TypeAudio. An exception gives False.
    ''' </summary>
    Private Function SourceListItemIsSuper(ByRef lvItem As ListViewItem) As Boolean
        Dim lvType As ListItemTypes
        Dim IsSuper As Boolean
        Try
            IsSuper = False
            lvType = CType(Val(lvItem.SubItems(chSrcImg.Index).Tag), ListItemTypes)
            If lvType = ListItemTypes.TypeAudio Then IsSuper = True
            Return IsSuper
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsSuper
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the destination list with one row per secure user and one per secure port, each
    ''' keyed by "S" plus the secure ID. The check mark shows whether that ID may dial into this
    ''' channel. When SuperDest is True, stored mappings are not read and every row is checked.
    ''' Otherwise global (super-source) entries are checked and the rest follow the DialAllowed flag
    ''' of their mapping. Returns False if any database read or key fails, but still shows whatever
    ''' rows could be built.
    ''' </summary>
    Private Function FillDestList(ByVal SuperDest As Boolean) As Boolean
        Dim Count, ImageIdx As Integer
        Dim Success As Boolean
        Dim ItemKey As String
        Dim ItemMac As String
        Dim ItemChannel, SecureID As Integer
        Dim ItemStr As String
        Dim IsGlobal, IsLocal As Boolean
        Dim lvItem As ListViewItem
        Dim grphObj As Drawing.Graphics = Nothing
        Dim SecureUsers As List(Of dbSecureUser) = Nothing
        Dim SecurePorts As List(Of dbSecurePort) = Nothing
        Dim Mappings As Dictionary(Of Integer, dbPermChannel) = Nothing

        Try
            Success = True
            '*************************************************************************************************
            'Get a graphics object for measuring images, and clear the list
            '*************************************************************************************************
            grphObj = lvDest.CreateGraphics()
            ' BeginUpdate stops repainting while the rows are added. The Finally block calls
            ' EndUpdate, so the list repaints even after an exception.
            lvDest.BeginUpdate()
            lvDest.Items.Clear()
            ' Removing the sorter keeps the rows in database order while they are added.
            lvDest.ListViewItemSorter = Nothing

            '*************************************************************************************************
            'Set the view properties
            '*************************************************************************************************
            lvDest.FullRowSelect = True
            lvDest.CheckBoxes = True ' User must be able to check and uncheck devices.
            lvDest.View = View.Details
            lvDest.MultiSelect = True
            lvDest.HideSelection = False

            '*************************************************************************************************
            'Get any existing mappings
            '*************************************************************************************************
            If Not SuperDest Then
                ' Mappings are keyed by secure ID. They are not read for a super-destination,
                ' because every row is checked regardless.
                If Not dbAccess.SecureChannelMaps_GetPermByChannel(m_MacNum, m_ChannelNum, Mappings) Then
                    Success = False
                End If
            End If

            '*************************************************************************************************
            'Get all secure users and add them
            '*************************************************************************************************
            If Not dbAccess.SecureUsers_GetAll(SecureUsers) Then
                Success = False
            ElseIf SecureUsers.Count > 0 Then
                ' Global users are listed unless m_HideGlobal is set.
                For Count = 0 To SecureUsers.Count - 1
                    IsGlobal = SecureUsers(Count).SuperSource()
                    If Not IsGlobal Or (IsGlobal And Not m_HideGlobal) Then
                        SecureID = SecureUsers(Count).SecureID
                        ItemKey = BuildSourceKey(SecureID)
                        If Len(ItemKey) = 0 Then
                            Success = False
                        Else
                            '******************************************************************************************
                            'Create the item, add it, and set the proper checked status
                            '******************************************************************************************
                            ImageIdx = SecurityImages.GetUserIndex(IsGlobal)
                            ' Setting Checked before the row is added raises no ItemCheck; in any
                            ' case, m_IgnoreClicks is True while Load fills the lists.
                            lvItem = New ListViewItem("", ImageIdx)
                            lvItem.Name = ItemKey
                            lvItem.SubItems.Add(SecureUsers(Count).UserDesc)
                            lvItem.SubItems.Add("User")
                            ' The image subitem's Tag keeps the image index, and the type
                            ' subitem's Tag records the row kind as a ListItemTypes value.
                            lvItem.SubItems(chDestImg.Index).Tag = ImageIdx
                            lvItem.SubItems(chDestType.Index).Tag = ListItemTypes.TypeUser
                            ' Example: with SuperDest False, a non-global user with secure ID 7 is
                            ' checked only if Mappings holds key 7 with DialAllowed True. A
                            ' missing key leaves the row unchecked.
                            If IsGlobal Or SuperDest Then
                                '******************************************************************************************
                                'Any Global User(SuperSource), or
                                'Any User if this form is being used to edit a SuperDest
                                '******************************************************************************************
                                lvItem.Checked = True
                            ElseIf (Not Mappings Is Nothing) AndAlso Mappings.ContainsKey(SecureID) AndAlso Mappings(SecureID).DialAllowed Then
                                '******************************************************************************************
                                'Else, Only a User with an explicit mapping
                                '******************************************************************************************
                                lvItem.Checked = True
                            End If
                            lvDest.Items.Add(lvItem)
                        End If
                    End If
                Next
            End If

            '*************************************************************************************************
            'Get all local secure channels and add them
            '*************************************************************************************************
            If Not dbAccess.SecurePorts_GetAll(SecurePorts) Then
                Success = False
            ElseIf SecurePorts.Count > 0 Then
                For Count = 0 To SecurePorts.Count - 1
                    IsLocal = False
                    ItemMac = SecurePorts(Count).MacNum()
                    ItemChannel = SecurePorts(Count).Channel()
                    SecureID = SecurePorts(Count).SecureID()
                    IsGlobal = SecurePorts(Count).SuperSource()
                    ' The port for this very channel is listed even when globals are hidden. It is
                    ' remembered as m_LocalDestItem so that it can be paired with the matching row
                    ' of the source list.
                    If ItemMac = m_MacNum And ItemChannel = m_ChannelNum Then
                        IsLocal = True
                    End If
                    If IsLocal Or (Not IsGlobal) Or (IsGlobal And Not m_HideGlobal) Then
                        ItemKey = BuildSourceKey(SecureID)
                        If Len(ItemKey) = 0 Then
                            Success = False
                        Else
                            '******************************************************************************************
                            'Create the item, add it, and set the proper checked status
                            '******************************************************************************************
                            ItemStr = SecurePorts(Count).ToString()
                            If IsLocal Then
                                ImageIdx = 1 ' Reference to the channel source image
                            Else
                                ImageIdx = SecurityImages.GetChnlSrcIndex(IsGlobal)
                            End If

                            lvItem = New ListViewItem("", ImageIdx)
                            lvItem.Name = ItemKey
                            lvItem.SubItems.Add(ItemStr)
                            lvItem.SubItems.Add("Device Channel")
                            lvItem.SubItems(chDestImg.Index).Tag = ImageIdx
                            lvItem.SubItems(chDestType.Index).Tag = ListItemTypes.TypeChnlSrc
                            ' Global ports and, for a super-destination, all ports are checked.
                            ' Other ports follow their mapping's DialAllowed, looked up by secure
                            ' ID in the same way as users.
                            If IsGlobal Or SuperDest Then
                                '******************************************************************************************
                                'Any Global channel source(SuperSource), or
                                'Any channel source if this form is being used to edit a SuperDest
                                '******************************************************************************************
                                lvItem.Checked = True
                            ElseIf (Not Mappings Is Nothing) AndAlso Mappings.ContainsKey(SecureID) AndAlso Mappings(SecureID).DialAllowed Then
                                '******************************************************************************************
                                'Else, Only a channel source with an explicit mapping
                                '******************************************************************************************
                                lvItem.Checked = True
                            End If
                            lvDest.Items.Add(lvItem)
                            If IsLocal Then m_LocalDestItem = lvItem
                        End If
                    End If
                Next
            End If

            '****************************************************************************************************
            'Size the columns
            '****************************************************************************************************
            Me.lvDest.Columns(chDestType.Index).Width = -2

            '****************************************************************************************************
            'Return results
            '****************************************************************************************************
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs even on failure, so the list resumes painting and the graphics object is
            ' released. A failing Dispose is ignored.
            lvDest.EndUpdate()
            Try
                If Not grphObj Is Nothing Then
                    grphObj.Dispose()
                    grphObj = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the source list with one row per secure audio group and one per secure channel,
    ''' showing which destinations this channel's secure ID may dial. A SecureID of 0 or SuperSource
    ''' True skips reading mappings. With SuperSource every row is checked; otherwise global
    ''' (super-destination) rows are checked and the rest follow DialAllowed. Group rows carry the
    ''' group ID and name, and channel rows carry the dial code and description.
    ''' </summary>
    Private Function FillSourceList(ByVal SuperSource As Boolean, ByVal SecureID As Integer) As Boolean
        Dim Count, ImageIdx As Integer
        Dim Success As Boolean
        Dim GroupID, GroupName, GroupKey, ItemKey As String
        Dim ItemStr As String
        Dim ItemMac As String
        Dim ItemChannel As Integer
        Dim IsSuperDest, IsLocal, InPlay As Boolean
        Dim lvItem As ListViewItem
        Dim grphObj As Drawing.Graphics = Nothing
        Dim Scopes As Dictionary(Of String, Integer) = Nothing
        Dim GroupNames As Dictionary(Of String, String) = Nothing
        Dim SecureChannels As List(Of dbSecureChannel) = Nothing
        Dim SecureGroups As List(Of dbSecureGroup) = Nothing
        Dim ChanMappings As Dictionary(Of String, dbPermChannel) = Nothing
        Dim GroupMappings As Dictionary(Of String, dbPermGroup) = Nothing

        Try
            Success = True

            '*************************************************************************************************
            'Get a graphics object for measuring images, and clear the list
            '*************************************************************************************************
            grphObj = lvSource.CreateGraphics()
            lvSource.BeginUpdate()
            lvSource.Items.Clear()
            lvSource.ListViewItemSorter = Nothing

            '*************************************************************************************************
            'Set the view properties
            '*************************************************************************************************
            lvSource.FullRowSelect = True
            lvSource.CheckBoxes = True ' User must be able to check and uncheck devices.
            lvSource.View = View.Details
            lvSource.MultiSelect = True
            lvSource.HideSelection = False

            '*************************************************************************************************
            'Get any existing mappings
            '*************************************************************************************************
            If Not dbAccess.SecureGroups_GetAll(False, SecureGroups) Then
                Success = False
            ElseIf SecureGroups.Count > 0 Then
                ' The result is not checked. A group with no name entry shows an empty name
                ' column.
                dbAccess.Groups_GetAllNames(GroupNames)
                If Not SuperSource And (SecureID > 0) Then
                    If Not dbAccess.SecureGroupMaps_GetPermByID(SecureID, GroupMappings) Then Success = False
                End If
                If Not m_HasScope Then
                    ' Without scope support on this device, the group scopes for this box are
                    ' read, and groups with a scope value above 0 are left out below.
                    If Not dbAccess.Groups_GetScopeByBox(m_MacNum, Scopes) Then Success = False
                End If

                '*************************************************************************************************
                'Add the items
                '*************************************************************************************************
                For Count = 0 To SecureGroups.Count - 1
                    ' For groups, InPlay starts True and is cleared by a bad key or a scope
                    ' exclusion.
                    InPlay = True
                    IsSuperDest = SecureGroups(Count).SuperDest()
                    If Not IsSuperDest Or (IsSuperDest And Not m_HideGlobal) Then
                        GroupName = ""
                        GroupID = SecureGroups(Count).GroupID()
                        ItemKey = BuildGroupKey(GroupID)
                        If Len(ItemKey) = 0 Then
                            InPlay = False
                            Success = False
                        Else
                            If Not m_HasScope Then
                                ' Example: if Scopes maps group "5" to 2, group 5 is dropped. A
                                ' group that is absent from Scopes, or maps to 0, stays listed.
                                If (Not Scopes Is Nothing) AndAlso (Scopes.ContainsKey(GroupID)) AndAlso (Scopes.Item(GroupID) > 0) Then
                                    InPlay = False
                                End If
                            End If
                            If InPlay Then
                                If (GroupNames IsNot Nothing) AndAlso (GroupNames.ContainsKey(GroupID)) Then
                                    GroupName = GroupNames(GroupID)
                                End If
                                '******************************************************************************************
                                'Create the item, add it, and set the proper checked status
                                '******************************************************************************************
                                ItemStr = GroupID
                                ImageIdx = SecurityImages.GetAudioIndex(IsSuperDest)
                                lvItem = New ListViewItem("", ImageIdx)
                                lvItem.Name = ItemKey
                                lvItem.SubItems.Add(ItemStr)
                                lvItem.SubItems.Add(GroupName)
                                lvItem.SubItems.Add("Audio Group")
                                lvItem.SubItems(chSrcImg.Index).Tag = ImageIdx
                                lvItem.SubItems(chSrcType.Index).Tag = ListItemTypes.TypeAudio
                                ' Global groups and, for a super-source, all groups are checked.
                                ' Other groups follow GroupMappings, keyed by group ID.
                                If SuperSource Or IsSuperDest Then
                                    '******************************************************************************************
                                    'Any Global Audio Group(SuperDest), or
                                    'Any Audio Group if this form is being used to edit a SuperSource
                                    '******************************************************************************************
                                    lvItem.Checked = True
                                ElseIf (Not GroupMappings Is Nothing) AndAlso (GroupMappings.ContainsKey(GroupID)) AndAlso (GroupMappings(GroupID).DialAllowed) Then
                                    '******************************************************************************************
                                    'Else, Only an Audio Group with an explicit mapping
                                    '******************************************************************************************
                                    lvItem.Checked = True
                                End If
                                lvSource.Items.Add(lvItem)
                            End If
                        End If
                    End If
                Next
            End If

            '*************************************************************************************************
            'Get any existing mappings
            '*************************************************************************************************
            If Not dbAccess.SecureChannels_GetAll(False, SecureChannels) Then
                Success = False
            ElseIf SecureChannels.Count > 0 Then
                If Not SuperSource And (SecureID > 0) Then
                    If Not dbAccess.SecureChannelMaps_GetPermByID(SecureID, ChanMappings) Then Success = False
                End If

                '*************************************************************************************************
                'Add the items
                '*************************************************************************************************
                For Count = 0 To SecureChannels.Count - 1
                    ' For channels, InPlay starts False and is set only for this channel's own
                    ' entry. That entry is shown even when globals are hidden and becomes
                    ' m_LocalSourceItem.
                    InPlay = False
                    ItemMac = SecureChannels(Count).MacNum()
                    ItemChannel = SecureChannels(Count).Channel()
                    IsSuperDest = SecureChannels(Count).SuperDest
                    If ItemMac = m_MacNum And ItemChannel = m_ChannelNum Then
                        InPlay = True
                        IsLocal = True
                    Else
                        IsLocal = False
                    End If
                    If InPlay Or (Not IsSuperDest) Or (IsSuperDest And Not m_HideGlobal) Then
                        '******************************************************************************************
                        'Create the item, add it, and set the proper checked status
                        '******************************************************************************************
                        ItemKey = BuildChannelKey(ItemMac, ItemChannel)
                        If Len(ItemKey) = 0 Then
                            Success = False
                        Else
                            ItemStr = SecureChannels(Count).ToString()
                            If IsLocal Then
                                ImageIdx = 1 ' Reference to the channel source image
                            Else
                                ImageIdx = SecurityImages.GetChnlDstIndex(IsSuperDest)
                            End If

                            lvItem = New ListViewItem("", ImageIdx)
                            lvItem.Name = ItemKey
                            lvItem.SubItems.Add(SecureChannels(Count).DialCode())
                            lvItem.SubItems.Add(ItemStr)
                            lvItem.SubItems.Add("Device Channel")
                            lvItem.SubItems(chSrcImg.Index).Tag = ImageIdx
                            lvItem.SubItems(chSrcType.Index).Tag = ListItemTypes.TypeChnlDst
                            If SuperSource Or IsSuperDest Then
                                '******************************************************************************************
                                'Any Global Destination Channel(SuperDest), or
                                'Any Destination Channel if this form is being used to edit a SuperSource
                                '******************************************************************************************
                                lvItem.Checked = True
                            ElseIf (Not ChanMappings Is Nothing) Then
                                ' Channel mappings are keyed by MAC and channel without the "C;"
                                ' prefix, for example "AB12;3" for the row named "C;AB12;3".
                                GroupKey = ItemMac & ";" & CStr(ItemChannel)
                                If ChanMappings.ContainsKey(GroupKey) AndAlso ChanMappings(GroupKey).DialAllowed Then lvItem.Checked = True
                            End If
                            lvSource.Items.Add(lvItem)
                            If IsLocal Then m_LocalSourceItem = lvItem
                        End If
                    End If
                Next
            End If

            '****************************************************************************************************
            'Size the columns
            '****************************************************************************************************
            Me.lvSource.Columns(chSrcType.Index).Width = -2

            '****************************************************************************************************
            'Return results
            '****************************************************************************************************
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs on every exit, so painting resumes and the graphics object is released.
            lvSource.EndUpdate()
            Try
                If Not grphObj Is Nothing Then
                    grphObj.Dispose()
                    grphObj = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Decides which tabs exist, sets the checkboxes from the stored records, and fills the lists.
    ''' The feature flags are recomputed from scratch on each call. Without a box record, both tabs
    ''' are removed and False is returned. A missing channel or port record is also reported as a
    ''' failure, but the list is still filled as non-super, with secure ID 0 for the source list.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim Success, SuperDest, SuperSource As Boolean
        Dim DevTypeIdx, SecureID As Integer
        Dim DeviceVer As Version
        Dim Features As FeatureSet = Nothing
        Dim FeaturesRequired As List(Of DeviceEnums.FeatureTypes)
        Dim Box As dbBox = Nothing
        Dim SecurePort As dbSecurePort = Nothing
        Dim SecureSystem As dbSecureSystem = Nothing
        Dim SecureChannel As dbSecureChannel = Nothing

        Try
            Success = True
            m_HasDest = False
            m_HasSource = False
            m_HasAcceptInsecure = False
            m_HideGlobal = False

            '****************************************************************************************************
            'Get values
            '****************************************************************************************************
            If dbAccess.SecureSystem_GetItem(SecureSystem) Then
                ' HideGlobal keeps its False default if the system record cannot be read.
                m_HideGlobal = SecureSystem.HideGlobal()
            End If

            '****************************************************************************************************
            'Create images if needed
            '****************************************************************************************************
            If lvDest.SmallImageList Is Nothing Or lvSource.SmallImageList Is Nothing Then
                ' Images are built here only if ScaleControl has not already assigned them.
                If Not BuildImageList() Then Success = False
            End If

            '****************************************************************************************************
            'Get specific box for the form type
            '****************************************************************************************************
            If Not dbAccess.Boxes_GetItem(Box, m_MacNum) Then
                Success = False
                '*************************************************************************************************
                'Fail, No box. Remove tabs without data sources
                '*************************************************************************************************
                If TabControl1.TabPages.Contains(TabDest) Then TabControl1.TabPages.Remove(TabDest)
                If TabControl1.TabPages.Contains(TabSource) Then TabControl1.TabPages.Remove(TabSource)
            Else
                '*************************************************************************************************
                'Must have the Feature
                '************************************************************************************************
                FeaturesRequired = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.SECURITY)
                ' The feature set is read for the security feature group and feeds every
                ' HasFeature call below. A failed read is counted as an error, but loading
                ' continues with whatever Features holds.
                If Not dbAccess.Features_GetDeviceSet(Features, m_MacNum, FeaturesRequired, False) Then Success = False
                DevTypeIdx = Box.DevType()
                DeviceVer = Box.GetVersion()
                ' DEVINFO is indexed by the box's device type. Each check here combines the
                ' device's feature set with its version, while the scope check uses the version
                ' alone.
                m_HasDest = DEVINFO(DevTypeIdx).SecureDest.HasFeature(Features, DeviceVer)
                m_HasSource = DEVINFO(DevTypeIdx).SecureSource.HasFeature(Features, DeviceVer)
                m_HasScope = DEVINFO(DevTypeIdx).ScopeDefs.HasFeature(DeviceVer)
                ' Accept-insecure is only looked up for devices with the destination feature, and
                ' its checkbox is hidden otherwise.
                If m_HasDest Then m_HasAcceptInsecure = DEVINFO(DevTypeIdx).SecureAcceptInsecure.HasFeature(Features, DeviceVer)
                chkAcceptInsecure.Visible = m_HasAcceptInsecure

                '****************************************************************************************************
                'Fail, Not required Feature. Remove tabs without data sources
                '****************************************************************************************************
                If Not m_HasDest Then
                    ' Tabs for unsupported directions are removed, which is why SelectLastTab and
                    ' TabControl1_SelectedIndexChanged require both flags.
                    If TabControl1.TabPages.Contains(TabDest) Then TabControl1.TabPages.Remove(TabDest)
                End If
                If Not m_HasSource Then
                    If TabControl1.TabPages.Contains(TabSource) Then TabControl1.TabPages.Remove(TabSource)
                End If

                '****************************************************************************************************
                'Retrieve channel specific permissions
                '****************************************************************************************************
                If m_HasDest Then
                    If Not dbAccess.SecureChannels_GetItem(m_MacNum, m_ChannelNum, SecureChannel) Then
                        Success = False
                        ' With no channel record, the list is filled as a non-super destination,
                        ' so stored mappings are used.
                        SuperDest = False
                    Else
                        SuperDest = SecureChannel.SuperDest
                        ' Setting these while m_IgnoreClicks is True fires CheckedChanged without
                        ' marking anything dirty. chkSuperDest's handler also updates the list
                        ' visibility.
                        chkSuperDest.Checked = SuperDest
                        chkAcceptInsecure.Checked = SecureChannel.AcceptInsecure()
                    End If
                    If Not FillDestList(SuperDest) Then Success = False
                End If
                If m_HasSource Then
                    If Not dbAccess.SecurePorts_GetItem(m_MacNum, m_ChannelNum, SecurePort) Then
                        Success = False
                        SuperSource = False
                        ' Secure ID 0 tells FillSourceList to skip reading mappings.
                        SecureID = 0
                    Else
                        SuperSource = SecurePort.SuperSource
                        SecureID = SecurePort.SecureID
                        chkSuperSource.Checked = SuperSource
                        ' The secure ID is shown in the text box, and SaveData parses it back with
                        ' Val.
                        txtSecureID.Text = CStr(SecureID)
                        chkAllowOverride.Checked = SecurePort.AllowOverride()
                        chkRequireID.Checked = SecurePort.RequireID()
                        chkUserOverPort.Checked = SecurePort.UserOverPort()
                    End If
                    If Not FillSourceList(SuperSource, SecureID) Then Success = False
                End If
            End If


            '****************************************************************************************************
            'Done, return results
            '****************************************************************************************************
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes every pending change inside one database transaction. The source part saves the port
    ''' record when its values changed, then the super-source flag and the source mappings. The
    ''' destination part saves the channel record and the destination mappings. Each step runs only
    ''' while Success is still True, so the first failure skips the rest and the transaction is
    ''' rolled back. Afterwards mappings are synchronized if any changed, boxes needing update are
    ''' gathered, and the main form is told about them after commit.
    ''' </summary>
    Private Function SaveData() As Boolean

        Dim ExceptionMsg As String = ""
        Dim Success As Boolean
        Dim SecureID, NewID As Integer
        Dim MapsChanged, IdsChanged, InsecureChanged, MapsSaved, SsSuper As Boolean
        Dim SecurePort As dbSecurePort = Nothing
        Dim SecureChannel As dbSecureChannel = Nothing
        Dim UpdateBoxes As List(Of String) = Nothing
        Try
            '**********************************************************************************************
            'Try to save changes
            '************************************************************************************************
            Success = True
            If m_DestPermChanged Or m_SourceValsChanged Or m_SourcePermChanged Then
                '************************************************************************************************
                'Changes to save
                '************************************************************************************************
                MapsChanged = False
                Me.Cursor = Cursors.WaitCursor
                ' If the transaction cannot start, nothing is written, and the Finally block still
                ' restores the cursor.
                If Not dbAccess.Transaction_Begin(ExceptionMsg) Then
                    Success = False
                    Return Success
                End If

                '****************************************************************************************************
                'Save source data to the database
                '****************************************************************************************************
                If m_HasSource Then
                    ' Val returns 0 for empty or non-numeric text. A secure ID of 0 forces both
                    ' source flags, so the port record is written first and the mappings follow.
                    ' Example: text "" gives SecureID 0, SecurePorts_AddEdit returns a NewID, and
                    ' the mappings are saved under that NewID.
                    SecureID = CInt(Val(Me.txtSecureID.Text))
                    SsSuper = Me.chkSuperSource.Checked
                    If (SecureID = 0) Then
                        m_SourceValsChanged = True
                        m_SourcePermChanged = True
                    End If
                    If m_SourceValsChanged Then
                        '****************************************************************************************************
                        'If user and channel settings changed then save secureID info only
                        '****************************************************************************************************
                        If Success Then
                            SecurePort = New dbSecurePort
                            SecurePort.MacNum() = m_MacNum
                            SecurePort.Channel() = m_ChannelNum
                            SecurePort.SecureID() = SecureID
                            SecurePort.AllowOverride() = chkAllowOverride.Checked
                            SecurePort.RequireID() = chkRequireID.Checked
                            SecurePort.UserOverPort() = chkUserOverPort.Checked
                            SecurePort.SuperSource() = SsSuper

                            If Success Then
                                ' AddEdit reports the ID actually used. When it differs from the
                                ' one entered, the permissions are rewritten under the new ID,
                                ' because mappings are keyed by secure ID.
                                If Not dbAccess.SecurePorts_AddEdit(SecurePort, NewID) Then
                                    'Failed
                                    Success = False
                                ElseIf NewID <> SecureID Then
                                    m_SourcePermChanged = True ' Just incase the securID moved
                                    SecureID = NewID
                                End If
                            End If

                            '****************************************************************************************************
                            'Set the update flag for the box if necessary
                            '****************************************************************************************************
                            If Success Then
                                ' Runs only after the port record is saved. A failure here also
                                ' rolls back the port change.
                                If Not dbAccess.SecureBoxes_SetSecureStamp(m_MacNum) Then
                                    'Failed
                                    Success = False
                                End If
                            End If
                        End If
                    End If
                    If m_SourcePermChanged Then
                        If Success Then
                            ' The super-source flag is stored with the secure ID before the
                            ' mappings, using the ID that AddEdit may just have changed.
                            If Not dbAccess.SecureIDS_SetSuperSource(SecureID, SsSuper, IdsChanged) Then
                                'Failed
                                Success = False
                            End If
                        End If
                        '****************************************************************************************************
                        'Save programming data
                        '****************************************************************************************************
                        If Success Then
                            ' MapsSaved reports whether the data layer changed any mapping; only
                            ' then are mappings synchronized at the end.
                            If Not SaveSourcePermissions(SecureID, SsSuper, MapsSaved) Then
                                'Failed
                                Success = False
                            ElseIf MapsSaved Then
                                'Success
                                MapsChanged = True
                            End If
                        End If
                    End If
                End If

                '****************************************************************************************************
                'Save destination data to the database
                '****************************************************************************************************
                If m_HasDest Then
                    If m_DestPermChanged Then
                        If Success Then
                            ' An existing channel record is loaded so that fields not edited here
                            ' keep their stored values. Without one, a new record for this MAC and
                            ' channel is built.
                            If Not dbAccess.SecureChannels_GetItem(m_MacNum, m_ChannelNum, SecureChannel) Then
                                SecureChannel = New dbSecureChannel()
                                SecureChannel.MacNum = m_MacNum
                                SecureChannel.Channel = m_ChannelNum
                            End If
                            ' SsSuper is reused and from here on holds the super-destination
                            ' state, which SaveDestPermissions receives.
                            SsSuper = Me.chkSuperDest.Checked
                            SecureChannel.SuperDest = SsSuper
                            If m_HasAcceptInsecure Then
                                ' Accept-insecure is compared with the stored value, so the box is
                                ' only stamped when the value really changed.
                                If SecureChannel.AcceptInsecure <> chkAcceptInsecure.Checked Then
                                    SecureChannel.AcceptInsecure = chkAcceptInsecure.Checked()
                                    InsecureChanged = True
                                End If
                            End If

                            If Success Then
                                If Not dbAccess.SecureChannels_AddEdit(SecureChannel) Then
                                    'Failed
                                    Success = False
                                End If
                            End If
                            If Success Then
                                If InsecureChanged Then
                                    '******************************************************************************************
                                    'Flag the box/port. Use the Box Mac because the VOIP Port
                                    'does not include a datetime stamp that can be monitored
                                    '******************************************************************************************
                                    If Not dbAccess.SecureBoxes_SetSecureStamp(m_MacNum) Then
                                        'Failed
                                        Success = False
                                    End If
                                End If
                            End If
                        End If
                        ' Destination mappings are saved whenever the destination flag is set,
                        ' including when only the super or accept-insecure checkbox changed.
                        If Success Then
                            If Not SaveDestPermissions(SsSuper, MapsSaved) Then
                                'Failed
                                Success = False
                            ElseIf MapsSaved Then
                                'Success
                                MapsChanged = True
                            End If
                        End If
                    End If
                End If

                '****************************************************************************************************
                'Sync any group mappings
                '****************************************************************************************************
                If Success Then
                    If MapsChanged Then
                        ' Runs once, after both directions are saved, and only when some mapping
                        ' changed.
                        If Not dbAccess.Security_Synchronize_Mappings() Then
                            Success = False
                        End If
                    End If
                End If

                '****************************************************************************************************
                'Add any non-updated boxes to the transaction
                '****************************************************************************************************
                If Success Then
                    ' Fills UpdateBoxes inside the same transaction, for use after the commit.
                    If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp(UpdateBoxes) Then Success = False
                End If

                '*******************************************************************************************
                'Keep or discard the changes
                '*******************************************************************************************
                If Not Success Then
                    ' A failed commit also returns False. The main form is only told about boxes
                    ' once the changes are committed.
                    dbAccess.Transaction_Rollback()
                ElseIf Not dbAccess.Transaction_Commit() Then
                    Success = False
                Else
                    '***************************************************************************************
                    'Commited. Flag non-updated Box So General Info tab is aware the user needs to update them.
                    '****************************************************************************************
                    frmMaine.DefInstance.SetListUpdateRequired(True, UpdateBoxes)
                End If
            End If
            Return Success
        Catch ex As Exception
            Success = False
            ' An unexpected exception rolls back whatever the transaction holds.
            dbAccess.Transaction_Rollback(ExceptionMsg)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Builds the full set of mappings from secure IDs to this channel and writes it in one call.
    ''' For a super-destination, or when globals are hidden, each secure ID from SecureIDS_GetAll is
    ''' mapped as allowed and its key recorded; the flag passed is False for a super-destination and
    ''' True otherwise. Unless SuperDest is set, each remaining list row with a secure ID gets a
    ''' mapping whose DialAllowed follows its check mark, so unchecked rows are written as not
    ''' allowed rather than left out.
    ''' </summary>
    Private Function SaveDestPermissions(ByVal SuperDest As Boolean, ByRef AnyMapsAdded As Boolean) As Boolean
        Dim Count, SecureID As Integer
        Dim Success, WasChecked As Boolean
        Dim Key As String
        Dim ListItem As ListViewItem
        Dim PermData As dbPermChannel
        Dim KeyList As HashSet(Of String)
        Dim SecureIDList As List(Of dbSecureID) = Nothing
        Dim PermList As List(Of dbPermChannel) = Nothing

        Try
            Success = True
            AnyMapsAdded = False
            KeyList = New HashSet(Of String)
            PermList = New List(Of dbPermChannel)

            '****************************************************************************************************
            '    For a SuperDest - Save every SecureID as an item
            '****************************************************************************************************
            If SuperDest Or m_HideGlobal Then
                WasChecked = Not SuperDest
                If Not dbAccess.SecureIDS_GetAll(WasChecked, SecureIDList) Then
                    Success = False
                ElseIf SecureIDList.Count > 0 Then
                    For Count = 0 To SecureIDList.Count - 1
                        SecureID = SecureIDList(Count).SecureID()
                        Key = BuildSourceKey(SecureID)
                        PermData = New dbPermChannel
                        PermData.MacNum = m_MacNum
                        PermData.Channel = m_ChannelNum
                        PermData.SecureID = SecureID
                        PermData.DialAllowed = True
                        PermList.Add(PermData)
                        ' Recording the key makes the list pass below skip this ID, so its check
                        ' mark cannot override the allowed mapping.
                        If Len(Key) > 0 Then KeyList.Add(Key)
                    Next
                End If
            End If

            '****************************************************************************************************
            '    For a Channel - Save each non-superDest channel
            '****************************************************************************************************
            If Not SuperDest Then
                For Each ListItem In lvDest.Items
                    Key = ListItem.Name
                    ' Example: with hidden globals, if ID 3 was returned above, row "S3" is
                    ' skipped, while an unchecked row "S8" becomes a mapping with DialAllowed
                    ' False.
                    If Not KeyList.Contains(Key) Then
                        '****************************************************************************************
                        'Save through list
                        '****************************************************************************************
                        SecureID = ExtractSecureID(Key)
                        ' Keys that do not start with "S" give 0 and are skipped.
                        If SecureID > 0 Then
                            PermData = New dbPermChannel
                            PermData.MacNum = m_MacNum
                            PermData.Channel = m_ChannelNum
                            PermData.SecureID = SecureID
                            PermData.DialAllowed = DestListItemIsSuper(ListItem) OrElse ListItem.Checked
                            '******************************************************************************
                            'Make sure the paired local source entry is saved
                            '******************************************************************************
                            If Not m_LocalDestItem Is Nothing Then
                                ' The local port row is forced to allowed while super-source is
                                ' on, matching the pairing kept by the ItemCheck handlers.
                                If m_LocalDestItem.Name = Key Then
                                    If m_HasSource Then
                                        If Me.chkSuperSource.Checked Then
                                            PermData.DialAllowed = True
                                        End If
                                    End If
                                End If
                            End If
                            PermList.Add(PermData)
                        End If
                    End If
                Next
            End If

            '****************************************************************************************************
            '    Commit to DB - Save the list
            '****************************************************************************************************
            If Success AndAlso PermList.Count > 0 Then
                ' An empty list writes nothing. Otherwise the data layer receives the whole list
                ' for this MAC and channel and reports through AnyMapsAdded whether anything
                ' changed.
                If Not dbAccess.SecureChannelMaps_SetPermByChannel(m_MacNum, m_ChannelNum, PermList, AnyMapsAdded) Then Success = False
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the group and channel mappings for one secure ID and writes each kind in a single
    ''' call. For a super-source, or when globals are hidden, each group and channel returned by the
    ''' database is mapped as allowed and its key recorded; the flag passed is False for a
    ''' super-source and True otherwise. Unless SuperSource is set, the remaining list rows are
    ''' mapped by type, with DialAllowed following the check mark. AnyMapsAdded becomes True if
    ''' either write reports a change.
    ''' </summary>
    Private Function SaveSourcePermissions(ByVal SecureID As Integer, ByVal SuperSource As Boolean, ByRef AnyMapsAdded As Boolean) As Boolean
        Dim Count As Integer
        Dim Success, WasChecked, ChangeMade As Boolean
        Dim Key As String
        Dim ItemMac As String = ""
        Dim GroupID As String
        Dim ItemChannel As Integer
        Dim ItemChecked As Boolean
        Dim ListType As ListItemTypes
        Dim ListItem As ListViewItem
        Dim AudioMapping As dbPermGroup
        Dim ChanMapping As dbPermChannel
        Dim KeyList As HashSet(Of String)
        Dim ChanMapList As List(Of dbPermChannel) = Nothing
        Dim AudioMapList As List(Of dbPermGroup) = Nothing
        Dim ChannelList As List(Of dbSecureChannel) = Nothing
        Dim GroupList As List(Of dbSecureGroup) = Nothing

        Try
            Success = True
            AnyMapsAdded = False
            ChangeMade = False
            KeyList = New HashSet(Of String)
            ChanMapList = New List(Of dbPermChannel)
            AudioMapList = New List(Of dbPermGroup)

            '****************************************************************************************************
            '    For a SuperSource - Save every Dest as an item
            '****************************************************************************************************
            If SuperSource Or m_HideGlobal Then
                WasChecked = Not SuperSource

                '**********************************************************************************************
                'get any Groups that add to permission
                '**********************************************************************************************
                If Not dbAccess.SecureGroups_GetAll(WasChecked, GroupList) Then
                    Success = False
                ElseIf (GroupList.Count > 0) Then
                    For Count = 0 To GroupList.Count - 1
                        GroupID = GroupList(Count).GroupID()
                        ' Keys are built the same way FillSourceList named its rows, so the list
                        ' pass below can skip these entries.
                        Key = BuildGroupKey(GroupID)
                        AudioMapping = New dbPermGroup
                        AudioMapping.GroupID = GroupID
                        AudioMapping.SecureID = SecureID
                        AudioMapping.DialAllowed = True
                        AudioMapList.Add(AudioMapping)
                        If Len(Key) > 0 Then KeyList.Add(Key)
                    Next
                End If

                '**********************************************************************************************
                'get any channels that add to permission
                '**********************************************************************************************
                If Not dbAccess.SecureChannels_GetAll(WasChecked, ChannelList) Then
                    Success = False
                ElseIf (ChannelList.Count > 0) Then
                    For Count = 0 To ChannelList.Count - 1
                        ItemMac = ChannelList(Count).MacNum()
                        ItemChannel = ChannelList(Count).Channel()
                        ' BuildChannelKey gives the same "C;mac;channel" Name that FillSourceList
                        ' used for this channel's row.
                        Key = BuildChannelKey(ItemMac, ItemChannel)
                        ChanMapping = New dbPermChannel
                        ChanMapping.MacNum = ItemMac
                        ChanMapping.Channel = ItemChannel
                        ChanMapping.SecureID = SecureID
                        ChanMapping.DialAllowed = True
                        ChanMapList.Add(ChanMapping)
                        If Len(Key) > 0 Then KeyList.Add(Key)
                    Next
                End If
            End If

            '****************************************************************************************************
            '    For a Source - Save each non-superSource destination
            '****************************************************************************************************
            If Not SuperSource Then
                For Each ListItem In lvSource.Items
                    Key = ListItem.Name
                    '****************************************************************************************
                    'Not in list? Then save through list
                    '****************************************************************************************
                    If Not KeyList.Contains(Key) Then
                        ' The row kind comes from the type subitem's Tag set by FillSourceList.
                        ' Group rows take their ID from the code column's text, and channel rows
                        ' parse the MAC and channel back out of the key.
                        ListType = CType(Val(ListItem.SubItems(chSrcType.Index).Tag), ListItemTypes)
                        ItemChecked = SourceListItemIsSuper(ListItem) OrElse ListItem.Checked
                        If ListType = ListItemTypes.TypeAudio Then
                            GroupID = ListItem.SubItems(chSrcCode.Index).Text
                            ' A row with empty code text adds no group mapping.
                            If Len(GroupID) > 0 Then
                                AudioMapping = New dbPermGroup()
                                AudioMapping.GroupID = GroupID
                                AudioMapping.SecureID = SecureID
                                AudioMapping.DialAllowed = ItemChecked
                                AudioMapList.Add(AudioMapping)
                            End If
                        ElseIf (ListType = ListItemTypes.TypeChnlDst) Then
                            ItemMac = ""
                            ItemChannel = 0
                            ' Example: key "C;AB12;3" yields a mapping for MAC "AB12" and channel
                            ' 3. A key that fails to parse adds nothing.
                            If ExtractChannelInfo(Key, ItemMac, ItemChannel) Then
                                ChanMapping = New dbPermChannel()
                                ChanMapping.MacNum = ItemMac
                                ChanMapping.Channel = ItemChannel
                                ChanMapping.SecureID = SecureID
                                ChanMapping.DialAllowed = ItemChecked
                                ' The local channel row is forced to allowed while
                                ' super-destination is on, mirroring the rule in
                                ' SaveDestPermissions.
                                If Not m_LocalSourceItem Is Nothing Then
                                    If (m_LocalSourceItem.Name = Key) AndAlso m_HasDest Then
                                        If Me.chkSuperDest.Checked Then ChanMapping.DialAllowed = True
                                    End If
                                End If
                                ChanMapList.Add(ChanMapping)
                            End If
                        End If
                    End If

                Next
            End If

            '****************************************************************************************************
            '    Commit to DB - Save the list
            '****************************************************************************************************
            If Success AndAlso AudioMapList.Count > 0 Then
                ' Group mappings are written with the SOURCE secure type. ChangeMade then decides
                ' whether synchronization is needed.
                If Not dbAccess.SecureGroupMaps_SetPermByID(SecureID, SecureTypes.SOURCE, AudioMapList, ChangeMade) Then
                    Success = False
                ElseIf ChangeMade Then
                    AnyMapsAdded = True
                End If
            End If
            If Success AndAlso ChanMapList.Count > 0 Then
                ' ChangeMade is reused for the channel write; either write reporting a change sets
                ' AnyMapsAdded.
                If Not dbAccess.SecureChannelMaps_SetPermByID(SecureID, ChanMapList, ChangeMade) Then
                    Success = False
                ElseIf ChangeMade Then
                    AnyMapsAdded = True
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Restores the tab stored in m_LastTabName when both tabs exist and a page with that name is
    ''' present; otherwise the stored name is cleared. Selecting the tab raises
    ''' SelectedIndexChanged, which records the same name again.
    ''' </summary>
    Private Sub SelectLastTab()
        Try
            If Me.m_HasDest And Me.m_HasSource Then
                Dim Success As Boolean
                Success = False
                If Len(m_LastTabName) > 0 AndAlso Me.TabControl1.TabPages.ContainsKey(m_LastTabName) Then
                    Me.TabControl1.SelectTab(m_LastTabName)
                    Success = True
                End If
                If Not Success Then m_LastTabName = ""
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the globe picture that matches the scaler's image size. ScaleControl calls this
    ''' again after each scaling.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try

            If m_Scaler.UseLargeImages Then
                pbSuperDest.Image = My.Resources.GlobeLarge
                pbSuperSource.Image = My.Resources.GlobeLarge
            Else
                pbSuperDest.Image = My.Resources.GlobeSmall
                pbSuperSource.Image = My.Resources.GlobeSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' While super-destination is checked, the destination list and its All and None buttons are
    ''' hidden and the globe picture is shown, matching the save, which maps every secure ID as
    ''' allowed. Both local rows are then checked so the channel's own pairing agrees. Called from
    ''' Load and from the checkbox handler; returns False only on an exception.
    ''' </summary>
    Private Function SetupSuperDest() As Boolean
        Try
            Dim DestBuff As Boolean
            DestBuff = chkSuperDest.Checked
            Me.pbSuperDest.Visible = DestBuff
            Me.lvDest.Visible = Not DestBuff
            Me.cmdAllDest.Visible = Not DestBuff
            Me.cmdNoneDest.Visible = Not DestBuff
            If DestBuff Then
                If m_LocalDestItem IsNot Nothing Then m_LocalDestItem.Checked = True
                If m_LocalSourceItem IsNot Nothing Then m_LocalSourceItem.Checked = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' While super-source is checked, the source list and its buttons are hidden and the globe
    ''' picture is shown, matching the save, which maps every group and channel as allowed. Both
    ''' local rows are then checked. Returns False only on an exception.
    ''' </summary>
    Private Function SetupSuperSource() As Boolean
        Try
            Dim SourceBuff As Boolean
            SourceBuff = chkSuperSource.Checked
            Me.pbSuperSource.Visible = SourceBuff
            Me.lvSource.Visible = Not SourceBuff
            Me.cmdAllSource.Visible = Not SourceBuff
            Me.cmdNoneSource.Visible = Not SourceBuff
            If SourceBuff Then
                If m_LocalSourceItem IsNot Nothing Then m_LocalSourceItem.Checked = True
                If m_LocalDestItem IsNot Nothing Then m_LocalDestItem.Checked = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses fixed positions in the tab control's image list that BuildImageList assigned. Load
    ''' calls this after LoadData, so that list is in place.
    ''' </summary>
    Private Function SetupTabImages() As Boolean
        Try
            '***************************************************************
            'Assign tab images
            '***************************************************************
            TabSource.ImageIndex = 5
            TabDest.ImageIndex = 6
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
