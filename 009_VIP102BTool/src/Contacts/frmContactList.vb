' Shows the working address book held by a ManagedAddressBook in a filterable, sortable ListView,
' and lets the user add, edit, delete, load, merge, save and pick contacts. Before showing the
' form, the caller sets ManagedAB and ContactType, and optionally InitialItemID. Load presets the
' type checkboxes from ContactType and calls PerformLoadList, which rebuilds every row and records
' in m_LastLoadResult whether that worked. Add, edit and delete change a single row in place when
' that flag is True and fall back to a full reload otherwise; load, merge, new and defaults always
' reload. SetupForState runs after each change to enable buttons, show a status message and put
' the entry count in the title, and cmdSelect or cmdClose end the dialog with OK or Cancel.
Imports VoipDataAccess.DataItems
Imports System.Windows.Forms
Imports VoipDeviceInfo.ContactSupport
Imports System.Drawing
Imports Nortavio.Common
Imports System.IO
Imports VoipSearch

Namespace Contacts
Friend Class frmContactList

    ''' <summary>
    ''' Used by both the open and save dialogs, so each only offers .xml files.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER As String = "Voip Address Book (*.xml)|*.xml"

    ''' <summary>
    ''' List height captured in Load before any status message is shown. SetupForMessage always
    ''' shrinks from this base, so showing a message twice does not shrink the list twice.
    ''' </summary>
    Private m_OrigListHeight As Integer = 0
    ''' <summary>
    ''' True while Load presets the checkboxes, so the CheckedChanged handler does not reload the
    ''' list once for each box it changes. Load's Finally clears it.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False
    ''' <summary>
    ''' Set in PerformLoadList's Finally. When True, the rows are taken to match the book, so add,
    ''' edit and delete update one row in place. When False, they rebuild the whole list, and
    ''' SetupForState shows a warning.
    ''' </summary>
    Private m_LastLoadResult As Boolean = False
    ''' <summary>
    ''' Nothing until the caller assigns ManagedAB. While it is Nothing, SetupForState disables
    ''' every command and PerformLoadList reports failure.
    ''' </summary>
    Private m_ManagedAB As ManagedAddressBook = Nothing
    ''' <summary>
    ''' Created in Load with the company column as the first sort key. PerformLoadList and the
    ''' column header clicks call it without a null check, so it must exist before either runs.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter = Nothing
    Private m_Scaler As New GuiScaler
    ''' <summary>
    ''' Contact to select on a full reload when the previously selected row is not in the new list.
    ''' Empty means none.
    ''' </summary>
    Public Property InitialItemID As String = ""
    ''' <summary>
    ''' Decides which type checkboxes start checked, whether the Select button is shown and which
    ''' default contact is preselected. None checks all types and hides Select.
    ''' </summary>
    Public Property ContactType As ContactTypes = ContactTypes.None
    ''' <summary>
    ''' Result for the caller. Only cmdSelect sets it, just before closing with OK; Load and
    ''' cmdClose clear it.
    ''' </summary>
    Public Property SelectedItem As dbContactAddress = Nothing


    ' =========================================================
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try

            ' The base scaling runs first, then m_Scaler takes the new factor so that
            ' SetupButtonImages chooses large or small images from the updated value. The ListView
            ' columns are scaled separately by the same factor.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub frmContactList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Suppresses checkbox events while SetupForContactType changes the boxes. Otherwise
            ' each change would run its own PerformLoadList before the one below.
            m_IgnoreClicks = True
            m_LastLoadResult = False

            ' Taken before SetupForState can show a message and shrink the list.
            m_OrigListHeight = lv1.Height
            Me.Cursor = Cursors.WaitCursor

            Me.Icon = My.Resources.ContactIcon
            SelectedItem = Nothing

            m_ListSorter = New clsListViewSorter
            m_ListSorter.ColumnForSort = chCompany.Index

            ' The path label also feeds tsbLocate, which opens the folder containing this file.
            If m_ManagedAB IsNot Nothing Then
                lblPath.Text = m_ManagedAB.DataFile
            End If

            ' The checkboxes must be set before loading, because PerformLoadList reads them to
            ' filter rows.
            SetupForContactType()
            PerformLoadList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            m_IgnoreClicks = False
        End Try
    End Sub

    ' =========================================================
    Public Property ManagedAB() As ManagedAddressBook
        Get
            Return m_ManagedAB
        End Get
        Set(ByVal value As ManagedAddressBook)
            m_ManagedAB = value
        End Set
    End Property

    ' =========================================================
    Private Sub ViewCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkContractor.CheckedChanged, chkCustomer.CheckedChanged, chkSupport.CheckedChanged
        Try
            ' Ignored while Load presets the boxes. After that, each toggle rebuilds the list with
            ' the new filter.
            If m_IgnoreClicks Then Exit Sub
            PerformLoadList()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            ' Leaving through Close always clears SelectedItem, so the caller sees Cancel with no
            ' contact.
            SelectedItem = Nothing
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try

            AddNewEntry()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try

            DeleteSelectedEntry()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Try

            EditSelectedEntry()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try

            ' The defaults form works on the same book. On OK the list is rebuilt, because the
            ' type column text and the preselected row both depend on GetDefaults.
            Dim tmpForm As New frmContactDefaults
            tmpForm.ManagedAB = m_ManagedAB

            If tmpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                PerformLoadList()
            End If

            tmpForm.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoad.Click
        Dim MsgStr As String
        Dim LoadResult As Boolean = True
        Dim LoadAttempted As Boolean = False
        Dim FileName As String = ""

        Try
            ' ErrorOnEmpty is True, so a cancelled dialog, an unreadable file or an empty file
            ' returns Nothing and nothing more happens here. SelectAndReadAddressBook has already
            ' shown any message.
            Dim LoadBook As BaseAddressBook = SelectAndReadAddressBook(True, FileName)

            If LoadBook IsNot Nothing Then

                If LoadBook.NumContacts = 0 Then
                    LoadAttempted = True
                Else

                    ' The user chooses which entries from the file to take, and only the dialog's
                    ' ResultBook is merged. Cancelling leaves LoadAttempted False, so no error
                    ' follows.
                    Dim tmpForm As New frmContactSelect

                    tmpForm.SelectionType = frmContactSelect.SelectionTypes.LoadFile
                    tmpForm.SourceBook = LoadBook

                    If tmpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                        LoadAttempted = True
                        LoadBook = tmpForm.ResultBook
                    End If

                    tmpForm.Dispose()
                    tmpForm = Nothing

                End If

                If LoadAttempted Then
                    Me.Cursor = Cursors.WaitCursor

                    ' Load passes True as Merge's second argument, where cmdMerge passes False;
                    ' the chosen file name goes along too. A False return leaves the list
                    ' untouched and triggers the message in Finally.
                    If m_ManagedAB.Merge(LoadBook, True, FileName) Then
                        PerformLoadList()
                    Else
                        LoadResult = False
                    End If

                End If

            End If

        Catch ex As Exception
            LoadResult = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            ' The error appears only after the user has confirmed a load and it failed or threw. A
            ' cancelled selection, or a file rejected while reading, stays silent here.
            If LoadAttempted And (Not LoadResult) Then
                MsgStr = "The selected file could not be loaded at this time."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Load Error")
            End If

        End Try

    End Sub

    ' =========================================================
    Private Sub cmdMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMerge.Click
        Dim MsgStr As String
        Dim Result As Boolean = True
        Dim FileName As String = ""
        Dim tmpEnum As Dictionary(Of String, dbContactAddress).Enumerator
        Dim tmpContact As dbContactAddress
        Dim MergeContact As dbContactAddress
        Dim ContactID As String
        Dim SourceContacts As Dictionary(Of String, dbContactAddress) = Nothing
        ' Collects every incoming ID that already exists in the working book, including those
        ' later dropped as older. It is handed to the selection dialog.
        Dim ExistingContacts As HashSet(Of String) = Nothing

        Try

            Result = True
            ' As in cmdLoad, Nothing means cancelled or rejected, with any message already shown.
            Dim MergeBook As BaseAddressBook = SelectAndReadAddressBook(True, FileName)

            If MergeBook IsNot Nothing Then

                Me.Cursor = Cursors.WaitCursor
                ExistingContacts = New HashSet(Of String)

                ' Result is always True at this point, so only a non-empty book enters the
                ' comparison.
                If Result AndAlso MergeBook.NumContacts > 0 Then
                    SourceContacts = MergeBook.GetContacts

                    If SourceContacts Is Nothing Then
                        Result = False
                    ElseIf SourceContacts.Count = 0 Then
                        Result = False
                    Else
                        tmpEnum = SourceContacts.GetEnumerator

                        ' Stops at the first failure. Each incoming contact whose ID already
                        ' exists in the working book is checked against its stored copy.
                        Do While Result And tmpEnum.MoveNext
                            tmpContact = tmpEnum.Current.Value
                            ContactID = tmpContact.ContactID

                            If m_ManagedAB.Contains(ContactID) Then
                                ExistingContacts.Add(ContactID)
                                MergeContact = m_ManagedAB.GetContact(ContactID)

                                ' A contact that Contains reports but GetContact does not return
                                ' counts as a failure. If the stored copy's UtcLastModified is
                                ' equal to or later than the incoming one, the incoming entry is
                                ' removed from MergeBook, so only newer edits survive. Example:
                                ' both copies have the same timestamp, so the incoming one is
                                ' dropped; the incoming one is a second later, so it is kept as an
                                ' update.
                                If MergeContact Is Nothing Then
                                    Result = False
                                ElseIf MergeContact.UtcLastModified >= tmpContact.UtcLastModified Then
                                    ' The existing entry is more recent than the merge entry
                                    If Not (MergeBook.RemoveContact(ContactID)) Then
                                        Result = False
                                    End If
                                End If

                            End If
                        Loop
                    End If
                End If

                If Result Then

                    ' An empty MergeBook after filtering means every entry was already present and
                    ' at least as recent. That is reported as information, and Result stays True,
                    ' so no error message follows.
                    If MergeBook.NumContacts = 0 Then
                        ' No New Entries
                        Me.Cursor = Cursors.Default
                        MsgStr = "The selected file does not contain any new or modified entries."
                        MsgBox(MsgStr, MsgBoxStyle.Information, "Merge Not Required")
                    Else

                        Dim tmpForm As New frmContactSelect

                        tmpForm.SelectionType = frmContactSelect.SelectionTypes.MergeFile
                        tmpForm.SourceBook = MergeBook
                        ' Lets the dialog tell updates to existing entries apart from new ones.
                        tmpForm.ExistingContacts = ExistingContacts


                        If tmpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                            Me.Cursor = Cursors.WaitCursor
                            MergeBook = tmpForm.ResultBook

                            ' The second argument is False here, against True in cmdLoad.
                            If m_ManagedAB.Merge(MergeBook, False, FileName) Then
                                PerformLoadList()
                            Else
                                Result = False
                            End If

                        End If

                        tmpForm.Dispose()
                        tmpForm = Nothing

                    End If

                End If

            End If

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            ' Any failure shows the generic merge error, including a Nothing or empty dictionary
            ' from GetContacts. A cancelled file dialog returns Nothing with Result still True and
            ' shows nothing.
            If Not (Result) Then
                MsgStr = "The selected file could not be merged at this time."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Merge Error")
            End If

        End Try

    End Sub
    ' =========================================================
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        Dim MsgStr As String
        Dim Result As Boolean

        Try

            MsgStr = "Delete ALL entries and create a new address book?"
            ' DefaultButton2 makes No the default. Anything but an explicit Yes aborts before the
            ' book is touched.
            If MsgBox(MsgStr, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete All Entries") <> MsgBoxResult.Yes Then Exit Sub

            Result = m_ManagedAB.CreateNewAddressBook()
            ' Reloaded even when creation failed, so the list and buttons reflect whatever state
            ' the book was left in.
            PerformLoadList()

            If Not (Result) Then
                MsgStr = "A new address book could not be created at this time."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ' =========================================================
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Try

            PerformLoadList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim MsgStr As String
        Dim Result As Boolean
        Dim FileName As String
        Dim ErrorDisplayed As Boolean

        Try
            Result = False
            ErrorDisplayed = False

            ' An empty book is refused up front with its own message. ErrorDisplayed then keeps
            ' the generic message in Finally from also appearing.
            If m_ManagedAB.NumContacts = 0 Then
                ErrorDisplayed = True
                MsgStr = "The current address book does not contain any entries to save."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Empty Address Book")
            Else
                Me.Cursor = Cursors.WaitCursor

                ' Saving works on the BaseAddressBook from CloneToBase, which the selection dialog
                ' can reduce to the entries the user picks. If CloneToBase returns Nothing, the
                ' generic error in Finally is shown.
                Dim SaveBook As BaseAddressBook = m_ManagedAB.CloneToBase

                If SaveBook IsNot Nothing Then
                    Dim tmpForm As New frmContactSelect

                    tmpForm.SelectionType = frmContactSelect.SelectionTypes.SaveFile
                    tmpForm.SourceBook = SaveBook

                    ' Cancelling the selection is treated as handled, so no error message follows.
                    If tmpForm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                        ErrorDisplayed = True
                    Else
                        SaveBook = tmpForm.ResultBook

                        If SaveBook IsNot Nothing Then
                            SFD1.ShowHelp = False
                            ' The first save dialog opens in the folder stored in the registry, or
                            ' the documents path if none is stored.
                            SFD1.InitialDirectory = modRegSettings.GetFilePathFromReg(REG_KEY_ADDRESS_BOOK_PATH, VoipShared.PATH_DOCS)

                            ' Repeats the save dialog until a write succeeds, or until the user
                            ' cancels or declines to retry. ErrorDisplayed doubles as the stop
                            ' flag.
                            Do While (Not Result) And (Not ErrorDisplayed)
                                ' Cleared on each pass so a rejected name is not offered again.
                                SFD1.FileName = ""
                                SFD1.Filter = FILE_DIALOG_FILTER

                                If SFD1.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                    ErrorDisplayed = True
                                Else
                                    Me.Cursor = Cursors.WaitCursor

                                    FileName = SFD1.FileName
                                    ' Later passes of the loop no longer force the registry
                                    ' folder.
                                    SFD1.InitialDirectory = ""

                                    ' Files the managed book reserves are refused, with wording
                                    ' that depends on whether the file already exists, and the
                                    ' loop shows the dialog again.
                                    If m_ManagedAB.IsReservedFile(FileName) Then
                                        Me.Cursor = Cursors.Default

                                        If System.IO.File.Exists(FileName) Then
                                            MsgStr = "The selected file is used by the tool and cannot be overwritten."
                                        Else
                                            MsgStr = "The selected file is reserved by the tool and cannot be used."
                                        End If

                                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid File")
                                    Else
                                        Result = SaveBook.WriteToFile(FileName, False, False)

                                        ' The folder is remembered only after a write succeeds.
                                        If Result Then
                                            modRegSettings.SaveFilePathToReg(REG_KEY_ADDRESS_BOOK_PATH, FileName)
                                        Else
                                            Me.Cursor = Cursors.Default
                                            MsgStr = "Save was unsuccessful.  Try again to a different file?"

                                            ' Declining a retry ends the loop with ErrorDisplayed
                                            ' set, so the generic message is not added on top of
                                            ' this one.
                                            If MsgBox(MsgStr, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Save Error") <> MsgBoxResult.Yes Then
                                                ErrorDisplayed = True
                                            End If

                                        End If

                                    End If

                                End If

                            Loop

                        End If

                    End If

                    tmpForm.Dispose()
                    tmpForm = Nothing

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            ' Shown only when nothing was saved and no earlier message or cancel explains why, for
            ' example after an exception or a Nothing ResultBook.
            If Not Result And Not ErrorDisplayed Then
                MsgStr = "The address book could not be saved at this time."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Save Error")
            End If

        End Try

    End Sub

    ' =========================================================
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click

        Dim MsgStr As String
        Dim MsgResult As MsgBoxResult

        Try

            ' Only the first selected row is used.
            Dim lvItem As ListViewItem = GetSelectedItem()

            If lvItem Is Nothing Then
                MsgStr = "Please select the entry that you want to use."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Entry Required")
            Else
                ' The row's Name holds the ContactID set in AddListItem.
                Dim ContactID As String = lvItem.Name
                Dim tmpItem As dbContactAddress = m_ManagedAB.GetContact(ContactID)

                If tmpItem Is Nothing Then
                    MsgStr = "The selected entry cannot be used at this time."
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Data Error")
                Else

                    ' A contact not marked for the requested type can still be picked after
                    ' confirmation; answering No leaves the form open.
                    If IsContactType(tmpItem, ContactType) Then
                        MsgResult = MsgBoxResult.Yes
                    Else
                        MsgStr = "The selected item is not designated as a " & GetContactDesc(ContactType) & " entry.  Continue to use this entry?"
                        MsgResult = MsgBox(MsgStr, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Confirm Selection")
                    End If

                    If MsgResult = MsgBoxResult.Yes Then
                        SelectedItem = tmpItem
                        ' Setting DialogResult on a modal form closes it, so the caller gets OK
                        ' with SelectedItem filled in.
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Exit Sub
                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub lv1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try

            ' Only columns from the first through the support column sort; a click on any column
            ' after it is ignored. The three type columns call SortOnColumnClick with two extra
            ' arguments, and the others use its shorter form.
            If e.Column >= 0 And e.Column <= chSupport.Index Then

                Select Case e.Column
                    Case chContractor.Index, chCustomer.Index, chSupport.Index
                        m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
                    Case Else
                        m_ListSorter.SortOnColumnClick(lv1, e.Column)
                End Select

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub lv1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lv1.DoubleClick
        Try

            ' Double-clicking a row edits it the same way as the Edit button.
            EditSelectedEntry()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Sub lv1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lv1.KeyDown
        Try

            ' The Delete key goes through the same confirmation as the Delete button.
            If e.KeyCode = Keys.Delete Then
                DeleteSelectedEntry()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ===========================================================
    Private Sub tsbLocate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLocate.Click
        Dim MsgStr As String
        Dim FolderName As String
        Dim SearchStr As String

        Try

            ' The path label set in Load is the only source. Empty or blank text does nothing.
            SearchStr = lblPath.Text

            If Not String.IsNullOrWhiteSpace(SearchStr) Then
                ' Only the folder is checked, and Explorer opens on it. The quotes keep a path
                ' with spaces as a single argument.
                FolderName = Path.GetDirectoryName(SearchStr)

                If Directory.Exists(FolderName) Then
                    Dim tmpProcess As New Process
                    tmpProcess.StartInfo.FileName = "explorer.exe"
                    tmpProcess.StartInfo.Arguments = """" & FolderName & """"
                    tmpProcess.Start()
                Else
                    MsgStr = "The address book file does not exist."
                    MsgBox(MsgStr, MsgBoxStyle.Information, "File Not Found")
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' GetDirectoryName can throw on a malformed path, which ends up here with a message
            ' for the user.
            MsgBox("Error : Unable to locate the address book file.", MsgBoxStyle.Exclamation, "File Error")
        End Try

    End Sub

    ' =========================================================
    Private Function AddListItem(ByVal Item As dbContactAddress, ByVal Defaults As DefaultContacts) As ListViewItem
        ' Builds one row, appends it to lv1 and returns it. It returns Nothing when Item is
        ' Nothing or a step throws, and in that case the row was not added. The sub-items must be
        ' added in the order company, city, state, contractor, customer, support, because the Tag
        ' lines here and RefreshListItem address them by column header Index.
        Dim lvItem As ListViewItem = Nothing
        Dim tmpStr As String = ""
        Dim tmpTag As String = ""

        Try
            If Item IsNot Nothing Then
                Dim ContactID As String = Item.ContactID
                lvItem = New ListViewItem(Item.Description)
                ' Name carries the ContactID. Edit, delete and select map a row back to its
                ' contact through it, and PerformLoadList uses it to restore the selection.
                lvItem.Name = ContactID
                ' Lets each sub-item keep its own style instead of the row's.
                lvItem.UseItemStyleForSubItems = False

                lvItem.SubItems.Add(Item.City)
                lvItem.SubItems.Add(Item.State)

                ' GetListTypeStrings fills, for each type column, the display text and a second
                ' string that is kept in that cell's Tag, both worked out from the contact and the
                ' book's defaults.
                GetListTypeStrings(Item, ContactTypes.Contractor, Defaults, tmpStr, tmpTag)
                lvItem.SubItems.Add(tmpStr)
                lvItem.SubItems(chContractor.Index).Tag = tmpTag

                GetListTypeStrings(Item, ContactTypes.Customer, Defaults, tmpStr, tmpTag)
                lvItem.SubItems.Add(tmpStr)
                lvItem.SubItems(chCustomer.Index).Tag = tmpTag

                GetListTypeStrings(Item, ContactTypes.Support, Defaults, tmpStr, tmpTag)
                lvItem.SubItems.Add(tmpStr)
                lvItem.SubItems(chSupport.Index).Tag = tmpTag

                lv1.Items.Add(lvItem)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            lvItem = Nothing
        End Try

        Return lvItem
    End Function

    ' =========================================================
    Private Sub AddNewEntry()
        Dim ItemAdded As Boolean
        Dim tmpDefaults As DefaultContacts
        Dim tmpForm As frmContactEntry
        Dim lvItem As ListViewItem = Nothing
        Dim NewItem As dbContactAddress = Nothing

        Try

            ' Passing Nothing here, where EditSelectedEntry passes the existing contact, marks
            ' this as a new entry. The created contact comes back through the same property.
            tmpForm = New frmContactEntry
            tmpForm.ContactItem = Nothing
            tmpForm.ManagedAB = m_ManagedAB
            tmpForm.ContactType = ContactType

            If tmpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                NewItem = tmpForm.ContactItem

                If NewItem IsNot Nothing Then

                    Try
                        ' ItemAdded is set True before the in-place insert and cleared only once
                        ' it succeeds. Any path that skips or fails the insert therefore reaches
                        ' PerformLoadList in the Finally.
                        ItemAdded = True

                        ' The in-place insert is used only when the last full load succeeded;
                        ' otherwise the rows may not match the book. The new row skips the
                        ' checkbox filter that PerformLoadList applies, so it stays visible until
                        ' the next reload.
                        If m_LastLoadResult Then
                            tmpDefaults = m_ManagedAB.GetDefaults

                            If tmpDefaults IsNot Nothing Then
                                lvItem = AddListItem(NewItem, tmpDefaults)

                                If lvItem IsNot Nothing Then
                                    ' SetupForState updates the buttons and count before the row
                                    ' is selected and the list is re-sorted so the row moves into
                                    ' place.
                                    SetupForState()
                                    lvItem.Selected = True
                                    lv1.Sort()
                                    ItemAdded = False
                                End If

                            End If

                        End If

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally

                        If ItemAdded Then
                            PerformLoadList()
                        End If

                    End Try

                End If

            End If

            tmpForm.Dispose()
            tmpForm = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' =========================================================
    Private Sub DeleteSelectedEntry()
        Dim ContactID As String
        Dim lvItem As ListViewItem

        Try
            ' With no row selected, the method does nothing.
            lvItem = GetSelectedItem()

            If lvItem IsNot Nothing Then
                ContactID = lvItem.Name

                If MsgBox("Delete the selected entry from the address book?", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Entry") = MsgBoxResult.Yes Then

                    Me.Cursor = Cursors.WaitCursor

                    ' If removal fails, the row stays. After a failed last load, the list is
                    ' rebuilt. Otherwise only this row is removed, and the focused row, if any,
                    ' becomes selected so Delete can be pressed again.
                    If Not (m_ManagedAB.RemoveContact(ContactID)) Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected entry could not be removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    ElseIf Not (m_LastLoadResult) Then
                        PerformLoadList()
                    Else
                        lvItem.Remove()
                        SetupForState()

                        If lv1.FocusedItem IsNot Nothing Then
                            lv1.FocusedItem.Selected = True
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' =========================================================
    Private Sub EditSelectedEntry()
        Dim ContactID As String
        Dim EditedItem As dbContactAddress = Nothing
        Dim lvItem As ListViewItem
        Dim ContactItem As dbContactAddress
        Dim tmpDefaults As DefaultContacts
        Dim tmpForm As frmContactEntry
        Dim ItemUpdated As Boolean

        Try
            lvItem = GetSelectedItem()

            If lvItem IsNot Nothing Then
                ContactID = lvItem.Name
                ' The contact is fetched from the book by the row's ID rather than rebuilt from
                ' the row's text.
                ContactItem = m_ManagedAB.GetContact(ContactID)

                If ContactItem Is Nothing Then
                    MsgBox("The selected entry cannot be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else

                    tmpForm = New frmContactEntry
                    tmpForm.ContactItem = ContactItem
                    tmpForm.ManagedAB = m_ManagedAB
                    ' Edits pass ContactTypes.None rather than the form's own ContactType.
                    tmpForm.ContactType = ContactTypes.None

                    If tmpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.Cursor = Cursors.WaitCursor
                        EditedItem = tmpForm.ContactItem

                        If EditedItem IsNot Nothing Then

                            Try
                                ' Same pattern as AddNewEntry: True means a full reload is still
                                ' needed, and it is cleared only after the row is refreshed in
                                ' place.
                                ItemUpdated = True

                                If m_LastLoadResult Then
                                    tmpDefaults = m_ManagedAB.GetDefaults

                                    If tmpDefaults IsNot Nothing Then

                                        ' RefreshListItem returns False when the row's Name
                                        ' differs from the edited contact's ID, which sends the
                                        ' code to a full reload instead.
                                        If RefreshListItem(lvItem, EditedItem, tmpDefaults) Then
                                            SetupForState()
                                            lvItem.Selected = True
                                            lv1.Sort()
                                            ItemUpdated = False
                                        End If

                                    End If

                                End If

                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)
                            Finally

                                If ItemUpdated Then
                                    PerformLoadList()
                                End If

                            End Try

                        End If

                    End If

                    tmpForm.Dispose()
                    tmpForm = Nothing

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' =========================================================
    Private Function GetSelectedItem() As ListViewItem
        Try
            Dim lvItem As ListViewItem = Nothing

            ' With nothing selected, Nothing is returned; callers treat that as a no-op or prompt
            ' the user.
            If lv1.SelectedItems.Count > 0 Then
                lvItem = lv1.SelectedItems(0)
            End If

            Return lvItem

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Nothing
        End Try
    End Function

    ' =========================================================
    Private Function PerformLoadList() As Boolean

        Dim Result As Boolean
        Dim ContactID As String
        Dim ItemOK As Boolean
        Dim ShowContractor As Boolean
        Dim ShowCustomer As Boolean
        Dim ShowSupport As Boolean
        Dim SelectedID As String
        Dim ListItemSelected As Boolean = False
        Dim InitialSelected As Boolean = False
        Dim tmpDefaults As DefaultContacts
        Dim tmpList As ListViewItem
        Dim Contacts As Dictionary(Of String, dbContactAddress) = Nothing
        Dim tmpContact As dbContactAddress

        Try

            ' Returns True only if the book exists, GetContacts returns a dictionary and every
            ' shown row is built. The Finally stores the same value in m_LastLoadResult, including
            ' after an exception.
            Result = True
            m_LastLoadResult = False

            Me.Cursor = Cursors.WaitCursor

            ' The selected contact's ID is remembered before the rows are cleared, so the same
            ' contact can be selected again afterwards.
            tmpList = GetSelectedItem()

            If tmpList Is Nothing Then
                SelectedID = ""
            Else
                SelectedID = tmpList.Name
            End If

            lv1.BeginUpdate()
            lv1.Items.Clear()
            ' Detaching the sorter stops the ListView from re-sorting on every add. SortListView
            ' is called once after filling.
            lv1.ListViewItemSorter = Nothing
            ShowContractor = chkContractor.Checked
            ShowCustomer = chkCustomer.Checked
            ShowSupport = chkSupport.Checked

            ' With no book, the list stays empty and the load counts as failed.
            If m_ManagedAB Is Nothing Then
                Result = False
            Else
                Contacts = m_ManagedAB.GetContacts
                tmpDefaults = m_ManagedAB.GetDefaults

                If Contacts Is Nothing Then
                    Result = False
                ElseIf Contacts.Count > 0 Then

                    ' A contact is shown if any checked type matches one of its flags, or if it
                    ' has no type set at all. Example: with only Customer checked, a
                    ' Contractor-only contact is hidden, a Contractor and Customer contact is
                    ' shown, and an untyped contact is always shown.
                    For Each tmpItem In Contacts
                        ItemOK = False
                        tmpContact = tmpItem.Value
                        ContactID = tmpContact.ContactID

                        If ShowContractor And tmpContact.Contractor Then
                            ItemOK = True
                        ElseIf ShowCustomer And tmpContact.Customer Then
                            ItemOK = True
                        ElseIf ShowSupport And tmpContact.Support Then
                            ItemOK = True
                        ElseIf Not (tmpContact.TypeIsSet) Then
                            ItemOK = True
                        Else
                            ItemOK = False
                        End If

                        If ItemOK Then
                            tmpList = AddListItem(tmpContact, tmpDefaults)

                            ' A row that fails to build marks the load as failed, but the loop
                            ' goes on. Selection order of preference: the previously selected
                            ' contact, then InitialItemID, then the book's default for
                            ' ContactType. The flags stop later rows from being picked by a lower
                            ' rule once a higher one has matched.
                            If tmpList Is Nothing Then
                                Result = False
                            ElseIf (SelectedID.Length > 0) And (ContactID = SelectedID) Then
                                ' The previously selected item may no longer be visible
                                ListItemSelected = True
                                tmpList.Selected = True
                            ElseIf (Not ListItemSelected) Then
                                If (InitialItemID.Length > 0) And (ContactID = InitialItemID) Then
                                    InitialSelected = True
                                    tmpList.Selected = True
                                ElseIf (Not InitialSelected) Then
                                    If tmpDefaults.IsDefaultItem(ContactID, ContactType) Then
                                        tmpList.Selected = True
                                    End If

                                End If

                            End If

                        End If

                    Next
                End If

            End If

            ' Resizes chEmpty to its header width after the rows change.
            chEmpty.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
            m_ListSorter.SortListView(lv1)
            Return Result

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs on every path, so the flag is recorded, EndUpdate pairs with BeginUpdate, and
            ' buttons, message and title are refreshed.
            m_LastLoadResult = Result
            lv1.EndUpdate()
            SetupForState()
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ' =========================================================
    Private Function RefreshListItem(ByVal lvItem As ListViewItem, ByVal Item As dbContactAddress, ByVal Defaults As DefaultContacts) As Boolean

        Dim Result As Boolean
        Dim tmpStr As String = ""
        Dim tmpTag As String = ""

        Try
            ' Updates an existing row in place. It returns False without changes if either
            ' argument is Nothing or the row belongs to another contact. It addresses cells by
            ' column header Index, so it must agree with AddListItem's sub-item order.
            Result = False

            If (lvItem IsNot Nothing) And (Item IsNot Nothing) Then
                Dim ContactID As String = Item.ContactID

                If lvItem.Name = ContactID Then
                    lvItem.SubItems.Item(chCompany.Index).Text = Item.Description
                    lvItem.SubItems.Item(chCity.Index).Text = Item.City
                    lvItem.SubItems.Item(chState.Index).Text = Item.State

                    GetListTypeStrings(Item, ContactTypes.Contractor, Defaults, tmpStr, tmpTag)
                    lvItem.SubItems.Item(chContractor.Index).Text = tmpStr
                    lvItem.SubItems.Item(chContractor.Index).Tag = tmpTag

                    GetListTypeStrings(Item, ContactTypes.Customer, Defaults, tmpStr, tmpTag)
                    lvItem.SubItems.Item(chCustomer.Index).Text = tmpStr
                    lvItem.SubItems.Item(chCustomer.Index).Tag = tmpTag

                    GetListTypeStrings(Item, ContactTypes.Support, Defaults, tmpStr, tmpTag)
                    lvItem.SubItems.Item(chSupport.Index).Text = tmpStr
                    lvItem.SubItems.Item(chSupport.Index).Tag = tmpTag

                    Result = True
                End If
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ' =========================================================
    Private Function SelectAndReadAddressBook(ByVal ErrorOnEmpty As Boolean, ByRef SelectedFile As String) As BaseAddressBook
        Dim MsgStr As String
        Dim ResultStr As String = ""

        Try

            ' Returns the book only when a file was picked, read without a failure state and
            ' accepted; every other outcome returns Nothing after showing any message.
            ' SelectedFile is cleared first and set only once a file is chosen.
            Dim Result As Boolean = False
            Dim AddressBook As BaseAddressBook = Nothing
            SelectedFile = ""

            OFD1.InitialDirectory = modRegSettings.GetFilePathFromReg(REG_KEY_ADDRESS_BOOK_PATH, VoipShared.PATH_DOCS)
            OFD1.Filter = FILE_DIALOG_FILTER
            OFD1.ShowHelp = False   ' Must be false else initialdirectory doesn't work
            OFD1.CheckFileExists = True

            ' Repeats until a file other than the working address book is chosen. Cancelling
            ' leaves ResultStr empty and exits.
            Do While ResultStr.Length = 0
                OFD1.FileName = ""

                If OFD1.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Do

                ' StrComp with Text comparison ignores case, so the working file is caught even
                ' when its path is typed in different letter case. The folder override is then
                ' cleared so the next dialog is not forced back to the registry folder.
                If StrComp(OFD1.FileName, m_ManagedAB.DataFile, CompareMethod.Text) = 0 Then
                    MsgStr = "The selected file is the working address book and cannot be opened.  Please select a different file."
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid File")
                    OFD1.InitialDirectory = ""
                Else
                    ResultStr = OFD1.FileName
                    ' The folder is remembered as soon as a file is picked, before it is read.
                    modRegSettings.SaveFilePathToReg(REG_KEY_ADDRESS_BOOK_PATH, ResultStr)
                End If

            Loop

            If ResultStr.Length > 0 Then
                SelectedFile = ResultStr
                Me.Cursor = Cursors.WaitCursor
                AddressBook = New BaseAddressBook
                Dim fResult As AddrBookStates = AddressBook.ReadFromFile(ResultStr)
                Me.Cursor = Cursors.Default

                ' For the three failure states, a message is shown and Exit Try skips both Return
                ' statements. The function then ends without a Return, which in VB yields Nothing.
                ' NewerFile and the other states go on to the checks below.
                Select Case fResult
                    Case AddrBookStates.NotLoaded
                        MsgStr = "Errors occurred while trying to read the selected file."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "File Error")
                        Exit Try
                    Case AddrBookStates.NotPresent
                        MsgStr = "The selected file could no longer be found."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "File Missing")
                        Exit Try
                    Case AddrBookStates.InvalidFile
                        MsgStr = "The selected file is not a valid Voip Address Book."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid File")
                        Exit Try
                End Select

                ' An empty file is accepted only when ErrorOnEmpty is False. Both callers in this
                ' form pass True, so they never receive an empty book.
                If AddressBook.NumContacts = 0 Then

                    If ErrorOnEmpty Then
                        MsgStr = "The selected file does not contain any address book entries."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Empty Address Book")
                    Else
                        Result = True
                    End If

                ElseIf fResult = AddrBookStates.NewerFile Then
                    ' A file from a newer tool is used only if the user agrees; the message
                    ' includes the version when ToolRev is present.
                    If AddressBook.ToolRev.Length = 0 Then
                        MsgStr = "The selected file was created with a newer version of the tool and data could be lost.  Do you want to continue to use this file?"
                    Else
                        MsgStr = "The selected file was created with version " & AddressBook.ToolRev & " of the tool and data could be lost.  Do you want to continue to use this file?"
                    End If

                    If MsgBox(MsgStr, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Newer File Detected") = MsgBoxResult.Yes Then
                        Result = True
                    End If

                Else
                    Result = True
                End If

            End If

            If Result Then
                Return AddressBook
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ' =========================================================
    Private Sub SetupButtonImages()
        Try

            ' Called from ScaleControl after m_Scaler has the new factor. UseLargeImages chooses
            ' between 32-pixel and 16-pixel status strip images.
            If m_Scaler.UseLargeImages Then
                StatusStrip1.ImageScalingSize = New Size(32, 32)
                cmdRefresh.Image = My.Resources.RefreshLarge
                tsbLocate.Image = My.Resources.OpenFolderLarge
            Else
                StatusStrip1.ImageScalingSize = New Size(16, 16)
                cmdRefresh.Image = My.Resources.RefreshSmall
                tsbLocate.Image = My.Resources.OpenFolderSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =========================================================
    Private Function SetupForContactType() As Boolean
        Dim tmpStr As String
        Dim contactDesc As String
        Try

            ' The Select button names the requested type. The checkboxes are preset so that only
            ' that type is listed. Any other value, including None, checks all three and hides
            ' Select.
            contactDesc = GetContactDesc(ContactType)
            tmpStr = "Select " & contactDesc
            cmdSelect.Text = tmpStr

            Select Case ContactType
                Case ContactTypes.Contractor
                    cmdSelect.Visible = True
                    chkContractor.Checked = True
                    chkCustomer.Checked = False
                    chkSupport.Checked = False

                Case ContactTypes.Customer
                    cmdSelect.Visible = True
                    chkContractor.Checked = False
                    chkCustomer.Checked = True
                    chkSupport.Checked = False

                Case ContactTypes.Support
                    cmdSelect.Visible = True
                    chkContractor.Checked = False
                    chkCustomer.Checked = False
                    chkSupport.Checked = True

                Case Else
                    cmdSelect.Visible = False
                    chkContractor.Checked = True
                    chkCustomer.Checked = True
                    chkSupport.Checked = True
            End Select


            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ' =========================================================
    Private Function SetupForMessage(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color) As Boolean
        Try
            ' If msgStr is Nothing, this line throws and the function returns False. Example: an
            ' original height of 300 with a 20-pixel label gives 300 - 20 - 2 = 278.
            If msgStr.Length > 0 Then
                lblMessage.Text = msgStr
                lblMessage.ForeColor = msgColor
                lblMessage.Visible = True
                lv1.Height = m_OrigListHeight - lblMessage.Height - 2
            Else
                lblMessage.Text = ""
                lblMessage.Visible = False
                lv1.Height = m_OrigListHeight
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' =========================================================
    Private Sub SetupForState()
        Dim MsgStr As String = ""
        Dim Count As Integer = 0

        Try

            ' Without a book, every command is disabled, New and Load included.
            If m_ManagedAB Is Nothing Then
                cmdAdd.Enabled = False
                cmdEdit.Enabled = False
                cmdDelete.Enabled = False
                cmdNew.Enabled = False
                cmdLoad.Enabled = False
                cmdSave.Enabled = False
                cmdMerge.Enabled = False
                cmdSelect.Enabled = False
                cmdDefaults.Enabled = False
                MsgStr = "The Address Book has not been initialized.  Changes cannot be made at this time."
            Else
                ' Count is the book's total, not the visible rows: 12 contacts with 5 passing the
                ' filters still gives the title "12 Entries". HasItems, from visible rows, gates
                ' edit, delete and select; HasData, from the book, gates save, merge and defaults.
                Count = m_ManagedAB.NumContacts
                Dim CurState As AddrBookStates = m_ManagedAB.CurrentState
                Dim HasData As Boolean = Count > 0
                Dim HasItems As Boolean = lv1.Items.Count > 0
                cmdNew.Enabled = True
                cmdLoad.Enabled = True
                cmdSelect.Enabled = HasItems

                ' A state whose numeric value is zero, or InvalidFile, leaves only New, Load and,
                ' when rows exist, Select enabled.
                If (CInt(CurState) = 0) OrElse CurState = AddrBookStates.InvalidFile Then
                    cmdAdd.Enabled = False
                    cmdEdit.Enabled = False
                    cmdDelete.Enabled = False
                    cmdSave.Enabled = False
                    cmdMerge.Enabled = False
                    cmdDefaults.Enabled = False

                    If CurState = AddrBookStates.InvalidFile Then
                        MsgStr = "The Address Book is not in the proper format.  Changes cannot be made at this time."
                    Else
                        MsgStr = "The Address Book could not be loaded.  Changes cannot be made at this time."
                    End If
                Else

                    cmdAdd.Enabled = True
                    cmdEdit.Enabled = HasItems
                    cmdDelete.Enabled = HasItems
                    cmdSave.Enabled = HasData
                    cmdMerge.Enabled = HasData
                    cmdDefaults.Enabled = HasData

                    ' The NewerFile warning takes priority over the load-failure warning.
                    ' Otherwise an empty string hides the message label and restores the list
                    ' height.
                    If CurState = AddrBookStates.NewerFile Then
                        If m_ManagedAB.ToolRev.Length = 0 Then
                            MsgStr = "The current address book was created with a newer version of the tool." & vbCrLf & "Changes may result in a loss of data."
                        Else
                            MsgStr = "The current address book was created with version " & m_ManagedAB.ToolRev & " of the tool." & vbCrLf & "Changes may result in a loss of data."
                        End If
                    ElseIf m_LastLoadResult Then
                        MsgStr = ""
                    Else
                        MsgStr = "Errors occured building the address book.  All entries may not be displayed correctly."
                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even after an exception, so the message area and the title count are always
            ' updated.
            SetupForMessage(MsgStr, FAIL_COLOR)
            Me.Text = "Address Book - ( " & Count & " Entries )"
        End Try

    End Sub

End Class
End Namespace
