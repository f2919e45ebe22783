Option Explicit On

Imports VoipShell
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems

Friend Class frmRouterDest
    'The type of address the user wants to specify (valid for unicast)
    Private Const ROUTER_UNICAST As Integer = 0
    ''' <summary>
    ''' These values are the ItemVal of each unicast combo entry.
    ''' </summary>
    Private Const DEVICE_UNICAST As Integer = 1
    Private Const MANUAL_UNICAST As Integer = 2

    'The only manual address for multicast
    Private Const MANUAL_MULTICAST As Integer = 0

    'Temp working items
    Private m_Router As clsRouter           'Router object that called this form
    ''' <summary>
    ''' Used by SetDeviceListVisible both to restore the full size and to detect whether the form
    ''' has already been shrunk.
    ''' </summary>
    Private m_OrigHeight As Integer         'Original form height
    Private m_OrigCmdTop As Integer         'Original Ok/Cancel button top
    Private m_LastTypeIndex As Integer = 0  'Last address type index
    Private m_IgnoreClicks As Boolean = False   'True to ignore ComboBox clicks
    Private m_DevSorter As clsListViewSorter    'Sorter object for the device list

    'True if the box data has been loaded
    Private m_GotRouters As Boolean = False
    Private m_GotDevices As Boolean = False

    'Recs for the loaded boxes
    Private m_RouterRecs As List(Of dbBoxBasic) = Nothing
    ''' <summary>
    ''' Loaded at most once per dialog. Switching types reuses these lists without querying the
    ''' database again.
    ''' </summary>
    Private m_DeviceRecs As List(Of dbBoxBasic) = Nothing

    'The default port for router and device (1-65535 valid, otherwise manually set)
    Private _DefaultDevicePort As Integer = 0
    ''' <summary>
    ''' A value of 0 or less leaves the port field blank for the user to fill in.
    ''' </summary>
    Public Property DefaultDevicePort() As Integer
        Get
            Return _DefaultDevicePort
        End Get
        Set(ByVal Value As Integer)
            _DefaultDevicePort = Value
        End Set
    End Property
    Private _DefaultRouterPort As Integer = 0
    ''' <summary>
    ''' Also used as the default port for manual unicast entries.
    ''' </summary>
    Public Property DefaultRouterPort() As Integer
        Get
            Return _DefaultRouterPort
        End Get
        Set(ByVal Value As Integer)
            _DefaultRouterPort = Value
        End Set
    End Property

    'The entered addresses/ports
    Private _EnteredItems As List(Of dbRouterOutput) = Nothing
    Public Property EnteredItems() As List(Of dbRouterOutput)
        Get
            Return _EnteredItems
        End Get
        Set(ByVal Value As List(Of dbRouterOutput))
            _EnteredItems = Value
        End Set
    End Property

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' Column widths are scaled with the rest of the form. A failure is only traced, so
            ' form scaling still completes.
            GuiScaler.ScaleListViewColumns(Me.lvDevices, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmRouterDest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Suppresses the SelectedIndexChanged handler while SetupTypeList selects the first
            ' item. SetupForAddressType is then called once, explicitly, below.
            m_IgnoreClicks = True

            'Record our original position and size so we can show/hide the device list
            m_OrigHeight = Me.Height
            ' Must be captured before SetupForAddressType runs, because that call may shrink the
            ' form. Showing the list later restores these values.
            m_OrigCmdTop = cmdOK.Top

            'Set the maximum length for port input
            txtPort.MaxLength = Len(CStr(PORT_MAX))

            'Set the icon for this form
            Me.Icon = My.Resources.BoxGray

            SetupFormText()
            CreateListSorters()

            'Setup the address types and the GUI for the selected type
            SetupTypeList()
            SetupForAddressType()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Public Property RouterObject() As clsRouter
        Get
            RouterObject = m_Router
        End Get
        Set(ByVal Value As clsRouter)
            m_Router = Value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' The caller sees Nothing after Cancel, not a list left over from an earlier OK.
            EnteredItems = Nothing
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            For Each lvItem As ListViewItem In Me.lvDevices.Items
                lvItem.Checked = True
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            For Each lvItem As ListViewItem In Me.lvDevices.Items
                If lvItem.Checked Then lvItem.Checked = False
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try

            ' cmdOK has no DialogResult of its own, so the dialog stays open until
            ' StoreEnteredItems succeeds.
            If StoreEnteredItems() Then Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvDevices_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDevices.ColumnClick
        Try
            m_IgnoreClicks = True
            ' The address column sorts with different options from the text columns. Its subitem
            ' Tag holds a sort value built from the IP.
            If e.Column = chAddr.Index Then
                m_DevSorter.SortOnColumnClick(lvDevices, e.Column, False, True)
            Else
                m_DevSorter.SortOnColumnClick(lvDevices, e.Column)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        Dim SelIndex As Integer
        Try
            SelIndex = cboType.SelectedIndex
            If Not m_IgnoreClicks Then
                If SelIndex <> m_LastTypeIndex Then SetupForAddressType()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Recorded even when clicks are ignored, so the index set during Load counts as
            ' already handled and re-picking the same type does not rebuild the GUI.
            m_LastTypeIndex = SelIndex
        End Try
    End Sub

    Private Sub txtAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddr.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Call Allow_IPDigits_Only(KeyAscii)

            ' A KeyAscii of 0 after the filter means the key is rejected. An exception also
            ' rejects it.
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub txtPort_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Call Allow_Digits_Only(KeyAscii)

            ' A KeyAscii of 0 after the filter means the key is rejected. An exception also
            ' rejects it.
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Function CreateListSorters() As Boolean
        'Purp: Creates the local device list sorter.

        Try

            m_DevSorter = New clsListViewSorter
            With m_DevSorter
                .ColumnForSort = chDesc.Index
                .UseColumnTag = False
                .IsNumericColumn = False
                .OrderForSort = SortOrder.Ascending
            End With

            CreateListSorters = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            CreateListSorters = False
        End Try
    End Function

    Private Function FillDeviceList(ByVal AddrType As Integer) As Boolean
        'Purp: Fill the additional device list.
        'Note: The boxes are searched in the DB and the IP address for each
        '      box is used as the destination.

        Dim FillOK As Boolean
        Dim TheIPAddr As String
        Dim GetRouters As Boolean
        Dim GetDevs As Boolean
        Dim NewItem As ListViewItem
        Dim LoadedRecs As List(Of dbBoxBasic) = Nothing

        Try
            FillOK = True
            GetRouters = False
            GetDevs = False

            Call lvDevices.BeginUpdate()
            Call lvDevices.Items.Clear()
            ' With no ListView sorter, adding items does not re-sort. m_DevSorter sorts once after
            ' the list is filled.
            lvDevices.ListViewItemSorter = Nothing          'Do not use the ListView sorter, use our own

            ' Multicast never lists boxes, so in that view the list is just cleared.
            If m_Router.ActiveView = 0 Then

                'Unicast, determine the box type to load
                Select Case AddrType
                    Case ROUTER_UNICAST
                        GetRouters = True

                        ' Cached per dialog. m_GotRouters is set only after a successful load, so
                        ' a failed query is retried the next time this type is chosen.
                        If m_GotRouters Then
                            LoadedRecs = m_RouterRecs
                        ElseIf Not dbAccess.Boxes_GetLoadedIPRecs(False, DevConditionTypes.RouterVals, m_RouterRecs) Then
                            FillOK = False
                        Else
                            m_GotRouters = True
                            LoadedRecs = m_RouterRecs
                        End If
                    Case DEVICE_UNICAST
                        GetDevs = True

                        If m_GotDevices Then
                            LoadedRecs = m_DeviceRecs
                        ElseIf Not dbAccess.Boxes_GetLoadedIPRecs(False, DevConditionTypes.AnyDevice, m_DeviceRecs) Then
                            FillOK = False
                        Else
                            m_GotDevices = True
                            LoadedRecs = m_DeviceRecs
                        End If
                End Select

                'Add loaded boxes to the list
                If LoadedRecs IsNot Nothing Then
                    For Each BoxRec As dbBoxBasic In LoadedRecs
                        'Do not show the router in its device list
                        If BoxRec.MacNum <> m_Router.MacNum Then         'Don't show self in this list

                            'Make sure this device can be added based on types
                            TheIPAddr = BoxRec.IPAddr
                            ' A router box is listed only for the Router type and a non-router
                            ' only for the Device type, so the two lists never overlap.
                            If If(modVIPTool.DEVINFO(BoxRec.DevType).RouterVals, GetRouters, GetDevs) Then
                                'See if this is a defined address and make sure it is not a local address of the router
                                If DeviceSupport.IsDefinedAddress(TheIPAddr) AndAlso Not m_Router.IsLocalAddress(TheIPAddr) Then
                                    NewItem = New ListViewItem(BoxRec.ToString)   'Add the device name in the listview
                                    NewItem.SubItems.Add(TheIPAddr)                 'Add deviceaddress
                                    NewItem.SubItems(chAddr.Index).Tag = DeviceSupport.BuildIPSeq(TheIPAddr)  'Save as sort value
                                    Call lvDevices.Items.Add(NewItem)        'Draw in the ListView
                                End If
                            End If
                        End If
                    Next
                End If

            End If

            lvDevices.Columns(lvDevices.Columns.Count - 1).Width = -2                 'One column must have a width of -2 to fill
            ' Sorts by the sorter's current column and order, starting with ascending by
            ' description.
            m_DevSorter.SortListView(lvDevices)

            FillDeviceList = FillOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillDeviceList = False
        Finally
            lvDevices.EndUpdate()
        End Try
    End Function

    Private Function SetDeviceListVisible(ByVal ShowList As Boolean) As Boolean
        'Purp: Resizes and hides the form items depending on whether we should show the device list.
        'Note: The form must already be sized to include the device list.

        Try

            gbDevices.Visible = ShowList
            If ShowList Then
                'Show the device list. Restore the form to its original size
                Me.Height = m_OrigHeight
                cmdOK.Top = m_OrigCmdTop
                cmdCancel.Top = m_OrigCmdTop

            Else
                'Hide the device list. Size the form down.
                Dim Diff As Integer
                ' The gap from the device group's top to the OK button is the height removed when
                ' the list is hidden. A zero or negative gap leaves the layout untouched.
                Diff = cmdOK.Top - gbDevices.Top
                If Diff > 0 Then
                    'First time into form the Ok/Cancel top will equal m_OrigCmdTop and need to be adjusted
                    'Next times in will not change
                    If cmdOK.Top = m_OrigCmdTop And Me.Height = m_OrigHeight Then
                        cmdOK.Top = cmdOK.Top - Diff
                        cmdCancel.Top = cmdOK.Top
                        Me.Height = Me.Height - Diff
                    End If
                End If

            End If

            SetDeviceListVisible = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetDeviceListVisible = False
        End Try
    End Function

    Private Function SetupForAddressType() As Boolean
        'Purp: Called when the user changes the type of address that they want to enter.
        Dim i As Integer
        Dim SetupOK As Boolean
        Dim ShowDevList As Boolean

        Try
            SetupOK = True
            Me.Cursor = Cursors.WaitCursor

            'Setup the GUI items according to what mode we are in
            If cboType.SelectedItem IsNot Nothing Then
                ' ItemVal is a unicast constant or, in the multicast view, MANUAL_MULTICAST or a
                ' NetPortTypes value.
                i = CType(cboType.SelectedItem, clsItemForList).ItemVal
            Else
                ' ActiveView 1 is the multicast view. Any other value is treated as unicast here.
                If m_Router.ActiveView = 1 Then
                    i = MANUAL_MULTICAST
                Else
                    i = ROUTER_UNICAST
                End If
            End If
            If m_Router.ActiveView = 1 Then
                'Multicast. Just populate the local device, but only if appropriate
                Dim ShowManual As Boolean
                Dim LocalAddr As String
                Dim LocalPort As Integer
                ShowDevList = False
                ShowManual = False
                LocalAddr = ""
                LocalPort = 0

                'See if we can use the specified local device
                If m_Router.CanRoutePortType(CType(i, NetPortTypes)) Then
                    'Yes, use it
                    LocalAddr = m_Router.GetLocalAddress(CType(i, NetPortTypes))
                    LocalPort = m_Router.GetLocalPort(CType(i, NetPortTypes))
                    ShowManual = False
                Else
                    'No, do not use it
                    LocalAddr = ""
                    LocalPort = 0
                    ShowManual = True
                End If
                txtAddr.Enabled = ShowManual
                txtPort.Enabled = ShowManual

                txtAddr.Text = If(LocalAddr = "0.0.0.0", "", LocalAddr)
                txtPort.Text = If(LocalPort <= 0, "", CStr(LocalPort))

            Else
                'Unicast
                Select Case i
                    Case ROUTER_UNICAST
                        'Router, but no manual GUI items
                        ShowDevList = True
                        ' The address field is hidden for list-based types. The port field stays
                        ' in use because the port applies to every checked device.
                        lblAddr.Visible = False
                        txtAddr.Visible = False
                        txtPort.Text = If(DefaultRouterPort <= 0, "", CStr(DefaultRouterPort))

                    Case DEVICE_UNICAST
                        'Device, but no manual GUI items
                        ShowDevList = True
                        lblAddr.Visible = False
                        txtAddr.Visible = False
                        txtPort.Text = If(DefaultDevicePort <= 0, "", CStr(DefaultDevicePort))

                    Case Else
                        ShowDevList = False

                        lblAddr.Visible = True
                        txtAddr.Visible = True
                        ' Manual unicast entries also default to the router port.
                        txtPort.Text = If(DefaultRouterPort <= 0, "", CStr(DefaultRouterPort))
                End Select

            End If

            'Fill the device list
            If ShowDevList Then
                If Not FillDeviceList(i) Then SetupOK = False
            End If

            'Size the form and add/remove the list control
            If Not SetDeviceListVisible(ShowDevList) Then SetupOK = False

            SetupForAddressType = SetupOK
        Catch ex As Exception
            SetupOK = False
            Trace.WriteLine(ex.ToString)
            SetupForAddressType = False
        Finally
            ' Restored in Finally so a failed setup never leaves the wait cursor showing.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Function SetupFormText() As Boolean
        'Purp: Setup the form text for adding a unicast or multicast destination.

        Try

            If m_Router.ActiveView = 1 Then
                Me.Text = "Add Multicast Destination"
            Else
                Me.Text = "Add Unicast Destination"
            End If

            SetupFormText = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupFormText = False
        End Try
    End Function

    Private Function SetupTypeList() As Boolean
        'Purp: Setup the list of types for adding a destination address.

        Try

            If m_Router.ActiveView = 1 Then
                'Multicast
                cboType.Items.Clear()
                cboType.Items.Add(New clsItemForList(MANUAL_MULTICAST, "Manual"))
                If m_Router.LocalNetwork IsNot Nothing Then
                    Dim i As Integer
                    Dim Values As Array = [Enum].GetValues(GetType(NetPortTypes))
                    If Values.Length > 0 Then
                        ' Only port types the router can route and that have a non-empty
                        ' description are offered. Each entry's value is the enum value.
                        For i = 0 To Values.Length - 1  'Enum values are not necessarily sequential
                            Dim PortType As NetPortTypes = CType(Values(i), NetPortTypes)
                            If m_Router.CanRoutePortType(PortType) Then
                                Dim PortDesc As String = DeviceInfo.GetNetPortDesc(PortType)
                                If PortDesc.Length > 0 Then cboType.Items.Add(New clsItemForList(CInt(PortType), PortDesc))
                            End If
                        Next
                    End If
                End If

            Else
                'Unicast
                cboType.Items.Clear()
                cboType.Items.Add(New clsItemForList(ROUTER_UNICAST, "Router"))
                cboType.Items.Add(New clsItemForList(DEVICE_UNICAST, "Device"))
                cboType.Items.Add(New clsItemForList(MANUAL_UNICAST, "Manual"))

            End If

            SetupTypeList = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupTypeList = False
        Finally
            ' Runs even if building the list failed. The first entry is always the default type
            ' when any item exists.
            If cboType.Items.Count > 0 Then cboType.SelectedIndex = 0          'Always select first item
        End Try
    End Function

    Private Function StoreEnteredItems() As Boolean
        'Purp: Store the entered items if they pass validation.

        Dim i As Integer
        Dim ErrMsg As String
        Dim TheAddr As String
        Dim PortStr As String
        Dim ThePort As Integer
        Dim IsManual As Boolean

        'Items (temporary)
        Dim TheItems As New List(Of dbRouterOutput)

        'db item
        Dim PortItem As dbRouterOutput

        Try
            ErrMsg = ""
            TheAddr = ""
            ThePort = 0
            IsManual = False

            'Validate data
            If ErrMsg.Length = 0 Then
                'Verify the address type is good
                If cboType.SelectedItem Is Nothing Then
                    ErrMsg = "A valid address type must be selected."
                Else
                    i = CType(cboType.SelectedItem, clsItemForList).ItemVal
                End If
            End If

            If ErrMsg.Length = 0 Then
                'Port (optional)
                PortStr = Trim(txtPort.Text)
                If Not ValidPort(PortStr, True) Then
                    ErrMsg = "A valid port between 1 and " & CStr(PORT_MAX) & " is required."
                Else
                    ' The normalized port is written back, e.g. "080" becomes 80.
                    ThePort = CInt(PortStr)
                    txtPort.Text = CStr(ThePort)
                End If
            End If

            If ErrMsg.Length = 0 Then
                'Address depends on if unicast or multicast
                TheAddr = Trim(txtAddr.Text)
                ' In the multicast view the address is always taken from the text box, even when a
                ' local port type filled it in.
                If m_Router.ActiveView = 1 Then
                    'Multicast, validate the address
                    If Not ValidMulticast(TheAddr, True) Then
                        ErrMsg = "A valid destination multicast address is required."
                    Else
                        IsManual = True
                        TheAddr = FixIP(TheAddr)
                        txtAddr.Text = TheAddr
                    End If

                Else
                    'Unicast, validate the address
                    If i = ROUTER_UNICAST Or i = DEVICE_UNICAST Then
                        'Get the selected device
                        If lvDevices.CheckedItems.Count = 0 Then
                            ErrMsg = "No destination devices have been selected."
                        End If

                    Else
                        'Must be a valid IP address
                        If Not ValidIPString(TheAddr) Then
                            ErrMsg = "A valid destination IP address is required."
                        Else
                            IsManual = True
                            TheAddr = FixIP(TheAddr)
                            txtAddr.Text = TheAddr
                            ' Checked after FixIP, so the comparison uses the normalized address.
                            If m_Router.IsLocalAddress(TheAddr) Then ErrMsg = "The IP address of this device cannot be used as a destination."
                        End If
                    End If
                End If
            End If

            If ErrMsg.Length = 0 Then
                If IsManual Then
                    'Manually entered address
                    PortItem = New dbRouterOutput
                    PortItem.Addr = TheAddr
                    PortItem.Port = ThePort
                    TheItems.Add(PortItem)

                Else
                    'Checked boxes in the dev list
                    For Each lvItem As ListViewItem In lvDevices.Items
                        If lvItem.Checked Then
                            TheAddr = lvItem.SubItems(chAddr.Index).Text
                            If ValidIPString(TheAddr) Then
                                PortItem = New dbRouterOutput
                                PortItem.Addr = TheAddr
                                PortItem.Port = ThePort
                                TheItems.Add(PortItem)
                            End If
                        End If
                    Next
                End If
            End If

            If ErrMsg.Length > 0 Then
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                StoreEnteredItems = False
            Else
                ' EnteredItems changes only when validation passes. On failure the previous value
                ' is kept.
                EnteredItems = TheItems
                StoreEnteredItems = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            StoreEnteredItems = False
        End Try
    End Function

End Class
