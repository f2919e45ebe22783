Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports VoipDataAccess.DataSupport
Imports System.Collections.Generic
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Lists devices referenced in the database but missing from the latest scan and shows each one's
''' remaining references. Checked devices are deleted inside one multi-transaction.
''' </summary>
Friend Class frmDeviceCleanup

    'device list columns
    Const DevCol As Integer = 0
    Const NameCol As Integer = 1
    Const TypeCol As Integer = 2

    'detail list columns
    Const ItemCol As Integer = 0
    Const CodeCol As Integer = 1
    Const DescCol As Integer = 2

    Private m_AnyRemoved As Boolean  'if any items were removed, some should be resynchronized
    Private m_IgnoreClicks As Boolean  'skip adding and remove function during list controls
    Private DeviceSorter As clsListViewSorter
    Private DetailSorter As clsListViewSorter

    'list of MAC addresses already added to list
    Private m_AddedMacs As Dictionary(Of String, String)

    ''' <summary>
    ''' Scales column widths along with the form when it is scaled for font or DPI. Errors are
    ''' logged and ignored, so a scaling problem does not stop the form from opening.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(Me.lvDevices, factor)
            GuiScaler.ScaleListViewColumns(Me.lvDetails, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            'ignore errors here
        End Try
    End Sub

    Private Sub frmDeviceCleanup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' While m_IgnoreClicks is True, lvDevices_ItemChecked does nothing, so check changes
            ' made by code do not move the selection.
            m_IgnoreClicks = True
            m_AnyRemoved = False
            Me.Icon = My.Resources.BoxGray

            DeviceSorter = New clsListViewSorter
            DetailSorter = New clsListViewSorter
            FillDeviceList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Set True only after a batch whose multi-transaction ended successfully removed at least one
    ''' row. The Load handler resets it to False.
    ''' </summary>
    Public Property AnyRemoved() As Boolean
        Get
            Return m_AnyRemoved
        End Get
        Set(ByVal value As Boolean)
            m_AnyRemoved = value
        End Set
    End Property

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            ' Without this flag, each row checked here would become selected, and
            ' lvDevices_SelectedIndexChanged would reload the details from the database for every
            ' row.
            m_IgnoreClicks = True
            'check all the devices in the list
            Dim lvi As ListViewItem

            ' The Finally below still clears m_IgnoreClicks after this early exit.
            If lvDevices.CheckedItems.Count = lvDevices.Items.Count Then
                Exit Sub
            End If

            Try
                lvDevices.BeginUpdate()
                For Each lvi In lvDevices.Items
                    If Not lvi.Checked Then
                        lvi.Checked = True
                    End If
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                lvDevices.EndUpdate()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            'close the form
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        'this one is tricky, loop through every checked item:
        'ask user if they are sure
        'begin transaction (only 1 allowed, so we can't do this by loopng in every function)

        'call each DelDevice function, within loop, send device name (the top level item).
        '          accumulate cleanupflags in transaction
        'loop ends.
        'end batch.

        'process special device flags.

        'rebuild list if necessary
        Dim DevName As String = ""
        Dim DevMac As String
        Dim SelectedIndex As Integer
        Dim FailedOne As Boolean = False
        Dim SaveOK As Boolean
        Dim SelectedItem As ListViewItem = Nothing
        Dim CompleteFlags As VoipDataAccess.DataSupport.DataCleanupFlags
        Dim DevToRemove As List(Of ListViewItem)

        Try
            FailedOne = False
            ' With no rows there is nothing to delete, and no message is shown.
            If lvDevices.Items.Count = 0 Then
                Exit Sub
            End If

            ' Remember the selected row position before deleting, so a nearby row can be selected
            ' afterwards. -1 means nothing was selected.
            SelectedIndex = -1

            If lvDevices.SelectedIndices.Count > 0 Then
                SelectedIndex = lvDevices.SelectedIndices(0)
            End If

            ' Selection alone is not enough; only checked rows are deleted.
            If lvDevices.CheckedItems.Count = 0 Then
                MsgBox("Please select all the devices that you want to remove from the system.", MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If

            ' DefaultButton2 makes No the default, so pressing Enter does not delete anything.
            If MsgBox("All references to the selected devices will be removed from the system.  Devices should ONLY be removed if you are sure that they are no longer available or needed in your system." _
                      & vbNewLine & vbNewLine & "Are you sure you want to remove the selected devices?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Confirm Delete") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            Dim SecurityChanged As Boolean = False

            Cursor = Cursors.WaitCursor

            CompleteFlags = New VoipDataAccess.DataSupport.DataCleanupFlags  'cumulative setting of all flags used in all transactions
            DevToRemove = New List(Of ListViewItem)  'list of devices that need to be removed from the list afterwards

            'first, begin the multi-transaction
            If Not dbAccess.Transaction_MultiBegin() Then  'disposes transaction on completion
                'failed to BEGIN multi_transaction
                FailedOne = True
                ' The outer Finally still runs after this Exit Sub, so the cursor is restored and
                ' the error message is shown.
                Exit Sub
            End If

            'begin inner try block so that transaction_multi_end can be called in "finally" clause
            Try
                'examine every selected device one at a time, and
                '     with its own transaction instance (required).
                For Each lvi As ListViewItem In lvDevices.Items
                    If lvi.Checked Then
                        'delete this one found in the list
                        Try
                            SelectedItem = lvi
                            DevName = ""
                            SaveOK = True
                            DevMac = lvi.Name
                            ' Work on a separate flags object for this device. CompleteFlags is
                            ' only replaced after Transaction_Commit succeeds, so a device that
                            ' rolls back or throws leaves the accumulated flags as they stood
                            ' after the last committed device.
                            Dim TempFlags As DataCleanupFlags = CompleteFlags.Clone()

                            ' Each checked device gets its own transaction within the
                            ' multi-transaction. If it cannot begin, the device counts as failed
                            ' and the loop moves on to the next checked device.
                            If Not dbAccess.Transaction_Begin(DevName) Then
                                SaveOK = False
                            Else

                                'save this one device's information
                                If SaveOK Then
                                    'call the Master function for this device
                                    If Not dbAccess.Devices_RemoveDataGlobal(DevMac, TempFlags) Then
                                        SaveOK = False
                                    End If
                                End If

                                If Not SaveOK Then
                                    'if the global clearDeviceInfo function failed,
                                    '   then abort the transaction and remember that there was a problem
                                    dbAccess.Transaction_Rollback()
                                Else
                                    'commit the changes, (or reverse them)
                                    If Not dbAccess.Transaction_Commit() Then
                                        'if a problem committing the changes (or database writes failed)
                                        SaveOK = False
                                    Else
                                        'successful commit
                                        'remember to remove this from the list later.
                                        DevName = ""
                                        ' Rows are only collected here. They are removed after
                                        ' Transaction_MultiEnd succeeds, so the list never loses a
                                        ' device while the batch is still open.
                                        DevToRemove.Add(lvi)
                                        'accumulate any flags that are changed in the complete flags variable
                                        CompleteFlags = TempFlags.Clone()
                                        ' SecurityChanged is only ever set, never cleared. One
                                        ' committed device that touched security is enough to run
                                        ' Security_Synchronize once after the loop.
                                        If CompleteFlags.SecurityChanged Then SecurityChanged = True
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' Any exception for this device marks it failed and rolls back its
                            ' transaction. The loop still continues with the remaining checked
                            ' devices.
                            SaveOK = False
                            'if we saved succsefully, then this will do nothing
                            'if there was an error of some kind, it properly
                            '   terminates the multi-transaction
                            dbAccess.Transaction_Rollback(DevName)
                            Trace.WriteLine(ex.ToString)
                        Finally
                            ' A single failed device sets FailedOne, which shows the error message
                            ' at the end but does not stop the other deletions.
                            If Not SaveOK Then
                                'overall save failed.
                                FailedOne = True
                            End If
                        End Try
                    End If
                Next

                'if anything was changed, check the impact to the security record
                If SecurityChanged Then
                    ' Runs once for the whole batch, still inside the multi-transaction. It runs
                    ' only when at least one committed device reported a security change.
                    dbAccess.Security_Synchronize("", True)
                End If
            Catch ex As Exception
                ' Setting FailedOne here keeps the failure visible even if Transaction_MultiEnd
                ' below succeeds.
                FailedOne = True
                Trace.WriteLine(ex.ToString)
            Finally
                ' Transaction_MultiEnd runs even if the loop or Security_Synchronize throws. If it
                ' returns False, no rows are taken out of the list and m_AnyRemoved is not set,
                ' even for devices whose own commit succeeded.
                If Not dbAccess.Transaction_MultiEnd() Then
                    FailedOne = True
                Else
                    'IF MULTI-TRANSACTION COMPLETED SUCCESSFULLY:
                    'update the screen if anything was removed.
                    If DevToRemove.Count > 0 Then
                        m_AnyRemoved = True
                        'remove the items from the list that are no longer needed
                        '    (only if the transaction succeeded)
                        'Note: Item1.Remove seems to be the only successful way to remove an item 
                        '      We don't have to use it all the time, just need to initiate the removal
                        '      of them all at the same time, at least once.
                        Try
                            ' Removal runs between BeginUpdate and EndUpdate so the list redraws
                            ' once.
                            lvDevices.BeginUpdate()
                            For Each lvi As ListViewItem In DevToRemove
                                lvi.Remove()
                            Next
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            lvDevices.EndUpdate()
                            'call anyway, to update any checked or selected items
                            SetFormState()
                        End Try

                        'make sure we have a selected item after the delete
                        Dim ItemCt As Integer = lvDevices.Items.Count
                        ' Example: 5 rows with index 3 selected and 2 removed leaves 3 rows. Index
                        ' 3 is then past the end, so the last row (index 2) is selected. With no
                        ' previous selection the first row is selected.
                        If ItemCt > 0 Then  'if any items still in list
                            If SelectedIndex < 0 Then
                                'select the first item
                                lvDevices.Items(0).Selected = True
                                lvDevices.Items(0).EnsureVisible()
                            ElseIf SelectedIndex < ItemCt Then
                                'select the item at same index as what we had previously
                                lvDevices.Items(SelectedIndex).Selected = True
                                lvDevices.Items(SelectedIndex).EnsureVisible()
                            Else  'beyond end,
                                'select the last one in the list
                                lvDevices.Items(ItemCt - 1).Selected = True
                                lvDevices.Items(ItemCt - 1).EnsureVisible()
                            End If
                        End If
                    End If
                End If
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Every exit path after the wait cursor is set passes through this Finally, including
            ' the early Exit Sub when the multi-transaction cannot begin.
            Cursor = Cursors.Default
            ' The form closes only when no device failed and no rows remain. After any failure it
            ' stays open with the remaining rows.
            If FailedOne Then
                MsgBox("All selected devices could not be completely removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
            ElseIf lvDevices.Items.Count = 0 Then
                Me.Close()
            End If
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            m_IgnoreClicks = True
            'uncheck all the devices in the list
            Dim lvi As ListViewItem

            ' The Finally below still clears m_IgnoreClicks after this early exit.
            If lvDevices.CheckedItems.Count <= 0 Then
                Exit Sub
            End If

            Try
                lvDevices.BeginUpdate()
                For Each lvi In lvDevices.Items
                    If lvi.Checked Then
                        lvi.Checked = False
                    End If
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                lvDevices.EndUpdate()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub lvDetails_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDetails.ColumnClick
        Try
            'Call list view sort function
            DetailSorter.SortOnColumnClick(lvDetails, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvDevices_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDevices.ColumnClick
        Try
            ' Keeps lvDevices_ItemChecked inactive while the sorter reorders the rows.
            m_IgnoreClicks = True
            'Call list view sort function
            DeviceSorter.SortOnColumnClick(lvDevices, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub lvDevices_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvDevices.ItemChecked
        Try
            ' MultiSelect is False on lvDevices, so selecting the checked row replaces the
            ' previous selection. The details list then follows the row the user just checked.
            If m_IgnoreClicks Then Exit Sub
            'select the item that was checked.
            e.Item.Selected = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvDevices.SelectedIndexChanged
        Dim ItemMac As String = ""
        Dim ItemDesc As String
        Dim ItemType As DeviceEnums.CodeListItemTypes
        Dim ItemIndex As Integer
        Dim ItemDialCode As String
        Dim ItemDialDesc As String
        Dim ItemDetail As String
        Dim listitem As ListViewItem
        Dim TrackedCodes As HashSet(Of String) = Nothing
        Dim CodeListData As List(Of dbCodeList) = Nothing
        Dim LockdownData As List(Of dbLockdown) = Nothing
        Dim GroupMemberData As List(Of dbGroupMember) = Nothing
        Dim SIPAddressListData As List(Of dbSIPAddressList) = Nothing
        Dim SecureBoxData As List(Of dbSecureBox) = Nothing
        Dim ExtSuperList As List(Of dbExtSuperList) = Nothing
        Dim ItemCount As Integer
        Dim CmdIdx As Integer
        Dim ItemSuffix As String

        Try
            lvDetails.BeginUpdate()
            ' Remove the sorter before clearing and adding, so rows are added unsorted.
            ' DetailSorter.SortListView orders them once at the end.
            lvDetails.ListViewItemSorter = Nothing
            lvDetails.Items.Clear()

            TrackedCodes = New HashSet(Of String)

            If lvDevices.SelectedItems.Count > 0 Then
                ' The row's Name is the MAC address set in AddDeviceItem.
                ItemMac = lvDevices.SelectedItems(0).Name

                'security is always Mac with no index
                If dbAccess.SecureBoxes_GetMissingRecs(ItemMac, SecureBoxData) AndAlso SecureBoxData.Count > 0 Then
                    ' Only the first record whose MacNum equals ItemMac adds a row, and it adds a
                    ' single fixed row however many records match. If no record matches exactly,
                    ' no security row is shown.
                    ItemCount = SecureBoxData.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this Mac address
                        If SecureBoxData(CmdIdx).MacNum = ItemMac Then
                            'only one is needed, instead of
                            'send a name, just to validate the master mac address that caused this to show up
                            'make up a special name that is easy to explain.
                            listitem = New ListViewItem("* Security Settings")  'ItemName is description, not port name.
                            listitem.SubItems.Add("")
                            listitem.SubItems.Add("Security and Permissions")
                            lvDetails.Items.Add(listitem)
                            'stop checking this table if a secure mac was found
                            Exit For
                        End If
                    Next
                End If

                'Codelist items can refer to a single Mac Address, or mac address.index
                If dbAccess.CodeList_GetMissingRecs(ItemMac, CodeListData) AndAlso CodeListData.Count > 0 Then
                    ' Duplicate tracking restarts for each table, so keys from one table never
                    ' hide rows from another.
                    TrackedCodes.Clear()
                    ItemCount = CodeListData.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this Mac address
                        ItemDesc = ""
                        ItemType = CType(CodeListData(CmdIdx).ItemType, DeviceEnums.CodeListItemTypes)
                        ItemIndex = CodeListData(CmdIdx).ItemIndex
                        ItemDialCode = CodeListData(CmdIdx).DialCode
                        ItemDialDesc = CodeListData(CmdIdx).Description

                        ' The duplicate key is type number, index, code and description,
                        ' uppercased so rows differing only in letter case appear once. Example:
                        ' type 1, index 0, code "12a", description "Gate" gives "1,0,12A,GATE".
                        ItemSuffix = (CInt(ItemType) & "," & ItemIndex & "," & ItemDialCode & "," & ItemDialDesc)
                        ItemSuffix = UCase(ItemSuffix)
                        If Not TrackedCodes.Contains(ItemSuffix) Then

                            'each valid type of channel code should be displayed.
                            '   types are specific numeric values; CODE_LICENSE (0) should be skipped
                            '               (note: it should no longer even be in the list)
                            '                      CODE_CHANNEL (1) is OK
                            '                      CODE_INPUT  (2) is OK
                            '                      CODE_RELAY    (3) is OK
                            '                      CODE_AUXIN    (4) is OK
                            '                      CODE_IO_ACCESS (5) is OK
                            'generate the port name based on type and indexes; then
                            'valid SUPPLIMENTARY indexes to generated name
                            '   CHANNEL CODE:   index 1-16    primary index to match 
                            '   INPUT CODE:   supplementary index1 (area#) 1-4
                            '   RELAY CODE: supplementary index2 (relay#)  1-16
                            '   AUX IN CODE: index (AuxIn#) 1-4:   part of name, not broken down
                            Select Case ItemType
                                Case DeviceEnums.CodeListItemTypes.Channel ' 1  'channel codes
                                    ' ItemIndex is zero-based and shown one-based, so index 0
                                    ' appears as "Channel 1".
                                    ItemDetail = "Channel " & (ItemIndex + 1)

                                Case DeviceEnums.CodeListItemTypes.Input848  'keycodes, input 1-4 and set area = 0
                                    ItemDetail = "Input " & (ItemIndex + 1)

                                ' Relay848 and RelayStnd share the label "Relay n". The key above still
                                ' includes the type number, so both appear as separate rows.
                                Case DeviceEnums.CodeListItemTypes.Relay848, DeviceEnums.CodeListItemTypes.RelayStnd  'relay codes
                                    ItemDetail = "Relay " & (ItemIndex + 1)

                                Case DeviceEnums.CodeListItemTypes.AuxInput  'AuxInput Code
                                    ItemDetail = "Aux Input " & (ItemIndex + 1)

                                Case DeviceEnums.CodeListItemTypes.IOControl  'IO Access code
                                    ItemDetail = "I/O Access"

                                Case Else
                                    ItemDetail = "Unknown"
                            End Select

                            listitem = New ListViewItem(ItemDetail)  'ItemName is description, not port name.
                            listitem.SubItems.Add(ItemDialCode)
                            listitem.SubItems.Add(ItemDialDesc)
                            lvDetails.Items.Add(listitem)
                            TrackedCodes.Add(ItemSuffix)
                        End If
                    Next
                End If

                'lockdown codes are always index 0-15, channel code only
                If dbAccess.Lockdown_GetMissingRecs(ItemMac, LockdownData) AndAlso LockdownData.Count > 0 Then
                    TrackedCodes.Clear()
                    ItemCount = LockdownData.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this Mac address and index
                        ItemSuffix = String.Format("{0},{1}", LockdownData(CmdIdx).ItemMac, LockdownData(CmdIdx).ItemIndex)
                        ItemSuffix = UCase(ItemSuffix)
                        If Not TrackedCodes.Contains(ItemSuffix) Then
                            ItemDetail = "Channel " & (LockdownData(CmdIdx).ItemIndex + 1)
                            listitem = New ListViewItem(ItemDetail)  'ItemName is description, not port name.
                            listitem.SubItems.Add(LockdownData(CmdIdx).DialCode)
                            listitem.SubItems.Add("Lockdown Confirmation")
                            lvDetails.Items.Add(listitem)
                            TrackedCodes.Add(ItemSuffix)
                        End If
                    Next
                End If

                'ExtSuperList may refer to an individual area (index2) of input
                If dbAccess.ExtSuperList_GetMissingRecs(ItemMac, ExtSuperList) AndAlso ExtSuperList.Count > 0 Then
                    TrackedCodes.Clear()
                    ItemCount = ExtSuperList.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this Mac address, BaseIndex, and input#
                        ItemSuffix = String.Format("{0},{1},{2}", ExtSuperList(CmdIdx).ItemMac, ExtSuperList(CmdIdx).BaseIndex, ExtSuperList(CmdIdx).InputNum)
                        ItemSuffix = UCase(ItemSuffix)
                        If Not TrackedCodes.Contains(ItemSuffix) Then
                            ItemDetail = "Input " & (ExtSuperList(CmdIdx).InputNum + 1)
                            listitem = New ListViewItem(ItemDetail)
                            listitem.SubItems.Add(ExtSuperList(CmdIdx).SyslogMsg)
                            listitem.SubItems.Add("External Supervision")
                            lvDetails.Items.Add(listitem)
                            TrackedCodes.Add(ItemSuffix)
                        End If
                    Next
                End If

                'sipaddresslist affect mac address and AddressID - unique together
                If dbAccess.SIPAddressList_GetMissingRecs(ItemMac, SIPAddressListData) AndAlso SIPAddressListData.Count > 0 Then
                    TrackedCodes.Clear()
                    ItemCount = SIPAddressListData.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this Mac address and entry
                        ItemDesc = SIPAddressListData(CmdIdx).BaseAddress + "@" + SIPAddressListData(CmdIdx).ProxyAddress
                        ItemDialDesc = SIPAddressListData(CmdIdx).Description
                        ' SIP rows are keyed by address and description, uppercased. The same
                        ' address with a different description therefore shows twice.
                        ItemSuffix = ItemDesc & "," & ItemDialDesc
                        ItemSuffix = UCase(ItemSuffix)
                        If Not TrackedCodes.Contains(ItemSuffix) Then
                            listitem = New ListViewItem("SIP Address")  'port name not relevent
                            listitem.SubItems.Add(ItemDesc)
                            listitem.SubItems.Add(ItemDialDesc)
                            lvDetails.Items.Add(listitem)
                            TrackedCodes.Add(ItemSuffix)
                        End If
                    Next
                End If

                'group memberlist may refer to the individual GroupID (MAC, DevMacIndex, and ID all the same)
                If dbAccess.GroupMemList_GetMissingBaseRecs(ItemMac, GroupMemberData) AndAlso GroupMemberData.Count > 0 Then
                    TrackedCodes.Clear()
                    ItemCount = GroupMemberData.Count - 1
                    For CmdIdx = 0 To ItemCount
                        'see if any records match this master Mac address and entry
                        'also track a unique set of these, by GroupID number only, once per ID number
                        '  (matching MAC may appear more than once)
                        ItemDesc = GroupMemberData(CmdIdx).GroupID
                        If Not TrackedCodes.Contains(ItemDesc) Then
                            listitem = New ListViewItem("Group Member")  'port name not relevent
                            listitem.SubItems.Add(ItemDesc)
                            listitem.SubItems.Add("")
                            lvDetails.Items.Add(listitem)
                            TrackedCodes.Add(ItemDesc)
                        End If
                    Next
                End If
            End If

            ' Width -2 sizes the last column to fill the remaining width of the list.
            lvDetails.Columns(DescCol).Width = -2
            'make sure they are sorted by port name
            DetailSorter.SortListView(lvDetails)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Balances BeginUpdate even when a query throws, so the list repaints.
            lvDetails.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per MAC address. It returns True both when it adds a row and when it skips a
    ''' duplicate, and False only on an exception. The first table to supply a MAC decides the row's
    ''' name and type, so later tables that pass "" and -1 never overwrite them.
    ''' </summary>
    Private Function AddDeviceItem(ByVal ItemMac As String, ByVal BoxName As String, ByVal DevType As Integer, ByVal DevTypes As Dictionary(Of Integer, dbDevType)) As Boolean
        'add this Mac address to the list of detected items,
        '     skipping any already added 
        Try
            If m_AddedMacs Is Nothing Then
                m_AddedMacs = New Dictionary(Of String, String)
            End If

            If Not m_AddedMacs.ContainsKey(ItemMac) Then
                'add
                Dim item As ListViewItem
                Dim Device As String = ""

                ' DevType -1, or a type missing from DevTypes, leaves the Type column empty.
                If DevType >= 0 AndAlso Not DevTypes Is Nothing AndAlso DevTypes.ContainsKey(DevType) Then
                    Device = DevTypes(DevType).Description
                End If

                item = New ListViewItem(ItemMac)
                ' Name holds the MAC address. The delete and detail code read it back from here,
                ' not from the column text.
                item.Name = ItemMac
                item.SubItems.Add(BoxName)
                item.SubItems.Add(Device)
                lvDevices.Items.Add(item)
                ' Dictionary keys compare case-sensitively by default, so the same MAC written in
                ' different letter case would produce two rows.
                m_AddedMacs.Add(ItemMac, ItemMac)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills lvDevices from every table that references devices missing from the scan. BoxList and
    ''' SecureBoxes run first because they are the only sources of box names and device types. A
    ''' failed query or add makes the result False, but the remaining tables are still read, so a
    ''' partial list is shown.
    ''' </summary>
    Private Function FillDeviceList() As Boolean
        'put all the device macs from the boxlist table into the
        'device list view control.
        Dim ok As Boolean = False
        Dim ItemCount As Integer
        Dim CmdIdx As Integer
        Dim BoxListData As List(Of dbBoxList) = Nothing
        Dim CodeListData As List(Of dbCodeList) = Nothing
        Dim LockdownData As List(Of dbLockdown) = Nothing
        Dim GroupMemberData As List(Of dbGroupMember) = Nothing
        Dim SIPAddressListData As List(Of dbSIPAddressList) = Nothing
        Dim SecureBoxData As List(Of dbSecureBox) = Nothing
        Dim ExtSuperList As List(Of dbExtSuperList) = Nothing
        Dim AllDevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim SaveOK As Boolean

        Try
            ok = False
            SaveOK = True

            lvDevices.BeginUpdate()
            lvDevices.ListViewItemSorter = Nothing
            lvDevices.Items.Clear()

            ' Reset so a refill does not skip MACs added by an earlier fill.
            m_AddedMacs = New Dictionary(Of String, String)

            'get these device types only once, to reduce sql round-trips.
            If Not dbAccess.DevTypes_GetAll(AllDevTypes) Then
                SaveOK = False
            End If

            'a master index is appended at the end of the item name here " Index1 "
            If Not dbAccess.BoxList_GetMissingRecs("", BoxListData) Then
                SaveOK = False
            ElseIf BoxListData.Count > 0 Then
                ItemCount = BoxListData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address
                    If Not AddDeviceItem(BoxListData(CmdIdx).ItemMac, BoxListData(CmdIdx).BoxName, _
                                         BoxListData(CmdIdx).DevType, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If Not dbAccess.SecureBoxes_GetMissingRecs("", SecureBoxData) Then
                SaveOK = False
            ElseIf SecureBoxData.Count > 0 Then
                ItemCount = SecureBoxData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address
                    If Not AddDeviceItem(SecureBoxData(CmdIdx).MacNum, SecureBoxData(CmdIdx).BoxName, _
                                         SecureBoxData(CmdIdx).DevType, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If Not dbAccess.CodeList_GetMissingRecs("", CodeListData) Then
                SaveOK = False
            ElseIf CodeListData.Count > 0 Then
                ItemCount = CodeListData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address
                    If Not AddDeviceItem(CodeListData(CmdIdx).ItemMac, "", _
                                         CodeListData(CmdIdx).DevType, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If Not dbAccess.Lockdown_GetMissingRecs("", LockdownData) Then
                SaveOK = False
            ElseIf LockdownData.Count > 0 Then
                ItemCount = LockdownData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address and index
                    If Not AddDeviceItem(LockdownData(CmdIdx).ItemMac, "", -1, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If Not dbAccess.ExtSuperList_GetMissingRecs("", ExtSuperList) Then
                SaveOK = False
            ElseIf ExtSuperList.Count > 0 Then
                ItemCount = ExtSuperList.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address, BaseIndex, and input#
                    If Not AddDeviceItem(ExtSuperList(CmdIdx).ItemMac, "", -1, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If Not dbAccess.SIPAddressList_GetMissingRecs("", SIPAddressListData) Then
                SaveOK = False
            ElseIf SIPAddressListData.Count > 0 Then
                ItemCount = SIPAddressListData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address and entry
                    If Not AddDeviceItem(SIPAddressListData(CmdIdx).ItemMac, "", -1, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            'a master index is appended at the end " Index1 " as well as " Member 1 "
            If Not dbAccess.GroupMemList_GetMissingBaseRecs("", GroupMemberData) Then
                SaveOK = False
            ElseIf GroupMemberData.Count > 0 Then
                ItemCount = GroupMemberData.Count - 1
                For CmdIdx = 0 To ItemCount
                    'see if any records match this Mac address and entry
                    If Not AddDeviceItem(GroupMemberData(CmdIdx).ItemMac, "", -1, AllDevTypes) Then
                        SaveOK = False
                    End If
                Next
            End If

            If SaveOK Then ok = True
            ' Width -2 sizes the last column to fill the remaining width of the list.
            lvDevices.Columns(TypeCol).Width = -2

            'Sort the items in the current list view
            DeviceSorter.SortListView(lvDevices)  'sorts on column 0 first
            ' Selecting the first sorted row raises lvDevices_SelectedIndexChanged, which loads
            ' that device's details.
            If lvDevices.Items.Count > 0 Then
                lvDevices.Items(0).Selected = True
            End If

            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ok
        Finally
            lvDevices.EndUpdate()
            ' Runs even after an exception, so the buttons and message match whatever ended up in
            ' the list.
            SetFormState()
        End Try
    End Function

    ''' <summary>
    ''' Enables the buttons and sets the message purely from whether lvDevices has rows. Checked
    ''' state plays no part.
    ''' </summary>
    Private Function SetFormState() As Boolean
        'enable or disable the command buttons 
        'turn on/off df items selected
        Try
            Dim ItemCount As Integer
            Dim ContinueEnabled As Boolean
            Dim ActionEnabled As Boolean

            ItemCount = lvDevices.Items.Count
            ContinueEnabled = (ItemCount > 0)

            cmdDelete.Enabled = ContinueEnabled
            cmdAll.Enabled = ContinueEnabled
            cmdNone.Enabled = ContinueEnabled

            ActionEnabled = ContinueEnabled

            'And whether or not anything is changed:
            If ActionEnabled Then
                lblMsg.ForeColor = WORK_COLOR
                lblMsg.Text = "The following devices are referenced in the system, but were not detected by the latest scan.  Please remove any devices that are no longer needed."
            Else
                lblMsg.ForeColor = GOOD_COLOR
                lblMsg.Text = "No missing device references were detected at this time."
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
