' Dialog for adding or editing one secure user: its description, PIN, a password or HOTP token and
' key depending on the user type, and which audio groups and device channels the user may dial.
' SecureUser must be assigned before the form loads to edit; if it is Nothing, the form adds a new
' user. Load runs SetupControls, then LoadData (which fills lvSource through FillSourceList), then
' SetupSuperSource, with m_IgnoreClicks set so that filling controls does not count as an edit.
' Edits raise m_SettingsChanged or m_PermissionsChanged, and OK calls SaveData, which checks the
' input with VerifyData and writes everything in one manual transaction. List items are keyed by
' BuildGroupKey or BuildChannelKey and carry their image index and ListItemTypes value in subitem
' Tags, which SourceListItemIsSuper and SaveSourcePermissions read back.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems

Friend Class frmUser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Kind of row in lvSource, stored in the Tag of the chSrcType subitem. FillSourceList tags
    ''' rows as TypeAudio or TypeChnlDst. SaveSourcePermissions writes rows only for those two kinds
    ''' and skips any other value.
    ''' </summary>
    Private Enum ListItemTypes
        TypeUnknown = 0
        TypeUser = 1
        TypeAudio = 2
        TypeChnlSrc = 3
        TypeChnlDst = 4
    End Enum
    ''' <summary>
    ''' First field of a channel key "C;&lt;mac&gt;;&lt;channel&gt;". ExtractChannelInfo checks this
    ''' prefix before splitting, so group keys (which start with GroupPrefix) are never parsed as
    ''' channels.
    ''' </summary>
    Private Const ChanPrefix As String = "C"
    ''' <summary>
    ''' Joined to the group ID with no separator, so group ID "7" gives the key "G7".
    ''' </summary>
    Private Const GroupPrefix As String = "G"

    ''' <summary>
    ''' True while the form is filling its own controls (Load). Change handlers then skip setting
    ''' the change flags, and lvSource_ItemCheck skips both its forced check and its tracking.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set only after a successful commit in SaveData, and read by callers through UserChanged.
    ''' Load and Cancel both clear it.
    ''' </summary>
    Private m_UserChanged As Boolean
    ''' <summary>
    ''' m_SettingsChanged covers the user's own fields (description, type, PIN, password, HOTP).
    ''' m_PermissionsChanged covers the super-source box and the list checks. SaveData recomputes
    ''' both flags against m_SecureUser before writing.
    ''' </summary>
    Private m_SettingsChanged As Boolean
    Private m_PermissionsChanged As Boolean

    ''' <summary>
    ''' Fixed in Load as "m_SecureUser was Nothing". LoadData, SaveData and VerifyData all branch on
    ''' it, so it must not change after Load.
    ''' </summary>
    Private m_AreAdding As Boolean
    ''' <summary>
    ''' Read from the system settings in LoadData. When True, FillSourceList leaves super
    ''' destinations out of the list, and SaveSourcePermissions adds allow rows fetched from the
    ''' data layer.
    ''' </summary>
    Private m_HideGlobal As Boolean
    ''' <summary>
    ''' Original record when editing, used as the baseline in SaveData's comparisons. After a commit
    ''' it is replaced by a clone of the saved record.
    ''' </summary>
    Private m_SecureUser As dbSecureUser          'Leave nothing if adding
    ''' <summary>
    ''' Tracks the current scale factor. BuildImageList and SetupButtonImages read it to choose
    ''' large or small images.
    ''' </summary>
    Private m_Scaler As New GuiScaler()
    ''' <summary>
    ''' Created in Load, initially set to sort descending on the image column. FillSourceList clears
    ''' lvSource.ListViewItemSorter, so rows keep insertion order until a column header is clicked.
    ''' </summary>
    Private m_SourceSorter As clsListViewSorter = Nothing

    ''' <summary>
    ''' The base scaling runs first, then the scaler records the factor. Only after that are the
    ''' button image and list images rebuilt, because both read m_Scaler.UseLargeImages and the
    ''' current factor. Column widths are scaled last by the same factor. Errors are traced and not
    ''' rethrown.
    ''' </summary>
    Protected Overloads Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        '-------------------------------------------------------------------
        ' called to scale the form
        '-------------------------------------------------------------------
        Try
            MyBase.ScaleControl(factor, specified)
            ' Must come before SetupButtonImages and BuildImageList; otherwise they would rebuild
            ' images for the previous scale.
            m_Scaler.AdjustCurrentFactor(factor)

            'update image list to match any new scaling factor
            Call SetupButtonImages()
            Call BuildImageList()

            GuiScaler.ScaleListViewColumns(lvSource, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Order matters. m_AreAdding must be known before SetupControls and LoadData. LoadData needs
    ''' the MaxLength values and combo items that SetupControls sets. SetupSuperSource reads
    ''' chkSuperSource, which LoadData sets. Every step runs even if an earlier one failed; failures
    ''' are only collected in DataOK. The Finally block clears all change flags so the dialog starts
    ''' with nothing pending. The warning appears only when editing; a failure while adding is
    ''' traced but not shown.
    ''' </summary>
    Private Sub frmUser_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim DataOK As Boolean

        Try

            DataOK = True
            ' Stays True until the Finally block, so text, check and combo changes made during
            ' loading do not mark the user as changed.
            m_IgnoreClicks = True
            m_HideGlobal = False
            Me.Cursor = Cursors.WaitCursor
            Me.Icon = My.Resources.LockIcon

            ' The sorter is only configured here. Sorting itself happens in lvSource_ColumnClick.
            m_SourceSorter = New clsListViewSorter
            m_SourceSorter.OrderForSort = SortOrder.Descending
            m_SourceSorter.ColumnForSort = chSrcImg.Index

            ' For example, a caller that sets SecureUser to an existing record before Show gets
            ' edit mode; a caller that leaves it unset gets add mode with a new ID.
            m_AreAdding = (m_SecureUser Is Nothing)

            If Not SetupControls() Then
                DataOK = False
            End If

            If Not LoadData() Then
                DataOK = False
            End If

            If Not SetupSuperSource() Then
                DataOK = False
            End If

        Catch ex As Exception
            DataOK = False
            Trace.WriteLine(ex.ToString)

        Finally
            m_UserChanged = False
            m_SettingsChanged = False
            m_PermissionsChanged = False
            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default

            ' Shown only in edit mode, where the fields may not reflect the stored user.
            If Not DataOK And (Not m_AreAdding) Then
                MsgBox("Errors occurred and the proper settings may not be displayed.", MsgBoxStyle.Exclamation, "Warning")
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Set before the form loads to edit that user. After a successful save, reading it returns the
    ''' clone made from the saved values.
    ''' </summary>
    Public Property SecureUser() As dbSecureUser
        Get
            Return m_SecureUser
        End Get
        Set(ByVal Value As dbSecureUser)
            m_SecureUser = Value
        End Set
    End Property
    ''' <summary>
    ''' True only after SaveData has committed a transaction during this dialog. Cancel resets it.
    ''' </summary>
    Public ReadOnly Property UserChanged() As Boolean
        Get
            Return m_UserChanged
        End Get
    End Property

    ''' <summary>
    ''' Nothing is written to the database here; setting DialogResult closes the modal dialog.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        '------------------------------------------------------
        ' Close without saving changes
        '------------------------------------------------------
        Try
            'We want to make a clean start on all changes with the 
            ' opening of the dialog
            m_UserChanged = False
            m_SettingsChanged = False
            m_PermissionsChanged = False
            Me.DialogResult = DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' SaveData also returns True when nothing changed, so OK then simply closes. NothingChanged
    ''' receives SaveData's MsgShown argument, so it is True when VerifyData has already shown its
    ''' own message. The generic message appears only when the save failed without such a message.
    ''' On failure the dialog stays open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        '------------------------------------------------------
        ' Close with save
        '------------------------------------------------------
        Dim NothingChanged As Boolean

        Try
            If SaveData(NothingChanged) Then
                Me.DialogResult = DialogResult.OK
            ElseIf (Not NothingChanged) Then
                MsgBox("Settings for the user could not be saved at this time", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Each Checked change raises lvSource_ItemCheck, which sets m_PermissionsChanged. Items that
    ''' are already checked are skipped, so they raise no event.
    ''' </summary>
    Private Sub cmdAllSource_Click(sender As System.Object, e As System.EventArgs) Handles cmdAllSource.Click

        Try
            For Each LVItem As ListViewItem In lvSource.Items
                If (Not LVItem.Checked) Then
                    LVItem.Checked = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Super items are skipped here; lvSource_ItemCheck would force them back to checked anyway.
    ''' </summary>
    Private Sub cmdNoneSource_Click(sender As System.Object, e As System.EventArgs) Handles cmdNoneSource.Click

        Try
            For Each LVItem As ListViewItem In lvSource.Items
                If (LVItem.Checked) Then
                    If (Not SourceListItemIsSuper(LVItem)) Then
                        LVItem.Checked = False
                    End If
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The length requested is txtPasswd.MaxLength, which SetupControls set from the system
    ''' password length (4 if that read failed). An empty result leaves the old text unchanged.
    ''' Setting the text raises SettingsChanged.
    ''' </summary>
    Private Sub cmdGenPasswd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenPasswd.Click

        Dim ReturnVal As String

        Try
            Me.Cursor = Cursors.WaitCursor

            ReturnVal = dbAccess.SecureUsers_GetNewPasswd(txtPasswd.MaxLength)
            If Len(ReturnVal) > 0 Then
                txtPasswd.Text = ReturnVal
            Else
                ' The cursor is reset before the message box so the wait cursor is not shown while
                ' the box is up. The Finally block resets it again for the other paths.
                Me.Cursor = Cursors.Default
                MsgBox("A new password could not be generated.  Please try again.", MsgBoxStyle.Exclamation, "Password Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as cmdGenPasswd_Click, with the length taken from txtPinNum.MaxLength (the
    ''' system PIN length).
    ''' </summary>
    Private Sub cmdGenPinNum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenPinNum.Click

        Dim ReturnVal As String

        Try
            Me.Cursor = Cursors.WaitCursor

            ReturnVal = dbAccess.SecureUsers_GetNewPIN(txtPinNum.MaxLength)
            If Len(ReturnVal) > 0 Then
                txtPinNum.Text = ReturnVal
            Else
                Me.Cursor = Cursors.Default
                MsgBox("A new PIN number could not be generated.  Please try again.", MsgBoxStyle.Exclamation, "PIN Number Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Only the inputs used by the selected type are shown: PinPasswd shows the password, HotpTime
    ''' shows the token and key, and any other type shows neither. Hidden boxes keep their text;
    ''' SaveData blanks the unused fields according to the type, so hidden values are never stored.
    ''' </summary>
    Private Sub cboUserType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUserType.SelectedIndexChanged

        Dim SetType As UserTypes

        Try
            If (Not m_IgnoreClicks) Then
                m_SettingsChanged = True
            End If

            'Verify only showing valid controls for selected User Type
            If cboUserType.SelectedIndex >= 0 Then
                ' The combo holds clsItemForList entries whose ItemVal is the UserTypes value
                ' added in SetupControls. With no selection, type 0 is used and falls to Case Else
                ' unless 0 is one of the two named types.
                SetType = CType(DirectCast(cboUserType.SelectedItem, clsItemForList).ItemVal, UserTypes)
            Else
                'None selected
                SetType = CType(0, UserTypes)
            End If

            Select Case SetType
                Case UserTypes.PinPasswd
                    lblPasswd.Visible = True
                    txtPasswd.Visible = True
                    cmdGenPasswd.Visible = True
                    lblHotpToken.Visible = False
                    txtHotpToken.Visible = False
                    lblHotpKey.Visible = False
                    txtHotpKey.Visible = False
                Case UserTypes.HotpTime
                    lblPasswd.Visible = False
                    txtPasswd.Visible = False
                    cmdGenPasswd.Visible = False
                    lblHotpToken.Visible = True
                    txtHotpToken.Visible = True
                    lblHotpKey.Visible = True
                    txtHotpKey.Visible = True
                Case Else
                    lblPasswd.Visible = False
                    txtPasswd.Visible = False
                    cmdGenPasswd.Visible = False
                    lblHotpToken.Visible = False
                    txtHotpToken.Visible = False
                    lblHotpKey.Visible = False
                    txtHotpKey.Visible = False
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Flags a permission change unless loading. It then swaps the source list for the globe
    ''' picture, or the picture for the list.
    ''' </summary>
    Private Sub chkSuperSource_CheckedChanged(sender As Object, e As EventArgs) Handles chkSuperSource.CheckedChanged
        '------------------------------------------------------
        'Change the screen for Superuser selection
        '------------------------------------------------------
        Try

            'Track whether changes made
            If (Not m_IgnoreClicks) Then
                m_PermissionsChanged = True
            End If

            Call SetupSuperSource()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the free-text settings boxes. The combo and the super-source box have
    ''' their own handlers.
    ''' </summary>
    Private Sub SettingsChanged(sender As Object, e As EventArgs) Handles txtDesc.TextChanged, txtPasswd.TextChanged, txtPinNum.TextChanged, txtHotpToken.TextChanged, txtHotpKey.TextChanged
        '------------------------------------------------------
        ' track when any of the 'settings' have changed
        '------------------------------------------------------
        Try
            'Track if something changed
            If (Not m_IgnoreClicks) Then
                m_SettingsChanged = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clicks on the image column call SortOnColumnClick with two extra True flags; all other
    ''' columns pass False. The same sorter keeps its state between clicks.
    ''' </summary>
    Private Sub lvSource_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvSource.ColumnClick
        '------------------------------------------------------
        ' called to sort the source (from) list
        '------------------------------------------------------
        Try

            If (e.Column = chSrcImg.Index) Then
                m_SourceSorter.SortOnColumnClick(lvSource, e.Column, True, True)
            Else
                m_SourceSorter.SortOnColumnClick(lvSource, e.Column, False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Super items cannot be unchecked: NewValue is forced back to Checked. The comparison after
    ''' that therefore sees no change for them, and m_PermissionsChanged is raised only by real
    ''' changes. During loading the whole check is skipped.
    ''' </summary>
    Private Sub lvSource_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lvSource.ItemCheck
        '------------------------------------------------------
        'ensure if superuser, the item is un-checkable
        'Track about any changes
        '------------------------------------------------------
        Dim TestItem As ListViewItem

        Try

            If (Not m_IgnoreClicks) Then
                'Verify cannot uncheck this item
                TestItem = lvSource.Items(e.Index)
                If (SourceListItemIsSuper(TestItem)) Then
                    e.NewValue = CheckState.Checked
                End If

                'Track any changes
                If (e.NewValue <> e.CurrentValue) Then
                    m_PermissionsChanged = True
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A KeyAscii of zero after the helper call means the key is rejected; e.Handled then stops the
    ''' character from reaching the box. If an exception occurs, the key is also swallowed.
    ''' </summary>
    Private Sub txtDesc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDesc.KeyPress
        '-----------------------------------------------------------------------
        ' Only allow alphanumeric and minimal other chars
        '-----------------------------------------------------------------------
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)

            Call Allow_ToolString_Only(KeyAscii)     'allows alphanumeric and a few other chars
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    ''' <summary>
    ''' Restricts typing to hex digits, matching the AllHexDigits check in VerifyData. Text pasted
    ''' into the box is only checked at save time.
    ''' </summary>
    Private Sub txtHotpKey_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtHotpKey.KeyPress
        '-----------------------------------------------------------------------
        ' Allow hex digits (0-9, a-f, A-F)
        '-----------------------------------------------------------------------
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)

            Call Allow_HexDigits_Only(KeyAscii)     'allows 0-9, a-f A-F
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub
    ''' <summary>
    ''' Restricts typing to letters and digits, matching VerifyData's AllAlphanumeric check on the
    ''' token.
    ''' </summary>
    Private Sub txtHotpToken_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtHotpToken.KeyPress
        '-----------------------------------------------------------------------
        ' Allow alphanumeric chars only
        '-----------------------------------------------------------------------
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)

            Call Allow_Alphanumeric_Only(KeyAscii)     'allows 0-9, A-Z, a-z
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub
    ''' <summary>
    ''' The password also accepts only digits, because VerifyData requires both PIN and password to
    ''' pass AllDigits at their exact system lengths.
    ''' </summary>
    Private Sub NumTextBoxKeyPress(ByVal eventSender As System.Object, ByVal e As KeyPressEventArgs) Handles txtPasswd.KeyPress, txtPinNum.KeyPress
        '-----------------------------------------------------------------------
        ' Only allow digits and allow back space
        '-----------------------------------------------------------------------
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)

            Call Allow_Digits_Only(KeyAscii)       'only allow 0-9
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds the list key for a channel row. For example, MAC "M1" and channel 3 give "C;M1;3". An
    ''' empty MAC or a negative channel gives "", which FillSourceList treats as a failure; channel
    ''' 0 is allowed. ExtractChannelInfo reverses this format.
    ''' </summary>
    Private Function BuildChannelKey(ByVal ItemMac As String, ByVal ItemChannel As Integer) As String
        '------------------------------------------------------------------------
        ' build unique item name from parts
        '------------------------------------------------------------------------
        Dim ReturnString As String

        Try

            ReturnString = ""

            If (Len(ItemMac) > 0) And (ItemChannel >= 0) Then
                ReturnString = ChanPrefix & ";" &
                               ItemMac & ";" &
                               CStr(ItemChannel)
            End If

            BuildChannelKey = ReturnString

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            BuildChannelKey = ""
        End Try
    End Function
    ''' <summary>
    ''' Builds the list key for a group row, for example "G7" for group "7". An empty ID gives "",
    ''' which callers treat as "no key".
    ''' </summary>
    Private Function BuildGroupKey(ByVal GroupID As String) As String
        '------------------------------------------------------------------------
        ' build unique item name from parts
        '------------------------------------------------------------------------
        Dim ReturnString As String

        Try

            ReturnString = ""

            If (Len(GroupID) > 0) Then
                ReturnString = GroupPrefix & GroupID
            End If

            BuildGroupKey = ReturnString

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            BuildGroupKey = ""
        End Try
    End Function
    ''' <summary>
    ''' Builds the image list at the scaler's current size and scales it. The Finally block assigns
    ''' the result whatever happened, so after a failure lvSource gets no image list at all. It
    ''' returns False when SecurityImages gives Nothing or an exception occurs.
    ''' </summary>
    Private Function BuildImageList() As Boolean
        '------------------------------------------------------------------------
        ' build list of images and assign (adjusted) reference
        '------------------------------------------------------------------------
        Dim ImageListTemp As ImageList = Nothing
        Dim ImageListFinal As ImageList = Nothing

        Try
            BuildImageList = True

            'Refresh the images and get the latest scaling
            ImageListTemp = SecurityImages.CreateImageList(m_Scaler.UseLargeImages)
            If ImageListTemp Is Nothing Then
                BuildImageList = False
            Else
                ImageListFinal = m_Scaler.ScaleImageListByCurrent(ImageListTemp, True, True)
            End If

        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString)

        Finally
            'assign images regardless (if error get nothing as image list)
            lvSource.SmallImageList = ImageListFinal
        End Try
    End Function

    ''' <summary>
    ''' Reverses BuildChannelKey. For "C;M1;3" it gives MAC "M1" and channel 3, and returns True.
    ''' "C;M1" (two parts) or a MAC that itself contains ";" (more than three parts) fail. The
    ''' channel text is read with Val, so "3x" gives 3. On any failure, including an exception, the
    ''' Finally block resets the outputs to "" and -1.
    ''' </summary>
    Private Function ExtractChannelInfo(ByVal ItemKey As String, ByRef ItemMac As String, ByRef ItemChannel As Integer) As Boolean
        '------------------------------------------------------------------------
        ' extract unique item name into parts
        '------------------------------------------------------------------------
        Dim KeyFound As Boolean
        Dim Parts() As String = Nothing

        Try

            ItemMac = ""
            ItemChannel = -1
            KeyFound = False

            ' Compares the first Len(ChanPrefix) characters with ChanPrefix, so only keys starting
            ' with "C" go on to be split.
            If (Len(ItemKey) > 0) AndAlso (Mid(ItemKey, 1, Len(ChanPrefix)) = ChanPrefix) Then
                'Format for channel = C;<MAC>;<chnl num>

                Parts = Split(ItemKey, ";")
                If (Parts.Length = 3) Then
                    If (Len(Parts(1)) > 0) And (Len(Parts(2)) > 0) Then
                        ItemMac = Parts(1)
                        ItemChannel = CInt(Val(Parts(2)))

                        If (Len(ItemMac) > 0) And (ItemChannel >= 0) Then
                            'Note: allow for zero here, since this is source data not being passed to lib API calls
                            KeyFound = True
                        End If
                    End If
                End If
            End If

            Return KeyFound

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If (Not KeyFound) Then
                ItemMac = ""
                ItemChannel = -1
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds lvSource: groups first, then channels. Each row has an empty text with an image,
    ''' Name set to the key, subitems for code, description and a type label, and Tags holding the
    ''' image index and the ListItemTypes value. A row is checked when the user is super source,
    ''' when the destination is super, or when the user's stored map allows dialing. SecureID 0
    ''' (adding) skips the map lookup. A failed step sets the result to False, but the remaining
    ''' rows are still loaded.
    ''' </summary>
    Private Function FillSourceList(ByVal SuperSource As Boolean, ByVal SecureID As Integer) As Boolean
        '------------------------------------------------------------------------------
        ' get the possible source entries in the list for this user
        ' note messy logic gets the source entries, 
        ' and also any exiting security map for this user
        '------------------------------------------------------------------------------
        Dim FuncOK As Boolean
        Dim ItemCnt As Integer
        Dim ChnlKey As String = ""
        Dim MacAddress As String
        Dim ChannelNum As Integer
        Dim uniqueKey, SubDesc As String
        Dim NewImageIndex As Integer
        Dim NewListItem As ListViewItem
        Dim IsSuper As Boolean
        Dim GroupDictionary As Dictionary(Of String, String) = Nothing

        Dim AudioList As List(Of dbSecureGroup) = Nothing
        Dim ChannelList As List(Of dbSecureChannel) = Nothing
        Dim UseChannels As Dictionary(Of String, dbPermChannel) = Nothing
        Dim UseGroups As Dictionary(Of String, dbPermGroup) = Nothing

        Try

            FuncOK = True
            lvSource.BeginUpdate()
            lvSource.Items.Clear()
            ' The sorter is removed so rows stay in the order they are added; sorting resumes when
            ' a header is clicked.
            lvSource.ListViewItemSorter = Nothing
            lvSource.FullRowSelect = True
            lvSource.CheckBoxes = True
            lvSource.View = View.Details
            lvSource.MultiSelect = True
            lvSource.HideSelection = False

            'get the groups first to display
            If Not dbAccess.SecureGroups_GetAll(False, AudioList) Then
                FuncOK = False
            Else
                If AudioList.Count > 0 Then
                    ' The result is not checked; if GroupDictionary stays Nothing, every group
                    ' just gets a blank description.
                    dbAccess.Groups_GetAllNames(GroupDictionary)

                    'If for a user, get list of group maps for this user,
                    ' if given group has no mapping, we know user CANNOT
                    ' dial to that group
                    If (Not SuperSource) Then
                        ' Only an existing user (ID above zero) has stored maps. A super-source
                        ' user skips the lookup because every row gets checked anyway.
                        If (SecureID > 0) Then
                            If Not dbAccess.SecureGroupMaps_GetPermByID(SecureID, UseGroups) Then
                                FuncOK = False
                            End If
                        End If
                    End If

                    For ItemCnt = 0 To AudioList.Count - 1
                        IsSuper = AudioList(ItemCnt).SuperDest
                        ' Non-super groups are always listed. Super groups are listed only when
                        ' the system is not hiding global destinations.
                        If ((Not IsSuper) Or
                            (IsSuper And (Not m_HideGlobal))) Then
                            SubDesc = ""
                            uniqueKey = AudioList(ItemCnt).GroupID
                            ChnlKey = BuildGroupKey(uniqueKey)
                            If Len(ChnlKey) = 0 Then
                                FuncOK = False
                            Else
                                If (Not GroupDictionary Is Nothing) Then
                                    If (GroupDictionary.ContainsKey(uniqueKey)) Then
                                        SubDesc = GroupDictionary.Item(uniqueKey)
                                    End If
                                End If

                                ' SourceListItemIsSuper later treats a row as super only when this
                                ' stored index equals 2. Super-ness is therefore read back from
                                ' whatever index SecurityImages returns here.
                                NewImageIndex = SecurityImages.GetAudioIndex(IsSuper)
                                NewListItem = New ListViewItem("", NewImageIndex)
                                NewListItem.Name = ChnlKey
                                ' Subitem order must match the columns: image (item text), code,
                                ' description, type. SaveSourcePermissions reads the group ID back
                                ' from the chSrcCode column, and the Tags below are set through
                                ' chSrcImg.Index and chSrcType.Index.
                                NewListItem.SubItems.Add(uniqueKey)
                                NewListItem.SubItems.Add(SubDesc)
                                NewListItem.SubItems.Add("Audio Group")

                                NewListItem.SubItems(chSrcImg.Index).Tag = NewImageIndex
                                NewListItem.SubItems(chSrcType.Index).Tag = ListItemTypes.TypeAudio

                                ' Checked is set before the row is added to the list, so
                                ' lvSource_ItemCheck does not run for it.
                                If (SuperSource Or IsSuper) Then
                                    NewListItem.Checked = True
                                ElseIf (Not UseGroups Is Nothing) Then
                                    ' A group with no map row stays unchecked; only a map row with
                                    ' DialAllowed checks it.
                                    If UseGroups.ContainsKey(uniqueKey) Then
                                        If UseGroups.Item(uniqueKey).DialAllowed Then
                                            'Currently it is only checked when it is super or explicit DialAllow in perm table
                                            NewListItem.Checked = True
                                        End If
                                    End If
                                End If

                                lvSource.Items.Add(NewListItem)
                            End If
                        End If
                    Next

                End If
            End If

            If Not dbAccess.SecureChannels_GetAll(False, ChannelList) Then
                FuncOK = False
            Else
                If ChannelList.Count > 0 Then
                    'If for a user, get list of channel maps for this user,
                    ' if given channel has no mapping, we know user CANNOT
                    ' dial to that channel
                    If (Not SuperSource) Then
                        If (SecureID > 0) Then
                            If Not dbAccess.SecureChannelMaps_GetPermByID(SecureID, UseChannels) Then
                                FuncOK = False
                            End If
                        End If
                    End If

                    For ItemCnt = 0 To ChannelList.Count - 1
                        IsSuper = ChannelList(ItemCnt).SuperDest
                        If ((Not IsSuper) Or
                            (IsSuper And (Not m_HideGlobal))) Then
                            MacAddress = ChannelList(ItemCnt).MacNum
                            ChannelNum = ChannelList(ItemCnt).Channel

                            ChnlKey = BuildChannelKey(MacAddress, ChannelNum)
                            If Len(ChnlKey) = 0 Then
                                FuncOK = False
                            Else
                                ' Channel rows follow the same pattern as group rows. The code
                                ' column shows DialCode, and the description comes from the
                                ' channel's ToString.
                                NewImageIndex = SecurityImages.GetChnlDstIndex(IsSuper)
                                NewListItem = New ListViewItem("", NewImageIndex)
                                NewListItem.Name = ChnlKey
                                NewListItem.SubItems.Add(ChannelList(ItemCnt).DialCode)
                                NewListItem.SubItems.Add(ChannelList(ItemCnt).ToString)
                                NewListItem.SubItems.Add("Device Channel")

                                'Note: image set loads several levels of icon scaling
                                ' sub-image is used for drawing the actual item
                                NewListItem.SubItems(chSrcImg.Index).Tag = NewImageIndex
                                NewListItem.SubItems(chSrcType.Index).Tag = ListItemTypes.TypeChnlDst

                                If (SuperSource Or IsSuper) Then
                                    NewListItem.Checked = True
                                ElseIf (Not UseChannels Is Nothing) Then
                                    ' The map dictionary uses "<mac>;<channel>" with no prefix,
                                    ' for example "M1;3". This is different from the list key
                                    ' "C;M1;3".
                                    uniqueKey = MacAddress & ";" & ChannelNum
                                    If UseChannels.ContainsKey(uniqueKey) Then
                                        If UseChannels.Item(uniqueKey).DialAllowed Then
                                            'Currently it is only checked when it is super or explicit DialAllow in perm table
                                            NewListItem.Checked = True
                                        End If
                                    End If
                                End If

                                lvSource.Items.Add(NewListItem)
                            End If
                        End If
                    Next

                End If
            End If

            'finally, resize the display area
            lvSource.Columns(chSrcType.Index).Width = -2  'autofit column

            ' False if any fetch or key build failed, even though the list may still hold the rows
            ' that did load.
            Return FuncOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Pairs with BeginUpdate so the list redraws even after an exception.
            lvSource.EndUpdate()
        End Try
    End Function
    ''' <summary>
    ''' Fills the form from the database. It needs SetupControls to have run first, because
    ''' generated PIN and password lengths come from the MaxLength values and the user type is
    ''' selected in the combo it filled. m_HideGlobal is set before FillSourceList, which reads it.
    ''' Adding gets a new ID, a generated PIN and password, and the system default for super source.
    ''' Editing copies the fields from m_SecureUser.
    ''' </summary>
    Private Function LoadData() As Boolean
        '-------------------------------------------------------------
        'Perform database operations to get back all useful info
        ' This includes setting up list of valid users to match to
        ' those who are present or missing from the security db
        '-------------------------------------------------------------
        Dim FuncOK As Boolean
        Dim CurSecureID As Integer
        Dim IsSuperSource As Boolean

        Dim SysObj As dbSecureSystem = Nothing

        Try

            FuncOK = True
            IsSuperSource = False
            ' Both defaults stay False if the system settings cannot be read. That failure does
            ' not affect the return value.
            m_HideGlobal = False

            'Get the system security settings
            If dbAccess.SecureSystem_GetItem(SysObj) Then
                m_HideGlobal = SysObj.HideGlobal
                IsSuperSource = SysObj.DefSourceUser
            End If

            If (m_AreAdding) Then
                'get new ID number and pick defaults for other fields
                CurSecureID = dbAccess.SecureIDS_GetNext
                ' An ID of zero or less leaves the box empty. VerifyData then reads it as 0 and
                ' blocks saving.
                If CurSecureID > 0 Then
                    txtSecureID.Text = CStr(CurSecureID)
                End If

                txtPinNum.Text = dbAccess.SecureUsers_GetNewPIN(txtPinNum.MaxLength)

                'Avoid a possible duplicate passwd situation
                Threading.Thread.Sleep(10)

                txtPasswd.Text = dbAccess.SecureUsers_GetNewPasswd(txtPasswd.MaxLength)
                ' Raises chkSuperSource_CheckedChanged, whose flag is ignored during loading but
                ' which still updates the visibility.
                chkSuperSource.Checked = IsSuperSource

                ' ID 0 is passed because a new user has no stored maps yet.
                If (Not FillSourceList(IsSuperSource, 0)) Then FuncOK = False

            Else

                'modifying an existing user, get info for mod
                CurSecureID = m_SecureUser.SecureID
                IsSuperSource = m_SecureUser.SuperSource

                txtSecureID.Text = CStr(CurSecureID)
                txtDesc.Text = m_SecureUser.UserDesc
                txtPinNum.Text = m_SecureUser.PinNum
                txtPasswd.Text = m_SecureUser.Passwd
                txtHotpToken.Text = m_SecureUser.HotpToken
                txtHotpKey.Text = m_SecureUser.HotpKey

                chkSuperSource.Checked = IsSuperSource
                ' A stored type that is not in the combo makes this fail, which leads to the load
                ' warning. A generated password is only made when the selection succeeded.
                If Not modUtility.SelectComboByValue(cboUserType, m_SecureUser.UserType) Then
                    FuncOK = False
                Else
                    'If we are modifying someone without a password, then we want
                    ' to create a new random password
                    If m_SecureUser.UserType <> UserTypes.PinPasswd Then
                        ' This generated password is only saved if the type is switched to
                        ' PinPasswd; every other type stores a blank password.
                        txtPasswd.Text = dbAccess.SecureUsers_GetNewPasswd(txtPasswd.MaxLength)
                    End If
                End If

                ' The real ID is passed so existing dial permissions set the check states.
                If (Not FillSourceList(IsSuperSource, CurSecureID)) Then FuncOK = False

            End If

            Return FuncOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Saves the dialog. It returns True without writing when no flag is set, or when the
    ''' comparison with the original finds nothing changed. It returns False with MsgShown True when
    ''' VerifyData rejected the input. Otherwise the writes run in one transaction, each step gated
    ''' on FuncOK, and any failure rolls back. After a commit, UserChanged becomes True and
    ''' m_SecureUser becomes the new baseline.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim FuncOK As Boolean
        Dim SecureID As Integer
        Dim ChangesDone As Boolean
        Dim SuressVal As Boolean
        Dim CurUserType As UserTypes
        Dim MapsWereAdded As Boolean = False

        Dim TranDB As String = ""
        Dim NewListID As Boolean
        Dim NewSecureID As dbSecureID

        Dim NewUser As dbSecureUser = Nothing

        Try

            FuncOK = True
            MsgShown = False
            ChangesDone = False

            ' With no flag set, validation and writing are skipped and the function returns True,
            ' so OK just closes.
            If (m_SettingsChanged Or m_PermissionsChanged) Then

                If Not VerifyData(MsgShown) Then
                    FuncOK = False  ''error occurred
                Else

                    Me.Cursor = Cursors.WaitCursor

                    ' VerifyData has already required this value to be at least 8.
                    SecureID = CInt(Val(txtSecureID.Text))
                    SuressVal = chkSuperSource.Checked
                    ' Safe only because VerifyData rejected a missing selection before this point.
                    CurUserType = CType(DirectCast(cboUserType.SelectedItem, clsItemForList).ItemVal, UserTypes)

                    NewSecureID = New dbSecureID
                    NewSecureID.SecureID = SecureID
                    NewSecureID.SecureType = DeviceEnums.SecureTypes.User
                    NewSecureID.SuperSource = SuressVal

                    NewUser = New dbSecureUser
                    NewUser.SecureID = SecureID
                    NewUser.UserDesc = txtDesc.Text
                    NewUser.UserType = CInt(CurUserType)
                    NewUser.PinNum = txtPinNum.Text
                    NewUser.SuperSource = SuressVal

                    'Blank out fields based on a certain user type
                    Select Case CurUserType
                        Case UserTypes.PinPasswd
                            NewUser.Passwd = txtPasswd.Text
                            NewUser.HotpToken = ""
                            NewUser.HotpKey = ""
                        Case UserTypes.HotpTime
                            NewUser.Passwd = ""
                            NewUser.HotpToken = txtHotpToken.Text
                            NewUser.HotpKey = txtHotpKey.Text
                        Case Else
                            NewUser.Passwd = ""
                            NewUser.HotpToken = ""
                            NewUser.HotpKey = ""
                    End Select

                    'Figure out what really changed
                    If m_AreAdding Then
                        'Assume something will change
                        m_SettingsChanged = True
                        ' A new user has no baseline, so both the user record and the permissions
                        ' are written.
                        m_PermissionsChanged = True

                    Else
                        If m_SecureUser Is Nothing Then
                            'Assume something will change
                            m_SettingsChanged = True
                            ' With no original to compare against, both parts are treated as
                            ' changed, the same as when adding.
                            m_PermissionsChanged = True

                        Else
                            'Verify whether called items changed
                            If m_SecureUser.UserDesc <> NewUser.UserDesc Or
                                m_SecureUser.UserType <> NewUser.UserType Or
                                    m_SecureUser.PinNum <> NewUser.PinNum Or
                                        m_SecureUser.Passwd <> NewUser.Passwd Or
                                            m_SecureUser.HotpToken <> NewUser.HotpToken Or
                                                m_SecureUser.HotpKey <> NewUser.HotpKey Then

                                ' Recomputed rather than trusted. If the description was edited
                                ' and then typed back, this becomes False and the user record is
                                ' not rewritten. For a non-PinPasswd user, the password generated
                                ' in LoadData is blanked in NewUser, so it never counts as a
                                ' change.
                                m_SettingsChanged = True
                            Else
                                m_SettingsChanged = False
                            End If

                            'Verify whether called items changed
                            If (m_SecureUser.SuperSource <> NewUser.SuperSource) Then
                                ' Only raised here, never cleared; list check changes already set
                                ' the flag earlier.
                                m_PermissionsChanged = True
                            End If
                        End If
                    End If

                    ' Both flags can end up False after the recompute. Then no transaction is
                    ' opened and FuncOK stays True.
                    If (m_SettingsChanged Or m_PermissionsChanged) Then

                        'Begin a manual transaction
                        'Must occur before creating a secure user (to flag that new user id needed)
                        If Not dbAccess.Transaction_Begin(TranDB) Then
                            FuncOK = False

                        Else

                            ' Each later step checks FuncOK, so the first failure skips all
                            ' remaining writes and leads to the rollback below.
                            If (FuncOK) Then
                                ' A new user gets its ID row (type User, with the super-source
                                ' flag) before the user record that refers to it. An existing user
                                ' updates the flag only when permissions changed.
                                If (m_AreAdding) Then
                                    'make sure correct Secure ID type added
                                    If Not dbAccess.SecureIDS_Add(NewSecureID) Then
                                        FuncOK = False
                                    End If
                                ElseIf (m_PermissionsChanged) Then
                                    If Not dbAccess.SecureIDS_SetSuperSource(SecureID, SuressVal, NewListID) Then
                                        FuncOK = False
                                    End If
                                End If
                            End If

                            ' The user record and the secure stamp are written only when the
                            ' settings part changed.
                            If (m_SettingsChanged) Then
                                If (FuncOK) Then
                                    If Not dbAccess.SecureUsers_AddEdit(NewUser) Then
                                        FuncOK = False
                                    End If
                                End If

                                If (FuncOK) Then
                                    'Anytime any settings change, flag that we need to update the security stamp
                                    If Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureSource) Then
                                        FuncOK = False
                                    End If
                                End If
                            End If

                            ' SaveSourcePermissions reads the current checks in lvSource. This
                            ' also runs when adding, because both flags were forced True above.
                            If (m_PermissionsChanged) Then
                                If (FuncOK) Then
                                    If Not SaveSourcePermissions(SecureID, SuressVal, MapsWereAdded) Then
                                        FuncOK = False
                                    End If
                                End If
                            End If

                            If (FuncOK) Then
                                If (MapsWereAdded) Then
                                    ' Mappings are synchronized only when SaveSourcePermissions
                                    ' reported that a map write changed something.
                                    If Not dbAccess.Security_Synchronize_Mappings() Then
                                        FuncOK = False
                                    End If
                                End If
                            End If

                            If (FuncOK) Then
                                ' Runs on every successful save path, whether settings,
                                ' permissions or both changed.
                                If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                                    FuncOK = False
                                End If
                            End If

                            ' Any failed step undoes every write made in this transaction,
                            ' including the new ID row when adding.
                            If Not FuncOK Then
                                'Rollback all changes if the function ended with an error
                                Call dbAccess.Transaction_Rollback()

                            Else
                                'Complete the manual transaction
                                If Not dbAccess.Transaction_Commit() Then
                                    FuncOK = False

                                Else
                                    ' Set only after the commit succeeded, so callers see True
                                    ' only for data that was actually stored. The clone becomes
                                    ' the baseline, so a second OK compares against what was just
                                    ' saved.
                                    m_UserChanged = True
                                    m_SecureUser = NewUser.Clone()
                                End If

                            End If

                        End If

                    End If

                End If

            End If

            Return FuncOK

        Catch ex As Exception
            ' The transaction may still be open here, so it is rolled back using the name
            ' Transaction_Begin returned.
            FuncOK = False

            'In case the error occurs before the commit/rollback completed
            Call dbAccess.Transaction_Rollback(TranDB)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Resets the wait cursor on every exit, including early returns and exceptions.
            Me.Cursor = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Builds lists of group and channel permission rows for SecureID and writes each list in one
    ''' call. When the user is super source, or global destinations are hidden, all destinations
    ''' returned by the data layer are first granted and their keys recorded. Then, for a user who
    ''' is not super source, every other list row is written with DialAllowed set to its check
    ''' state, so unchecked rows get explicit deny rows. AnyMapsAdded becomes True if either write
    ''' reports a change.
    ''' </summary>
    Private Function SaveSourcePermissions(ByVal SecureID As Integer,
                                           ByVal SuperUser As Boolean,
                                           ByRef AnyMapsAdded As Boolean) As Boolean
        '------------------------------------------------------------------------------------
        'Save the Permission table values for this item
        'Do this carefully to avoid an extra delete/add if case of Superuser
        ' or of no allowed values
        '------------------------------------------------------------------------------------
        Dim FuncOK As Boolean
        Dim ItemCnt As Integer
        Dim uniqueKey, MacAddress, GroupID As String
        Dim ChannelNum As Integer
        Dim ItemKey, ChnlKey As String
        Dim IsSuper As Boolean
        Dim ItemSuper As Boolean
        Dim ChgsDone As Boolean
        Dim CurListItem As ListViewItem
        Dim CurListType As ListItemTypes
        Dim NewChan As dbPermChannel, NewGrp As dbPermGroup

        Dim AllowChannels As List(Of dbPermChannel) = Nothing
        Dim AllowGroups As List(Of dbPermGroup) = Nothing
        Dim AddedKeys As HashSet(Of String)

        Dim SourceChannels As List(Of dbSecureChannel) = Nothing
        Dim SourceGroups As List(Of dbSecureGroup) = Nothing

        Try

            FuncOK = True
            AnyMapsAdded = False
            ChgsDone = False
            ' Holds the list keys already granted in the first phase, so the list walk below does
            ' not write a second row for them.
            AddedKeys = New HashSet(Of String)
            AllowChannels = New List(Of dbPermChannel)
            AllowGroups = New List(Of dbPermGroup)

            'if user is superuser (or we are hiding global items),
            ' then there will not be an explicit permission 
            ' for them to be able to dial everyone
            ' however, user needs permission to call into to everyone

            If (SuperUser) Or (m_HideGlobal) Then

                ' False for a super-source user, which is the same argument FillSourceList uses.
                ' True when only m_HideGlobal led into this branch.
                IsSuper = Not SuperUser

                'get the groups first to add
                If Not dbAccess.SecureGroups_GetAll(IsSuper, SourceGroups) Then
                    FuncOK = False
                Else
                    If SourceGroups.Count > 0 Then

                        For ItemCnt = 0 To SourceGroups.Count - 1
                            GroupID = SourceGroups(ItemCnt).GroupID
                            ' An empty GroupID still adds an allow row, but produces no key; the
                            ' list walk then does not skip that group.
                            ItemKey = BuildGroupKey(GroupID)

                            'add line as long as it's dialable
                            NewGrp = New dbPermGroup
                            NewGrp.GroupID = GroupID
                            NewGrp.SecureID = SecureID
                            NewGrp.DialAllowed = True
                            AllowGroups.Add(NewGrp)

                            If Len(ItemKey) > 0 Then
                                AddedKeys.Add(ItemKey)
                            End If
                        Next

                    End If
                End If

                If Not dbAccess.SecureChannels_GetAll(IsSuper, SourceChannels) Then
                    FuncOK = False
                Else
                    If SourceChannels.Count > 0 Then

                        For ItemCnt = 0 To SourceChannels.Count - 1
                            MacAddress = SourceChannels(ItemCnt).MacNum
                            ChannelNum = SourceChannels(ItemCnt).Channel
                            ItemKey = BuildChannelKey(MacAddress, ChannelNum)

                            'add line as long as it's dialable
                            NewChan = New dbPermChannel
                            NewChan.MacNum = MacAddress
                            NewChan.Channel = ChannelNum
                            NewChan.SecureID = SecureID
                            NewChan.DialAllowed = True
                            AllowChannels.Add(NewChan)

                            If Len(ItemKey) > 0 Then
                                AddedKeys.Add(ItemKey)
                            End If
                        Next

                    End If
                End If

            End If

            ' A super-source user's rows are not walked; every allowed row was already built
            ' above.
            If (Not SuperUser) Then
                For Each LVItem As ListViewItem In lvSource.Items
                    ItemKey = LVItem.Name
                    ' For example, with m_HideGlobal on, a key that already came back from the
                    ' data layer above is skipped here, so the first-phase allow row wins.
                    If (Not AddedKeys.Contains(ItemKey)) Then
                        ' The type Tag set by FillSourceList decides whether the row is written as
                        ' a group or a channel. Any other value writes nothing.
                        CurListType = CType(Val(LVItem.SubItems(chSrcType.Index).Tag), ListItemTypes)
                        ' Super rows are always allowed, even though lvSource_ItemCheck already
                        ' keeps them checked.
                        ItemSuper = SourceListItemIsSuper(LVItem) Or
                                    LVItem.Checked
                        If (CurListType = ListItemTypes.TypeAudio) Then
                            ' The group ID is read from the code column text, which FillSourceList
                            ' filled with GroupID.
                            GroupID = LVItem.SubItems(chSrcCode.Index).Text
                            If Len(GroupID) > 0 Then
                                NewGrp = New dbPermGroup
                                NewGrp.GroupID = GroupID
                                NewGrp.SecureID = SecureID
                                NewGrp.DialAllowed = ItemSuper
                                AllowGroups.Add(NewGrp)
                            End If
                        ElseIf (CurListType = ListItemTypes.TypeChnlDst) Then
                            MacAddress = ""
                            ChannelNum = 0
                            ' The MAC and channel come from the row's Name key. A key that does
                            ' not parse is skipped with no row and no error.
                            If ExtractChannelInfo(ItemKey, MacAddress, ChannelNum) Then
                                NewChan = New dbPermChannel
                                NewChan.MacNum = MacAddress
                                NewChan.Channel = ChannelNum
                                NewChan.SecureID = SecureID
                                NewChan.DialAllowed = ItemSuper
                                AllowChannels.Add(NewChan)
                            End If
                        End If
                    End If
                Next
            End If

            'write all the individual group perms
            If FuncOK AndAlso (AllowGroups.Count > 0) Then
                ' Skipped when the list is empty, so a user with no rows causes no group write.
                ' Only the group call passes the SecureTypes.User argument.
                If Not dbAccess.SecureGroupMaps_SetPermByID(SecureID, SecureTypes.User, AllowGroups, ChgsDone) Then
                    FuncOK = False
                Else
                    ' ChgsDone is reused by the channel call below, so AnyMapsAdded is latched
                    ' here and is not cleared by a later False.
                    If ChgsDone Then AnyMapsAdded = True
                End If
            End If

            'write all the individual channel perms
            If FuncOK AndAlso (AllowChannels.Count > 0) Then
                If Not dbAccess.SecureChannelMaps_SetPermByID(SecureID, AllowChannels, ChgsDone) Then
                    FuncOK = False
                Else
                    If ChgsDone Then AnyMapsAdded = True
                End If
            End If

            Return FuncOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The globe picture follows the scaler's image size. It is called from ScaleControl after the
    ''' factor changes.
    ''' </summary>
    Private Sub SetupButtonImages()
        '----------------------------------------------------------
        'change the large/small images based on the current scaling
        '----------------------------------------------------------
        Try

            If m_Scaler.UseLargeImages Then
                pbSuperSource.Image = My.Resources.GlobeLarge
            Else
                pbSuperSource.Image = My.Resources.GlobeSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Prepares the controls before any data is loaded. It builds the image list if ScaleControl
    ''' has not already done so, and sets fixed lengths for the description and HOTP boxes. PIN and
    ''' password lengths and the default user type come from the system settings. The type combo is
    ''' filled with the UserTypes values this tool allows, and the system default is selected, or
    ''' the first entry if the default is not offered.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim FuncOK As Boolean
        Dim ItemCnt, WorkInt As Integer
        Dim WorkStr As String
        Dim IsEnabled As Boolean
        Dim WorkType As UserTypes
        Dim EnumVals As Array
        Dim SysObj As dbSecureSystem = Nothing

        Try

            FuncOK = True

            'Verify defaults set
            If (lvSource.SmallImageList Is Nothing) Then
                ' ScaleControl may already have built the list; it is built here only if none
                ' exists yet.
                If Not BuildImageList() Then FuncOK = False
            End If

            txtDesc.MaxLength = 30
            txtHotpToken.MaxLength = 50
            txtHotpKey.MaxLength = 100

            'load the system security settings
            If Not dbAccess.SecureSystem_GetItem(SysObj) Then
                FuncOK = False

                'Fill with an error value
                txtPinNum.MaxLength = 4
                txtPasswd.MaxLength = 4
                WorkType = CType(0, UserTypes)
            Else
                'Load max lengths
                txtPinNum.MaxLength = SysObj.PinLength
                txtPasswd.MaxLength = SysObj.PasswdLength
                WorkType = CType(SysObj.DefUserType, UserTypes)
            End If

            'Only allow a certain subset
            cboUserType.Items.Clear()
            ' Every enum value is tried in order. A value is skipped when it is negative, has no
            ' description, or AllowSecureUserType rejects it. ItemVal keeps the numeric enum
            ' value, so skipped values leave gaps in the combo's numbering but not in the stored
            ' values.
            EnumVals = System.Enum.GetValues(GetType(UserTypes))
            If EnumVals.Length > 0 Then
                For ItemCnt = 0 To EnumVals.Length - 1
                    WorkInt = -1
                    WorkStr = ""
                    WorkInt = CInt(EnumVals(ItemCnt))
                    WorkStr = DeviceInfo.GetUserTypeDesc(CType(WorkInt, UserTypes))
                    If ((WorkInt >= 0) And (Len(WorkStr) > 0)) Then
                        'Enumeration values must be directly accessed later for user settings
                        ' and so we cannot leave out holes in the enumeration.  So, on a case
                        'by case basis, just remove the ones we don't support for this tool
                        If modVIPTool.AllowSecureUserType(CType(WorkInt, UserTypes)) Then
                            cboUserType.Items.Add(New clsItemForList(WorkInt, WorkStr))
                            ' Setting SelectedIndex raises cboUserType_SelectedIndexChanged. That
                            ' updates which inputs are visible, while m_IgnoreClicks keeps it from
                            ' marking a change.
                            If WorkInt = WorkType Then
                                cboUserType.SelectedIndex = cboUserType.Items.Count - 1
                            End If
                        End If
                    End If
                Next
            End If
            ' If the system default is not offered, the first allowed type is selected. With an
            ' empty combo nothing is selected, and VerifyData blocks saving.
            If (cboUserType.Items.Count > 0) AndAlso (cboUserType.SelectedIndex < 0) Then
                cboUserType.SelectedIndex = 0
            End If

            Return FuncOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A super-source user can dial every destination, so the list and the All/None buttons are
    ''' hidden and the globe picture is shown instead. The list keeps its rows and check states
    ''' while hidden.
    ''' </summary>
    Private Function SetupSuperSource() As Boolean
        '----------------------------------------------
        ' adjust gui if dialing everyone
        '----------------------------------------------
        Dim IsSuper As Boolean

        Try
            IsSuper = chkSuperSource.Checked

            pbSuperSource.Visible = IsSuper
            lvSource.Visible = Not IsSuper

            cmdAllSource.Visible = Not IsSuper
            cmdNoneSource.Visible = Not IsSuper

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A row counts as super when the image index stored in its chSrcImg Tag by FillSourceList
    ''' equals 2. The row itself is not modified despite ByRef. On an exception it returns False.
    ''' </summary>
    Private Function SourceListItemIsSuper(ByRef lvItem As ListViewItem) As Boolean
        'gets the state of a super dest (which replaces check box)

        Dim IsSuper As Boolean

        Try
            IsSuper = False

            'Check if global dialing allowed
            If CInt(Val(lvItem.SubItems(chSrcImg.Index).Tag)) = 2 Then
                IsSuper = True
            End If

            Return IsSuper

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsSuper
        End Try
    End Function

    ''' <summary>
    ''' Checks the inputs in a fixed order, and each check runs only if no earlier one produced a
    ''' message, so the first failure wins. Trimmed or fixed-up text is written back into the boxes.
    ''' On failure it shows one message box, sets MsgShown so SaveData's caller shows no second
    ''' message, and focuses the offending control when it is enabled and visible. It returns True
    ''' only when every check passed.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        'Verify data called to be put in the database
        Dim FuncOK As Boolean
        Dim MsgStr As String
        Dim MsgTitle As String
        Dim SecureID As Integer
        Dim WorkStr As String
        Dim UseControl As Control = Nothing
        Dim CurUserType As UserTypes
        Dim PinLen As Integer
        Dim PassLen As Integer
        Dim IsUsed As Boolean
        Dim SysObj As dbSecureSystem = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            FuncOK = False
            MsgShown = False

            MsgStr = ""
            MsgTitle = ""

            'Get retrieval values for checking
            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'id
                SecureID = CInt(Val(txtSecureID.Text))
                ' IDs below 8 are rejected. An empty box reads as 0 through Val and fails here.
                ' The message depends on whether the ID was generated (adding) or loaded
                ' (editing).
                If SecureID < 8 Then
                    If m_AreAdding Then
                        MsgStr = "A Security ID could not be generated for this user."
                    Else
                        MsgStr = "The Security ID could not be detected for this user."
                    End If
                End If
            End If

            'Get retrieval values for checking
            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'system settings
                If Not dbAccess.SecureSystem_GetItem(SysObj) Then
                    MsgStr = "Unable to retrieve the settings needed for data verification."
                    MsgTitle = "Data Error"
                Else
                    PinLen = SysObj.PinLength
                    PassLen = SysObj.PasswdLength

                    ' Zero lengths would make every PIN or password check fail, so a zero length
                    ' is reported as invalid system settings before those checks run.
                    If (PinLen = 0 Or PassLen = 0) Then
                        MsgStr = "The default global security settings required for users are invalid."
                    End If
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'Description
                WorkStr = modUtility.FixStringForTool(txtDesc.Text)
                ' The fixed-up description replaces the typed text, so the value saved is the one
                ' that was checked.
                txtDesc.Text = WorkStr
                If Len(WorkStr) = 0 Then
                    MsgStr = "A valid description is required for this user."
                    UseControl = txtDesc
                ElseIf Not dbAccess.SecureUsers_CheckDescUsed(SecureID, WorkStr, IsUsed) Then
                    MsgStr = "Unable to check the validity of the entered description."
                    MsgTitle = "Data Error"
                    UseControl = txtDesc
                ElseIf (IsUsed) Then
                    MsgStr = "The description that was entered is already being used."
                    MsgTitle = "Duplicate Description"
                    UseControl = txtDesc
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'Type
                If (cboUserType.SelectedIndex < 0) Then
                    MsgStr = "A valid User Type must be selected for this user."
                    UseControl = cboUserType
                Else
                    ' CurUserType is set only here; every later check that reads it runs only if
                    ' this step passed.
                    CurUserType = CType(DirectCast(cboUserType.SelectedItem, clsItemForList).ItemVal, UserTypes)
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'PIN number
                WorkStr = Trim(txtPinNum.Text)
                txtPinNum.Text = WorkStr
                ' For example, with PinLen 4, " 1234 " trims to "1234" and passes the length test,
                ' while "123" fails with "A valid 4 digit PIN number is required for this user."
                If Len(WorkStr) <> PinLen Then
                    MsgStr = "A valid " & CStr(PinLen) & " digit PIN number is required for this user."
                    UseControl = txtPinNum
                ElseIf Not AllDigits(WorkStr) Then
                    MsgStr = "A valid " & CStr(PinLen) & " digit PIN number is required for this user."
                    UseControl = txtPinNum
                ElseIf Not dbAccess.SecureUsers_CheckPinUsed(SecureID, WorkStr, IsUsed) Then
                    MsgStr = "Unable to check the validity of the entered PIN number."
                    MsgTitle = "Data Error"
                    UseControl = txtPinNum
                ElseIf (IsUsed) Then
                    MsgStr = "The PIN number that was entered is already being used."
                    MsgTitle = "Duplicate PIN Number"
                    UseControl = txtPinNum
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'Check if this user type has a password
                WorkStr = Trim(txtPasswd.Text)
                txtPasswd.Text = WorkStr
                ' Only PinPasswd users need a password of exactly PassLen digits. For other types
                ' the box is still trimmed, but SaveData stores an empty password.
                If (CurUserType = UserTypes.PinPasswd) Then
                    If Len(WorkStr) <> PassLen Then
                        MsgStr = "A valid " & CStr(PassLen) & " digit password is required for this user."
                        UseControl = txtPasswd
                    ElseIf Not AllDigits(WorkStr) Then
                        MsgStr = "A valid " & CStr(PassLen) & " digit password is required for this user."
                        UseControl = txtPasswd
                    End If
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'Check if this user type has an HOTP token
                WorkStr = Trim(txtHotpToken.Text)
                txtHotpToken.Text = WorkStr
                ' Only HotpTime users need a non-empty alphanumeric token. For other types the box
                ' is trimmed but not checked.
                If (CurUserType = UserTypes.HotpTime) Then
                    If Len(WorkStr) = 0 Then
                        MsgStr = "A valid HOTP token is required for this user."
                        UseControl = txtHotpToken
                    ElseIf Not AllAlphanumeric(WorkStr) Then
                        MsgStr = "The HOTP token must contain only alphanumeric characters."
                        UseControl = txtHotpToken
                    End If
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                'Check if this user type has an HOTP key
                WorkStr = Trim(txtHotpKey.Text)
                txtHotpKey.Text = WorkStr
                ' The key must be non-empty hex for HotpTime users, matching the key press filter
                ' on txtHotpKey.
                If (CurUserType = UserTypes.HotpTime) Then
                    If Len(WorkStr) = 0 Then
                        MsgStr = "A valid HOTP key is required for this user."
                        UseControl = txtHotpKey
                    ElseIf Not AllHexDigits(WorkStr) Then
                        MsgStr = "The HOTP key must contain only hex digits (0-9, A-F)."
                        UseControl = txtHotpKey
                    End If
                End If
            End If

            If Len(MsgStr) = 0 And (Not MsgShown) Then
                FuncOK = True
            Else
                'report error if needed
                If (Not MsgShown) Then
                    ' Tells cmdOK_Click that the user has already been told, so its generic
                    ' failure message is suppressed.
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    If Len(MsgTitle) = 0 Then
                        MsgTitle = "Invaid Data"
                    End If
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, MsgTitle)
                End If

                'set focus if ok
                If UseControl IsNot Nothing Then
                    ' Hidden boxes are not focused; for example, txtPasswd is hidden unless the
                    ' type is PinPasswd.
                    If (UseControl.Enabled) And (UseControl.Visible) Then
                        UseControl.Focus()
                    End If
                End If

            End If

            Return FuncOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On an exception FuncOK is returned as it stands, which is False unless every check
            ' had already passed.
            Return FuncOK
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
