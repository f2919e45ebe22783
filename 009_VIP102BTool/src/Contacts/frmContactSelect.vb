' Shows a dialog where the user picks which contacts from SourceBook to keep, and on OK returns a
' copy of the book with every other contact removed. On load it builds one cached list row per
' contact, keyed by the contact key. RefreshList then uses the contractor, customer and support
' checkboxes to decide which cached rows go into lv1, with clsListItemTracker adding and removing
' them. In merge mode each row gets a new or modified icon, depending on whether its key is in
' ExistingContacts. Callers must set SourceBook, SelectionType and, for merging, ExistingContacts
' before the form loads, and read ResultBook after the dialog returns OK.
Option Explicit On

Imports VoipDataAccess.DataItems

Namespace Contacts
Friend Class frmContactSelect

    '************************************************************************************************************************
    '* Private constants
    '************************************************************************************************************************
#Region "Private Constant Members"

    '----------------------------------------------------------------------------------------------------
    '-   Image Access Constants
    '----------------------------------------------------------------------------------------------------
    Private Const CONTACT_ICON As Integer = 0
    ''' <summary>
    ''' These indexes must match the order in which BuildImageList adds images: the contact picture
    ''' at 0, the green plus at 1 and the pencil at 2.
    ''' </summary>
    Private Const NEW_ICON As Integer = 1
    Private Const MODIFIED_ICON As Integer = 2

#End Region

    '************************************************************************************************************************
    '* Private data members
    '************************************************************************************************************************
#Region "Private Data Members"

    ''' <summary>
    ''' Records the current scale factor in ScaleControl and decides whether the large or the small
    ''' image sets are used.
    ''' </summary>
    Private m_Scaler As New GuiScaler
    ''' <summary>
    ''' Set during Load so that the CheckedChanged events raised when Load ticks the filter boxes do
    ''' not call RefreshList before the cache exists.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False
    ''' <summary>
    ''' Load sets the sort to the company column, and RefreshList re-applies the sort after every
    ''' filter pass.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter = Nothing
    ''' <summary>
    ''' Created in Load over lv1; RefreshList asks it whether a row is shown and adds or removes
    ''' rows by name.
    ''' </summary>
    Private m_ListTracker As clsListItemTracker = Nothing
    ''' <summary>
    ''' Holds every contact's row, keyed by contact key, whether or not the row is shown, so a row's
    ''' check state and tags survive being filtered out and back in.
    ''' </summary>
    Private m_CacheItems As Dictionary(Of String, CacheItem) = Nothing

#End Region

    '************************************************************************************************************************
    '* Private data types
    '************************************************************************************************************************
#Region "Private Data Types"

    ''' <summary>
    ''' Pairs a prebuilt row with its contact so RefreshList can test the type flags without reading
    ''' the address book again.
    ''' </summary>
    Private Class CacheItem

        '----------------------------------------------------------------------------------------------------
        '-   Public access members
        '----------------------------------------------------------------------------------------------------
        Public Property ListItem() As ListViewItem = Nothing
        Public Property ContactItem() As dbContactAddress = Nothing

    End Class

#End Region

    '************************************************************************************************************************
    '* Public Enumerations
    '************************************************************************************************************************
#Region "Public Enumerations"

    ''' <summary>
    ''' Sets the OK button text, the messages and the legend visibility in SetupForType; only
    ''' MergeFile makes BuildCacheItems assign new and modified icons.
    ''' </summary>
    Public Enum SelectionTypes
        None = 0
        LoadFile = 1
        MergeFile = 2
        SaveFile = 3
    End Enum

#End Region

    '************************************************************************************************************************
    '* Public interface
    '************************************************************************************************************************
#Region "Public Interface"

    ''' <summary>
    ''' Must be set before the form loads; if it is Nothing, BuildCacheItems reports a failure and
    ''' GetResultBook returns Nothing.
    ''' </summary>
    Public Property SourceBook() As BaseAddressBook = Nothing
    ''' <summary>
    ''' Cleared at the end of Load and set only by cmdOK_Click, so after a cancel it stays Nothing.
    ''' </summary>
    Public Property ResultBook() As BaseAddressBook = Nothing
    ''' <summary>
    ''' Keys that already exist in the merge target; read only when SelectionType is MergeFile.
    ''' </summary>
    Public Property ExistingContacts() As HashSet(Of String) = Nothing
    Public Property SelectionType() As SelectionTypes = SelectionTypes.None

#End Region

    '************************************************************************************************************************
    '* Private form event handlers
    '************************************************************************************************************************
#Region "Private Form Event Handlers"

    '--------------------------------------------------------------------------------
    '-   [Protected Sub]  ScaleControl()
    '--------------------------------------------------------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)

        ' Base scaling runs first, then the factor is recorded so the image list and button images
        ' are rebuilt at the new size, and the list columns are scaled by the same factor.
        Try

            '   Perform the control scaling
            MyBase.ScaleControl(factor, specified)

            '   Update the current scale factor
            m_Scaler.AdjustCurrentFactor(factor)

            '   Re-initialize scaling related objects
            SetupButtonImages()
            ' The result is not checked here; when building fails, SmallImageList is left as
            ' Nothing.
            BuildImageList()

            '   Scale the list-views columns
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception

            ' Errors are only traced, so the form carries on with whatever scaling had already
            ' been applied.
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  frmContactSelect_Load()
    '--------------------------------------------------------------------------------
    Private Sub frmContactSelect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Every setup step runs even if an earlier one fails; Valid collects the failures so that
        ' one warning is shown at the end.
        Dim Valid As Boolean

        Try

            '   Initialize the return code to a success
            Valid = True

            '   Prevent any action during the population
            m_IgnoreClicks = True
            ' The wait cursor stays on until the Finally block, even if a step throws.
            Me.Cursor = Cursors.WaitCursor

            '   Set the Window ICon
            Me.Icon = My.Resources.ContactIcon

            '   Create the supporting classes
            m_ListTracker = New clsListItemTracker(lv1)
            ' A new sorter with its column set to the company column gives the first sort order
            ' that RefreshList applies.
            m_ListSorter = New clsListViewSorter()

            '   Setup the sorting criteria
            m_ListSorter.ColumnForSort = chCompany.Index

            '   Set the filter criteria ans they are equivalent to All Items
            chkContractor.Checked = True
            ' With all three boxes ticked, every contact that has any type is shown, and so is
            ' every contact with no type.
            chkCustomer.Checked = True
            chkSupport.Checked = True

            '   Make sure the image lists are built
            If lv1.SmallImageList Is Nothing Then
                ' The list is built here only if no scaling pass has already assigned one.
                If Not BuildImageList() Then
                    Valid = False
                End If
            End If

            '   Set the screen properties for the selection type
            If Not SetupForType() Then
                ' SetupForType only changes labels and buttons, so a failure here does not stop
                ' the list from being filled.
                Valid = False
            End If

            '   Initialize the selection list
            If Not BuildCacheItems() Then
                ' The cache must exist before RefreshList runs, because RefreshList returns False
                ' when m_CacheItems is Nothing.
                Valid = False
            End If

            '   Initialize the displayed items
            If Not RefreshList(ContactSupport.ContactTypes.None) Then
                ' Passing None means no filter was just switched on, so no row already shown is
                ' forced back to checked; rows added on this first pass are checked anyway.
                Valid = False
            End If

        Catch ex As Exception

            Valid = False
            Trace.WriteLine(ex.ToString)

        Finally

            ' Clearing the result here means a result left over from an earlier showing of the
            ' form cannot be returned if the user cancels.
            ResultBook = Nothing
            Me.Cursor = Cursors.Default
            ' Checkbox handling is switched back on only after the list is filled, so later box
            ' changes go through RefreshList.
            m_IgnoreClicks = False

            If Not Valid Then
                ' The form stays open after this warning and shows whatever rows were built.
                MsgBox("Warning : Errors occurred while building the selection list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Selection List Error")
            End If

        End Try

    End Sub


#End Region

    '************************************************************************************************************************
    '* Private window event handlers
    '************************************************************************************************************************
#Region "Private Control Event Handlers"

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  chkContractor_CheckedChanged()
    '--------------------------------------------------------------------------------
    Private Sub chkContractor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkContractor.CheckedChanged

        ' Ticking the box passes Contractor, which re-checks unchecked contractor rows that are
        ' still shown; unticking passes None, which only removes rows that no longer match any
        ' ticked filter.
        Dim SelType As ContactSupport.ContactTypes

        Try

            '   If processing is required
            If Not m_IgnoreClicks Then

                '   Refresh the selection list
                SelType = CType(IIf(chkContractor.Checked, ContactSupport.ContactTypes.Contractor, ContactSupport.ContactTypes.None), ContactSupport.ContactTypes)
                RefreshList(SelType)

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  chkCustomer_CheckedChanged()
    '--------------------------------------------------------------------------------
    Private Sub chkCustomer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCustomer.CheckedChanged

        ' Works like the contractor handler: ticking re-checks shown customer rows, unticking only
        ' filters rows out.
        Dim SelType As ContactSupport.ContactTypes

        Try

            '   If processing is required
            If Not m_IgnoreClicks Then

                '   Refresh the selection list
                SelType = CType(IIf(chkCustomer.Checked, ContactSupport.ContactTypes.Customer, ContactSupport.ContactTypes.None), ContactSupport.ContactTypes)
                RefreshList(SelType)

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  chkSupport_CheckedChanged()
    '--------------------------------------------------------------------------------
    Private Sub chkSupport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSupport.CheckedChanged

        ' Works like the contractor handler: ticking re-checks shown support rows, unticking only
        ' filters rows out.
        Dim SelType As ContactSupport.ContactTypes

        Try

            '   If processing is required
            If Not m_IgnoreClicks Then

                '   Refresh the selection list
                SelType = CType(IIf(chkSupport.Checked, ContactSupport.ContactTypes.Support, ContactSupport.ContactTypes.None), ContactSupport.ContactTypes)
                RefreshList(SelType)

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  cmdAll_Click()
    '--------------------------------------------------------------------------------
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click

        ' Only rows currently in lv1 are checked; cached rows hidden by the filters keep their
        ' state. Nothing is done when every row is already checked.
        Dim Item As ListViewItem

        Try

            If lv1.CheckedItems.Count <> lv1.Items.Count Then
                Try
                    ' EndUpdate sits in the Finally block so that drawing resumes even if the loop
                    ' throws.
                    lv1.BeginUpdate()
                    For Each Item In lv1.Items
                        If Not Item.Checked Then
                            Item.Checked = True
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

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  cmdNone_Click()
    '--------------------------------------------------------------------------------
    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click

        ' Unchecks every row in the view and skips the work when nothing is checked; hidden cached
        ' rows are untouched.
        Dim Item As ListViewItem

        Try

            If lv1.CheckedItems.Count > 0 Then
                Try
                    lv1.BeginUpdate()
                    For Each Item In lv1.Items
                        If Item.Checked Then
                            Item.Checked = False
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

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  cmdCancel_Click()
    '--------------------------------------------------------------------------------
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try

            ' Assigning DialogResult closes the modal form, and ResultBook stays Nothing.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  cmdOK_Click()
    '--------------------------------------------------------------------------------
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' DetailsShown is set by GetResultBook when it has already told the user that nothing was
        ' selected.
        Dim clone As BaseAddressBook
        Dim DetailsShown As Boolean

        Try

            '   Get the result book for the selected items
            clone = GetResultBook(DetailsShown)
            ' A clone is returned only when pruning fully succeeded; storing it and setting OK
            ' closes the dialog.
            If clone IsNot Nothing Then

                ResultBook = clone
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

            ElseIf Not DetailsShown Then

                ' Shown only when GetResultBook has not shown its own message; in both cases the
                ' dialog stays open so the user can try again.
                MsgBox("Errors occurred and the entries could not be properly selected.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Selection Error")

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Sub]  lv1_ColumnClick()
    '--------------------------------------------------------------------------------
    Private Sub lv1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick

        Try

            ' Only columns from 0 through the support column can be sorted; clicks on any later
            ' column are ignored.
            If e.Column >= 0 And e.Column <= chSupport.Index Then

                Select Case e.Column

                    Case chContractor.Index, chCustomer.Index, chSupport.Index, chIcon.Index

                        ' The type and icon columns pass extra arguments to the sorter, while the
                        ' text columns use its default options.
                        m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)

                    Case Else

                        m_ListSorter.SortOnColumnClick(lv1, e.Column)

                End Select

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

    '************************************************************************************************************************
    '* Private functions
    '************************************************************************************************************************
#Region "Private Functions"

    '--------------------------------------------------------------------------------
    '-   [Private Function] BuildCacheItems()
    '--------------------------------------------------------------------------------
    Private Function BuildCacheItems() As Boolean

        ' Builds one row per non-null contact in SourceBook and returns False on a missing book, a
        ' null contact list, a duplicate key or an exception. Contacts after a failure are still
        ' processed, so a partial cache can still be shown.
        Dim Item As CacheItem
        Dim ListItem As ListViewItem
        Dim ContactItem As dbContactAddress
        Dim DefaultItem As DefaultContacts
        Dim CurrItem As String
        Dim CurrKey As String
        Dim TypeStr As String = ""
        Dim DefStr As String = ""
        ' Holds the icon index as a string, for example "2" for a modified entry; it is converted
        ' back with CInt for the row's image and stored as text in the icon cell's tag.
        Dim ImageIndex As String
        Dim ContactList As Dictionary(Of String, dbContactAddress) = Nothing

        Try

            '   Initialize the function status to a success
            BuildCacheItems = True

            '   Initialize the list
            m_CacheItems = New Dictionary(Of String, CacheItem)

            '   Make sure the list is valid
            If SourceBook Is Nothing Then
                ' m_CacheItems is already a new empty dictionary at this point, so RefreshList
                ' finds an empty cache and shows no rows instead of failing again.
                BuildCacheItems = False

            Else

                '   Get the items that should be displayed
                ContactList = SourceBook.GetContacts
                ' The book's defaults are passed to GetListTypeStrings to produce the tag text for
                ' each type cell.
                DefaultItem = SourceBook.GetDefaults

                '   Make sure the item set points to a valid object
                If ContactList Is Nothing Then
                    BuildCacheItems = False

                    '   Process the items in the list
                ElseIf ContactList.Count > 0 Then

                    ' An empty contact list leaves the cache empty and the result True.
                    For Each CurrKey In ContactList.Keys

                        '   Get the current address entry
                        ContactItem = ContactList(CurrKey)
                        ' Null contacts are skipped without marking a failure.
                        If ContactItem IsNot Nothing Then

                            '   Make sure the name is unique
                            If m_CacheItems.ContainsKey(CurrKey) Then

                                '   Duplicate contact entry found.
                                BuildCacheItems = False

                            Else

                                '   Build the list item
                                ListItem = New ListViewItem("")
                                ' Every row starts checked, so by default every contact is
                                ' selected.
                                ListItem.Checked = True
                                ' The key becomes the row name; GetResultBook reads it back to
                                ' decide which contacts to keep, and the tracker looks rows up by
                                ' it.
                                ListItem.Name = CurrKey
                                ListItem.UseItemStyleForSubItems = False
                                ' The row text is blank for the icon column, and sub-items are
                                ' appended in column order so that SubItems at chContractor.Index,
                                ' chCustomer.Index and chSupport.Index refer to the cells just
                                ' added; reordering the designer columns would break this.
                                ListItem.SubItems.Add(ContactItem.Description)
                                ListItem.SubItems.Add(ContactItem.City)
                                ListItem.SubItems.Add(ContactItem.State)

                                '   Add the contractor status
                                ContactSupport.GetListTypeStrings(ContactItem, ContactSupport.ContactTypes.Contractor, DefaultItem, TypeStr, DefStr)
                                ' Each type column gets its display text and tag text from
                                ' GetListTypeStrings, which is called with that type and the book
                                ' defaults.
                                ListItem.SubItems.Add(TypeStr)
                                ListItem.SubItems(chContractor.Index).Tag = DefStr

                                '   Add the customer status
                                ContactSupport.GetListTypeStrings(ContactItem, ContactSupport.ContactTypes.Customer, DefaultItem, TypeStr, DefStr)
                                ListItem.SubItems.Add(TypeStr)
                                ListItem.SubItems(chCustomer.Index).Tag = DefStr

                                '   Add the support engineer status
                                ContactSupport.GetListTypeStrings(ContactItem, ContactSupport.ContactTypes.Support, DefaultItem, TypeStr, DefStr)
                                ListItem.SubItems.Add(TypeStr)
                                ListItem.SubItems(chSupport.Index).Tag = DefStr

                                '   Add the list item icon
                                ImageIndex = CONTACT_ICON
                                ' For example, in merge mode a key already in ExistingContacts
                                ' gets MODIFIED_ICON (2) and any other key gets NEW_ICON (1); in
                                ' all other modes, or when ExistingContacts is Nothing, every row
                                ' keeps CONTACT_ICON (0).
                                If (SelectionType = SelectionTypes.MergeFile) AndAlso (ExistingContacts IsNot Nothing) Then

                                    '   Set the icon to the values of being a new entry
                                    If ExistingContacts.Contains(CurrKey) Then
                                        ImageIndex = MODIFIED_ICON
                                    Else
                                        ImageIndex = NEW_ICON
                                    End If

                                End If
                                ListItem.ImageIndex = CInt(ImageIndex)
                                ' The icon cell's tag holds the same index as text, for example
                                ' "1" for a new entry.
                                ListItem.SubItems(chIcon.Index).Tag = ImageIndex

                                '   Cache object
                                Item = New CacheItem
                                Item.ListItem = ListItem
                                Item.ContactItem = ContactItem

                                '   Add the Item to the cache
                                m_CacheItems.Add(CurrKey, Item)

                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

            BuildCacheItems = False

        Finally

            '   Display the cache size in the title
            If m_CacheItems IsNot Nothing Then
                ' The title shows the number of cached contacts, not the number shown, so 12
                ' cached contacts give "Select Entries - ( 12 Available )" even when filters hide
                ' some. It is set in Finally, so the count appears after a failure too.
                Me.Text = "Select Entries - ( " & CStr(m_CacheItems.Count) & " Available )"
            End If

        End Try

    End Function

    '--------------------------------------------------------------------------------
    '-   [Private Function] BuildImageList()
    '--------------------------------------------------------------------------------
    Private Function BuildImageList() As Boolean

        ' Builds a base list at 32 or 16 pixels, then a copy scaled by the scaler's current
        ' factor. The copy is assigned to the list view in Finally, so after a failure the view
        ' gets Nothing.
        Dim List As ImageList = Nothing
        Dim ScaledList As ImageList = Nothing

        Try

            BuildImageList = True

            List = New ImageList()
            List.ColorDepth = ColorDepth.Depth32Bit
            List.TransparentColor = Color.Transparent

            ' The scaler decides which base image set and size are used; the scaling step then
            ' adjusts for the exact factor.
            If m_Scaler.UseLargeImages Then

                '   Build the list for large images.
                List.ImageSize = New Size(32, 32)
                ' The order of these Add calls must match CONTACT_ICON, NEW_ICON and
                ' MODIFIED_ICON; the small set below uses the same order.
                List.Images.Add(My.Resources.ContactLarge)
                List.Images.Add(My.Resources.GreenPlusLarge)
                List.Images.Add(My.Resources.PencilLarge)

            Else

                '   Build the list for small images.
                List.ImageSize = New Size(16, 16)
                List.Images.Add(My.Resources.ContactSmall)
                List.Images.Add(My.Resources.GreenPlusSmall)
                List.Images.Add(My.Resources.PencilSmall)

            End If

            '   Create the ImageList scaled to the current size.
            ScaledList = m_Scaler.ScaleImageListByCurrent(List, True, True)

        Catch ex As Exception

            BuildImageList = False
            Trace.WriteLine(ex.ToString)

        Finally

            ' If an exception occurred before the scaled list was made, ScaledList is still
            ' Nothing and the view loses its image list.
            lv1.SmallImageList = ScaledList

        End Try

    End Function

    '--------------------------------------------------------------------------------
    '-   [Private Function] GetResultBook()
    '--------------------------------------------------------------------------------
    Private Function GetResultBook(ByRef MsgShown As Boolean) As BaseAddressBook

        ' Collects the names of the checked rows in lv1, clones SourceBook and removes every
        ' contact whose key was not collected. It returns the clone only if every removal
        ' succeeded, so the caller never receives a partly pruned book. MsgShown tells the caller
        ' that the user has already been told about an empty selection.
        Dim Item As ListViewItem
        Dim CurrKey As String
        Dim Valid As Boolean
        Dim Success As Boolean
        Dim ContactList As Dictionary(Of String, dbContactAddress) = Nothing
        Dim Enumerator As Dictionary(Of String, dbContactAddress).Enumerator
        Dim clone As BaseAddressBook
        Dim keys As HashSet(Of String)

        Try

            Valid = False
            MsgShown = False
            clone = Nothing

            '   Make sure an item is selected
            If SourceBook IsNot Nothing Then

                '   Build the selection list
                keys = New HashSet(Of String)
                ' Only rows currently in lv1.Items are read, so a contact whose row is not in the
                ' view cannot be kept even if its cached row is checked.
                For Each Item In lv1.Items
                    If Item.Checked Then
                        keys.Add(CStr(Item.Name))
                    End If
                Next

                '   Make sure an entry is selected
                If keys.Count = 0 Then

                    ' lblMessage holds the mode-specific prompt set by SetupForType, so the
                    ' empty-selection warning repeats the instruction.
                    MsgShown = True
                    MsgBox(lblMessage.Text, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Select Entries")

                Else

                    '   Build a clone of the address book.
                    clone = SourceBook.CloneToBase()

                    '   Make sure the clone was built
                    If clone IsNot Nothing Then
                        ContactList = clone.GetContacts()

                        '   If the book has items
                        If ContactList IsNot Nothing Then

                            Success = True
                            Enumerator = ContactList.GetEnumerator()
                            ' The loop stops after the first removal that reports failure, and
                            ' Valid then stays False.
                            While Success And Enumerator.MoveNext()
                                CurrKey = Enumerator.Current.Key
                                ' For example, a clone holding A, B and C with A and C checked has
                                ' only B removed.
                                If Not keys.Contains(CurrKey) Then
                                    If Not clone.RemoveContact(CurrKey) Then
                                        Success = False
                                    End If
                                End If
                            End While

                            '   If everything processed perfectly
                            If Success Then
                                Valid = True
                            End If

                        End If

                    End If

                End If

            End If

            '   Return the clone only if everything was processed
            If Valid Then
                ' A Nothing result with MsgShown False makes cmdOK_Click show its generic error.
                GetResultBook = clone
            Else
                GetResultBook = Nothing
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

            ' On an exception, MsgShown keeps whatever value it had, so an error after the
            ' empty-selection message does not cause a second message.
            GetResultBook = Nothing

        End Try

    End Function

    '--------------------------------------------------------------------------------
    '-   [Private Function] RefreshList()
    '--------------------------------------------------------------------------------
    Private Function RefreshList(NewType As ContactSupport.ContactTypes) As Boolean

        ' Walks every cached row and keeps it shown when a ticked filter matches one of the
        ' contact's types, or when the contact has no type at all. Rows that do not match go to
        ' the tracker's RemoveItem. Rows not yet tracked are checked and added, and tracked rows
        ' are re-checked only when NewType names a type the contact has. Failures set the result
        ' to False but the loop continues.
        Dim Item As CacheItem
        Dim Include As Boolean
        Dim ContactItem As dbContactAddress
        Dim ListItem As ListViewItem
        Dim ShowContractor As Boolean
        Dim ShowCustomer As Boolean
        Dim ShowSupport As Boolean

        Try

            '   Initialize the function success
            RefreshList = True

            '   Start updating the list
            Me.Cursor = Cursors.WaitCursor
            ' The sorter is detached and selections are cleared while rows change; SortListView
            ' re-applies the sort at the end, and EndUpdate in Finally resumes drawing.
            lv1.BeginUpdate()

            '   Remove any existing selections
            lv1.SelectedItems.Clear()

            '   Remove any existing sort
            lv1.ListViewItemSorter = Nothing

            '   Cache off the current filter options
            ShowContractor = chkContractor.Checked
            ShowCustomer = chkCustomer.Checked
            ' The box states are read once here, so every row in this pass is tested against the
            ' same filter.
            ShowSupport = chkSupport.Checked

            '   Make sure the list isn't empty
            If m_CacheItems Is Nothing Then
                '   This is an error
                RefreshList = False

            ElseIf m_CacheItems.Count > 0 Then

                For Each Item In m_CacheItems.Values

                    '   Skip all filtered items
                    Include = False

                    '   Get the items needed to determine if the item is included
                    ContactItem = Item.ContactItem
                    ListItem = Item.ListItem

                    '   Make sure neither of the items are null
                    If (ListItem Is Nothing) Or (ContactItem Is Nothing) Then

                        '   Null entry. Must be silient for now but this should probably
                        '   be noted somewhere.                        
                        RefreshList = False

                    Else

                        '   Determine if the they this contact entry should be present in the list
                        If (ShowContractor And ContactItem.Contractor) Then
                            ' For example, with only the Customer box ticked, a contact that is
                            ' both customer and support is shown, while a support-only contact is
                            ' removed.
                            Include = True
                        ElseIf (ShowCustomer And ContactItem.Customer) Then
                            Include = True
                        ElseIf (ShowSupport And ContactItem.Support) Then
                            Include = True
                        ElseIf Not ContactItem.TypeIsSet Then
                            ' A contact with no type set is always shown, even when all three
                            ' boxes are cleared.
                            Include = True
                        Else
                            Include = False
                        End If

                        ' A row that leaves the view and later comes back is checked again below,
                        ' so the user's unchecking lasts only while the row stays shown.
                        If Not Include Then

                            '   Make sure the item isn't in the view list
                            m_ListTracker.RemoveItem(ListItem)

                        ElseIf m_ListTracker.ContainsItem(ListItem.Name) Then

                            '   Already in the list.  Make sure the check state contains
                            '   set as appropriate
                            If (Not ListItem.Checked) AndAlso (NewType <> ContactSupport.ContactTypes.None) AndAlso ContactSupport.IsContactType(ContactItem, NewType) Then
                                ' For example, an unchecked row kept visible by its customer type
                                ' becomes checked again when the Contractor box is ticked and the
                                ' contact is also a contractor.
                                ListItem.Checked = True
                            End If

                        Else

                            '   Make sure the item is checked
                            ListItem.Checked = True

                            '   Add the item to be viewed
                            If Not m_ListTracker.AddItem(ListItem) Then
                                ' A failed add marks the refresh as failed, but the remaining rows
                                ' are still processed.
                                RefreshList = False
                            End If

                        End If
                    End If
                Next

            End If

            '   Resize the empty column
            chEmpty.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

            '   Sort the view list
            m_ListSorter.SortListView(lv1)

        Catch ex As Exception

            RefreshList = False
            Trace.WriteLine(ex.ToString)

        Finally

            '   Refresh the list view
            lv1.EndUpdate()
            ' The All and None buttons are enabled only while the view has at least one row.
            cmdAll.Enabled = (lv1.Items.Count > 0)
            cmdNone.Enabled = cmdAll.Enabled
            Me.Cursor = Cursors.Default

        End Try

    End Function

    '--------------------------------------------------------------------------------
    '-   [Private Sub] SetupButtonImages()
    '--------------------------------------------------------------------------------
    Private Sub SetupButtonImages()

        ' Picks legend pictures matching the current image size; it runs on every scaling pass so
        ' the legend follows the list icons.
        Try

            If m_Scaler.UseLargeImages Then
                pbNewEntry.Image = My.Resources.GreenPlusLarge
                pbModifiedEntry.Image = My.Resources.PencilLarge
            Else
                pbNewEntry.Image = My.Resources.GreenPlusSmall
                pbModifiedEntry.Image = My.Resources.PencilSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '--------------------------------------------------------------------------------
    '-   [Private Function]  SetupForType()
    '--------------------------------------------------------------------------------
    Private Function SetupForType() As Boolean

        ' Sets the button text, prompt and warning for SelectionType, lays out the labels
        ' depending on whether a warning exists, and shows the icon legend only for merging.
        Dim ShowIcons As Boolean

        Try

            '   Initialize the return code
            ShowIcons = False

            '   Set the colors for the labels
            lblMessage.ForeColor = modVIPTool.WORK_COLOR
            ' The colours come from modVIPTool, so the prompt and the warning match the rest of
            ' the tool.
            lblWarning.ForeColor = modVIPTool.FAIL_COLOR

            '   Set the message strings depending on the requested operation.
            Select Case SelectionType

                '   Selecting contacts when loading.
                Case SelectionTypes.LoadFile

                    cmdOK.Text = "Load"
                    lblMessage.Text = "Please select the entries from the file that should be loaded."
                    lblWarning.Text = "WARNING : All existing entries will be removed."

                    '   Selecting contacts when merging.
                Case SelectionTypes.MergeFile
                    ' Only merge mode shows the legend, because only merge mode assigns new and
                    ' modified icons in BuildCacheItems.
                    ShowIcons = True
                    cmdOK.Text = "Merge"
                    lblMessage.Text = "Please select the entries from the file that should be merged."
                    lblWarning.Text = "WARNING : Existing entries may be modified."

                    '   Selecting contacts when saving
                Case SelectionTypes.SaveFile

                    cmdOK.Text = "Save"
                    lblMessage.Text = "Please select the entries from the Address Book that should be saved."
                    lblWarning.Text = ""

                ' For None, the OK button keeps its designer text and no warning is shown.
                Case Else

                    lblMessage.Text = "Please select the entries that should be included."
                    lblWarning.Text = ""

            End Select

            '   Adjust control sizes based on warning
            If lblWarning.Text.Length = 0 Then

                ' With no warning, the prompt fills the area and is centred; otherwise the prompt
                ' docks to the top and the warning to the bottom so the two read as one centred
                ' block.
                lblWarning.Visible = False
                lblMessage.Dock = DockStyle.Fill
                lblMessage.TextAlign = ContentAlignment.MiddleCenter

            Else

                lblWarning.Visible = True
                lblMessage.Dock = DockStyle.Top
                lblMessage.TextAlign = ContentAlignment.BottomCenter
                lblWarning.Dock = DockStyle.Bottom
                lblWarning.TextAlign = ContentAlignment.TopCenter

            End If

            '   Set the properties based on the requested operation.
            lblNewEntry.Visible = ShowIcons
            ' The legend labels and pictures are shown or hidden together.
            lblModifiedEntry.Visible = ShowIcons
            pbNewEntry.Visible = ShowIcons
            pbModifiedEntry.Visible = ShowIcons

            '   Set the function status
            SetupForType = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            ' A failure here only makes Load show its general warning, because Load still carries
            ' on with the later steps.
            SetupForType = False

        End Try

    End Function


#End Region

End Class
End Namespace
