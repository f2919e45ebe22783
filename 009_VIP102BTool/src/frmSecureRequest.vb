' Lists the devices that a tracker has queued for approval after secure communications with them
' failed, and lets the user keep them secure or switch them to standard communications, either all
' at once or row by row with checkboxes. On load, the MACs come from Tracker and are matched to
' database box and device-type records, falling back to the tracker's own source record. Each
' choice ends in SaveChanges, which hands secure-comm records to Tracker.SetItemsAskedUnsecure,
' stores the returned MACs in ChangedMacs and closes the form. On close, the tracker's approval
' queue is cleared, and the main form refreshes if any MAC changed. Tracker, AllowMissing and
' AllowReprompt need to be set before the form loads, because Load reads Tracker at once.
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipShell

Friend Class frmSecureRequest
    ''' <summary>
    ''' Indexes into lv1's small image list; BuildImageList adds the lock image first and the error
    ''' image second, so these values must follow that order.
    ''' </summary>
    Private Const LOCK_ICON As Integer = 0
    Private Const ERROR_ICON As Integer = 1
    ''' <summary>
    ''' True while in checkbox mode; SetupForCustom sets it, and the Secure and Standard buttons and
    ''' BuildImageList branch on it.
    ''' </summary>
    Private m_Custom As Boolean = False
    Private m_Scaler As New GuiScaler
    Private ListSorter As clsListViewSorter

    ''' <summary>
    ''' Passed unchanged to Tracker.SetItemsAskedUnsecure when saving.
    ''' </summary>
    Public Property AllowMissing As Boolean = False
    ''' <summary>
    ''' When True, rows kept secure are left out of the records sent to the tracker; only rows
    ''' switched to standard are written.
    ''' </summary>
    Public Property AllowReprompt As Boolean = False
    Public Property Tracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Holds the MACs the tracker reports as changed by SaveChanges; the close handler refreshes
    ''' the main form only if it is non-empty.
    ''' </summary>
    Public Property ChangedMacs As HashSet(Of String) = Nothing

    ''' <summary>
    ''' Runs when the form scales for display DPI; the new factor is recorded first so the button
    ''' images and list icons are rebuilt at the matching size.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            GuiScaler.ScaleListViewColumns(lv1, factor)
            SetupButtonImages()
            BuildImageList()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSecureRequest_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' A fresh empty set on each load lets the close handler read Count even when the user
            ' cancels without saving.
            ChangedMacs = New HashSet(Of String)
            Me.Icon = My.Resources.LockIcon
            ListSorter = New clsListViewSorter()
            ' The form opens in the simple two-button mode; LoadDevices must run before SetMessage
            ' because the message counts the list rows.
            SetupForCustom(False)
            LoadDevices()
            SetMessage()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSecureRequest_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            'Clear the devices that we can't set unsecure
            If (Tracker IsNot Nothing) Then Tracker.ClearMacsForApproval()
            If (ChangedMacs.Count > 0) Then frmMaine.DefInstance.RefreshSecureComm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Cancels the operation and closes the form
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCustom_Click(sender As Object, e As EventArgs) Handles cmdCustom.Click
        Try
            SetupForCustom(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Checks every item, or keeps every device secure
    Private Sub cmdSecure_Click(sender As Object, e As EventArgs) Handles cmdSecure.Click
        Try
            'Check every item, or just save changes (which will mark them as secure)
            If (m_Custom) Then
                For Each Item As ListViewItem In lv1.Items
                    Item.Checked = True
                Next
            Else
                'Save the changes and close
                SaveChanges(False, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Unchecks every item, or sets every device to standard
    Private Sub cmdStandard_Click(sender As Object, e As EventArgs) Handles cmdStandard.Click
        Try
            ' In checkbox mode this only unticks every row; otherwise every device is saved with
            ' UseSecure = False.
            If (m_Custom) Then
                For Each Item As ListViewItem In lv1.Items
                    Item.Checked = False
                Next
            Else
                'Save the changes and close
                SaveChanges(False, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdContinue_Click(sender As Object, e As EventArgs) Handles cmdContinue.Click
        Try
            'Save the changes and close
            SaveChanges(True, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            'Use our custom sort algorithm
            If (e.Column = chAddr.Index) Then
                'The normal sort does not cut it here.
                ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
            Else
                'Sort on the column clicked
                ListSorter.SortOnColumnClick(lv1, e.Column)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lv1.ItemChecked
        Try
            ' Unticked rows show the error icon and ticked rows the lock icon, so the icon follows
            ' the chosen setting.
            e.Item.ImageIndex = If(e.Item.Checked = False, ERROR_ICON, LOCK_ICON)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Icons are built only in checkbox mode. In normal mode ScaledImgLst stays Nothing and the
    ''' Finally block clears lv1's image list, so rows show no icons. Returns False only when an
    ''' exception occurs.
    ''' </summary>
    Private Function BuildImageList() As Boolean
        Dim ImgListCtl As ImageList = Nothing
        Dim ScaledImgLst As ImageList = Nothing
        Try
            BuildImageList = True
            If (m_Custom) Then
                'This image list is for controls with a background color of 255,255,255
                ImgListCtl = New ImageList
                ImgListCtl.ColorDepth = ColorDepth.Depth32Bit 'Crisper image in this format
                ImgListCtl.TransparentColor = Color.Transparent
                'Setup the images
                If (m_Scaler.UseLargeImages) Then
                    ImgListCtl.ImageSize = New Size(32, 32)
                    ImgListCtl.Images.Add(My.Resources.LockClosedLarge)
                    ImgListCtl.Images.Add(My.Resources.ErrorInfoLarge)
                Else
                    ImgListCtl.ImageSize = New Size(16, 16)
                    ImgListCtl.Images.Add(My.Resources.LockClosedSmall)
                    ImgListCtl.Images.Add(My.Resources.ErrorInfoSmall)
                End If
                'Scale it
                ScaledImgLst = m_Scaler.ScaleImageListByCurrent(ImgListCtl, True, True)
            End If
        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString)
        Finally
            'Keep the reference
            lv1.SmallImageList = ScaledImgLst
        End Try
    End Function

    ''' <summary>
    ''' Fills lv1 with one unticked row per MAC the tracker has queued. Returns False when there is
    ''' no tracker, when Boxes_GetAll fails or on an exception. A failed box query still lists every
    ''' MAC, using the tracker's record or the bare MAC.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim BoxMac As String = Nothing
        Dim BoxName As String
        Dim IpAddr As String
        Dim IpAddrSeq As String
        Dim DevTypeDesc As String
        Dim LVI As ListViewItem
        Dim dbRec As dbBox
        Dim MacSearch As HashSet(Of String)
        Dim Conditions As BoxConditions
        Dim dbDevList As Dictionary(Of Integer, dbDevType) = Nothing
        Dim dbBoxList As Dictionary(Of String, dbBox) = Nothing

        Try
            LoadDevices = True
            lv1.BeginUpdate()
            ' The sorter is removed while refilling so items are not re-sorted on each Add; a
            ' column click sets it again.
            lv1.ListViewItemSorter = Nothing

            'clear out the existing items
            lv1.Items.Clear()

            If (Tracker Is Nothing) Then
                'Nothing to load
                LoadDevices = False
            Else
                'Get the items for approval
                MacSearch = Tracker.GetMacsForApproval()
                If (MacSearch IsNot Nothing) AndAlso (MacSearch.Count > 0) Then

                    'Setup the conditions for getting the box info
                    Conditions = New BoxConditions
                    Conditions.SelectedMacs = MacSearch
                    ' Ignored boxes are included so every queued MAC can find its database record.
                    Conditions.IncludeIgnored = True

                    'Get the boxes and dev types
                    dbAccess.DevTypes_GetAll(dbDevList)
                    If (dbAccess.Boxes_GetAll(dbBoxList, Conditions) = False) Then
                        LoadDevices = False
                    End If

                    For Each BoxMac In MacSearch
                        dbRec = Nothing
                        BoxName = ""
                        IpAddr = ""
                        IpAddrSeq = ""
                        DevTypeDesc = ""

                        If (dbBoxList IsNot Nothing) Then
                            ' A database record is preferred when one exists for this MAC.
                            If (dbBoxList.ContainsKey(BoxMac)) Then dbRec = dbBoxList(BoxMac)
                        End If

                        ' Falls back to the record the tracker holds for this MAC when the
                        ' database has none or the query failed.
                        If (dbRec Is Nothing) Then dbRec = Tracker.GetSourceRec(BoxMac)
                        If (dbRec IsNot Nothing) Then
                            'Create types strings
                            Dim TypeID As Integer = dbRec.DevType
                            Dim DevTypeRec As dbDevType
                            If ((dbDevList IsNot Nothing) AndAlso (dbDevList.ContainsKey(TypeID))) Then
                                DevTypeRec = dbDevList(TypeID)
                                DevTypeDesc = DevTypeRec.Description
                                ' The type column stays blank when the type ID is not in the
                                ' device-type list.
                                DevTypeDesc = DEVINFO.BuildDevTypeDesc(DevTypeDesc, TypeID, dbRec.OneWayFlag)
                            End If
                            BoxName = dbRec.BoxName
                            IpAddr = dbRec.IPAddr
                            IpAddrSeq = DeviceSupport.BuildIPSeq(IpAddr)
                            ' The sequence string is built from the raw address before an
                            ' undefined address is blanked for display.
                            If (DeviceSupport.IsDefinedAddress(IpAddr) = False) Then IpAddr = ""
                        End If

                        'Build the name to use
                        If (Len(BoxName) = 0) Then
                            ' Example: a MAC with no name in either record shows the MAC itself as
                            ' the row text.
                            BoxName = BoxMac
                        End If

                        'Add this item to the list
                        LVI = New ListViewItem(BoxName)
                        ' The item Name carries the MAC; SaveChanges reads it back as the record
                        ' key.
                        LVI.Name = BoxMac
                        LVI.Checked = False
                        LVI.ImageIndex = ERROR_ICON
                        LVI.SubItems.Add(BoxMac)
                        LVI.SubItems.Add(IpAddr)
                        ' Relies on chAddr.Index matching the position at which the address
                        ' subitem was just added.
                        LVI.SubItems(chAddr.Index).Tag = IpAddrSeq
                        LVI.SubItems.Add(DevTypeDesc)
                        lv1.Items.Add(LVI)
                    Next
                End If
            End If

            'resize column 3 (device type) to allow for the remaining space.
            lv1.Columns(chType.Index).Width = -2
            Exit Function

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadDevices = False
        Finally
            lv1.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' IsCustom True takes each row's checkbox; otherwise UseSecure is applied to every row. The
    ''' tracker's result replaces ChangedMacs.
    ''' </summary>
    Private Sub SaveChanges(IsCustom As Boolean, UseSecure As Boolean)
        Dim IsChecked As Boolean
        Dim DbRec As dbBoxSecureComm
        Dim DbRecs As List(Of dbBoxSecureComm)
        Try
            Me.Cursor = Cursors.WaitCursor

            'Create the records that we are going to mark as ask unsecure
            If (ChangedMacs Is Nothing) Then
                ChangedMacs = New HashSet(Of String)
            Else
                ChangedMacs.Clear()
            End If

            If (Tracker IsNot Nothing) Then
                DbRecs = New List(Of dbBoxSecureComm)
                'Save changes for each item in the list
                For Each LVI As ListViewItem In lv1.Items
                    Dim dbMAC As String = LVI.Name
                    If (IsCustom) Then
                        IsChecked = LVI.Checked
                    Else
                        IsChecked = UseSecure
                    End If

                    ' Example: three rows, two ticked, AllowReprompt True: only the unticked row
                    ' is sent, with UseSecure False. With AllowReprompt False, all three are sent.
                    If (IsChecked = False) Or (IsChecked And Me.AllowReprompt = False) Then
                        DbRec = New dbBoxSecureComm
                        DbRec.MacNum = dbMAC
                        DbRec.UseSecure = IsChecked
                        ' Every record sent is flagged as having been asked about unsecure use.
                        DbRec.AskedUnsecure = True
                        DbRecs.Add(DbRec)
                    End If
                Next

                ' Runs even when DbRecs is empty, so the tracker always gets the call when Tracker
                ' is set.
                ChangedMacs = Tracker.SetItemsAskedUnsecure(DbRecs, Me.AllowMissing)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The Finally block restores the cursor and closes the form even if saving throws; the
            ' close handler then clears the tracker's queue.
            Me.Cursor = Cursors.Default
            Me.Close()
        End Try
    End Sub

    Private Sub SetMessage()
        Try
            Dim Count As Integer = lv1.Items.Count
            Dim Msg As String
            ' Example: 3 rows give "...with the following 3 devices."; an empty list still gets
            ' the plural wording.
            Select Case Count
                Case 0
                    Msg = "Secure communications failed with the following devices."
                Case 1
                    Msg = "Secure communications failed with the following device."
                Case Else
                    Msg = "Secure communications failed with the following " & Count & " devices."
            End Select
            Msg = Msg & vbCrLf & "The use of standard communications may be required to continue."
            lblMessage.Text = Msg
            lblMessage.ForeColor = FAIL_COLOR
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages) Then
                cmdSecure.Image = My.Resources.LockClosedLarge
                cmdStandard.Image = My.Resources.ErrorInfoLarge
                cmdCustom.Image = My.Resources.CheckBoxLarge
            Else
                cmdSecure.Image = My.Resources.LockClosedSmall
                cmdStandard.Image = My.Resources.ErrorInfoSmall
                cmdCustom.Image = My.Resources.CheckBoxSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only Load calls this with False; once the Custom button is hidden, the form stays in
    ''' checkbox mode until it closes.
    ''' </summary>
    Private Sub SetupForCustom(IsCustom As Boolean)
        Try
            m_Custom = IsCustom
            If (IsCustom) Then
                'Setup the buttons for custom mode
                cmdSecure.Text = "All (Secure)"
                cmdStandard.Text = "None (Standard)"
                cmdCustom.Visible = False
                cmdContinue.Visible = True
                lv1.CheckBoxes = True
                ' The icon list is needed only now that rows carry checkboxes tied to the lock and
                ' error images.
                BuildImageList()
            Else
                'Setup the button for normal mode
                cmdSecure.Text = "Remain Secure"
                cmdStandard.Text = "Use Standard"
                cmdCustom.Visible = True
                cmdContinue.Visible = False
                lv1.CheckBoxes = False
                ' Removing the image list matches the empty list BuildImageList gives outside
                ' checkbox mode.
                lv1.SmallImageList = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
