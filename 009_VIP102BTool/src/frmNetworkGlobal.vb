' Lets the user give every loaded device one shared set of multicast addresses and ports, and
' shows where the devices currently disagree. On load, LoadData reads the devices in the loaded
' scan state and their network records, keyed by MAC. It lists one row per device and compares
' each row with the first listed device; a field that differs is marked as a conflict, and the
' form grows to show the conflict list. Fields that agree are copied into the text boxes. OK runs
' SaveData, which calls VerifyData and then writes changed values to each device in its own
' transaction, all inside one multi-transaction. IgnoreClicks keeps code-driven text changes from
' setting InfoChanged, which marks user edits.
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmNetworkGlobal

    ''' <summary>
    ''' Sub-item positions in each conflict row for the MAC, device type and version text. Index 0
    ''' is the device name and 1 to 9 are the nine network values, so these must follow the order of
    ''' the SubItems.Add calls in LoadData.
    ''' </summary>
    Private Const MacCol As Integer = 10
    Private Const DevTypeCol As Integer = 11
    Private Const VersCol As Integer = 12

    ''' <summary>
    ''' Both heights are set once in the Load handler, and SetConflictState switches the form
    ''' between them.
    ''' </summary>
    Private NormalHeight As Integer
    Private ConflictsHeight As Integer

    ''' <summary>
    ''' While True, TextBoxChanged does not set InfoChanged, so text filled in by code is not
    ''' counted as a user edit.
    ''' </summary>
    Private IgnoreClicks As Boolean
    ''' <summary>
    ''' Set by any user edit of the nine boxes; SaveData writes only when this is set or the
    ''' conflict list is visible.
    ''' </summary>
    Private InfoChanged As Boolean
    ''' <summary>
    ''' Must exist before LoadData runs, because LoadData ends by calling SortListView on it.
    ''' </summary>
    Private ListSorter As clsListViewSorter
    ''' <summary>
    ''' Network records keyed by MAC, loaded by LoadData and read again by SaveData as the old
    ''' values that each device's new settings are compared against.
    ''' </summary>
    Private m_NetRecs As Dictionary(Of String, dbNetwork) = Nothing


    ''' <summary>
    ''' The conflict list's column widths are scaled by the same factor as the form, so they stay in
    ''' step with scaled fonts; any failure is only logged.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(Me.lvConflicts, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()

        ' The designer may assign Text to the boxes and fire TextChanged; IgnoreClicks keeps those
        ' assignments from counting as user edits.
        IgnoreClicks = True

        'This call is used by the Windows Form Designer.
        Call InitializeComponent()

        IgnoreClicks = False

    End Sub

    Private Sub frmNetworkGlobal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' The full designed height includes the conflict label and list. NormalHeight removes
            ' the list, the label and the gap between them, counted twice. Example: height 500,
            ' list 200, label 15, label top 210 and list top 230 give a gap of 5, so NormalHeight
            ' = 500 - 200 - 15 - 10 = 275.
            Me.Icon = My.Resources.BoxGray
            ConflictsHeight = Me.Height
            NormalHeight = Me.Height - Me.lvConflicts.Height - Me.lblConflicts.Height - ((Me.lvConflicts.Top - Me.lblConflicts.Top - Me.lblConflicts.Height) * 2)

            ' The form starts collapsed; LoadData expands it again only if it finds a conflict.
            Call SetConflictState(False)
            ListSorter = New clsListViewSorter

            Call LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Change tracking is on from here, whether loading worked or not.
            IgnoreClicks = False
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default ports and fixed multicast addresses. IgnoreClicks is False here, so
    ''' each assignment marks InfoChanged and OK will save the values.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefaults.Click
        Try

            Me.txtV1CtlPort.Text = DEF_NET_V1CTLPORT
            Me.txtV1Mcast.Text = "239.1.1.1"

            Me.txtSetupPort.Text = DEF_NET_SETUPPORT
            Me.txtSecSetupPort.Text = DEF_NET_SEC_SETUPPORT
            Me.txtRouterPort.Text = DEF_NET_ROUTER_PORT
            Me.txtSetupMcast.Text = "239.1.1.2"

            Me.txtDebugPort.Text = DEF_NET_DEBUG_PORT
            Me.txtDebugSecPort.Text = DEF_NET_DEBUG_SEC_PORT
            Me.txtDebugMcast.Text = "239.1.1.5"
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' DataOK receives SaveData's MsgShown flag. If validation already showed a message, the form
    ''' stays open so the user can fix the field. If the save failed without any message shown, a
    ''' generic error is shown and the form closes. LocalChanged is set when any committed device
    ''' had a setup or debug routing value changed, which triggers the reminder about the tool's own
    ''' settings.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim DataOK As Boolean, LocalChanged As Boolean

        Try

            If SaveData(DataOK, LocalChanged) Then
                If LocalChanged Then
                    Call MsgBox("After devices are updated and reset, be sure your tool settings match the Setup and Debug multicast addresses and ports or communications errors may occur.  These settings can be found in the Tool Network Settings screen.", MsgBoxStyle.Information, "Information")
                End If
                Me.Close()
            ElseIf Not DataOK Then
                Call MsgBox("The network settings could not be set for all available devices.", MsgBoxStyle.Exclamation, "Data Error")
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Try
            ' Copies the first selected device's values into the boxes, using the designer column
            ' indexes. These must match the order in which LoadData adds sub-items. The copy marks
            ' InfoChanged, and nothing happens when no row is selected.
            If Me.lvConflicts.SelectedItems.Count > 0 Then
                Me.txtV1CtlPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColV1CtlPort.Index).Text
                Me.txtV1Mcast.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColV1Mcast.Index).Text
                Me.txtSetupPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColSetupPort.Index).Text
                Me.txtSecSetupPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColSecSetupPort.Index).Text
                Me.txtRouterPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColRouterPort.Index).Text
                Me.txtSetupMcast.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColSetupMcast.Index).Text
                Me.txtDebugPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColDebugPort.Index).Text
                Me.txtDebugSecPort.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColDebugSecPort.Index).Text
                Me.txtDebugMcast.Text = Me.lvConflicts.SelectedItems.Item(0).SubItems(Me.ColDebugMcast.Index).Text
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvConflicts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick
        Try
            ' The six port columns are sorted with the last argument True. Address, name, MAC,
            ' type and version columns are sorted with False.
            If e.Column = Me.ColV1CtlPort.Index OrElse e.Column = Me.ColSetupPort.Index OrElse e.Column = Me.ColSecSetupPort.Index OrElse _
                e.Column = Me.ColRouterPort.Index OrElse e.Column = Me.ColDebugPort.Index OrElse e.Column = Me.ColDebugSecPort.Index Then
                Call ListSorter.SortOnColumnClick(Me.lvConflicts, e.Column, True)
            Else
                Call ListSorter.SortOnColumnClick(Me.lvConflicts, e.Column, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub TextBoxChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtV1CtlPort.TextChanged, _
                txtV1Mcast.TextChanged, txtSetupPort.TextChanged, txtSecSetupPort.TextChanged, _
                txtRouterPort.TextChanged, txtSetupMcast.TextChanged, txtDebugPort.TextChanged, _
                    txtDebugSecPort.TextChanged, txtDebugMcast.TextChanged
        Try
            ' Only edits made while IgnoreClicks is False count; LoadData and the constructor set
            ' it while they fill the boxes.
            If Not IgnoreClicks Then
                InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub IPBoxKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtSetupMcast.KeyPress, txtV1Mcast.KeyPress, txtDebugMcast.KeyPress
        Try
            ' The helper gets the key code and a result of zero marks the key as rejected, so the
            ' key press is swallowed. A failure also swallows the key rather than letting it
            ' through.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        txtV1CtlPort.KeyPress, txtSetupPort.KeyPress, txtSecSetupPort.KeyPress, txtRouterPort.KeyPress, _
        txtDebugPort.KeyPress, txtDebugSecPort.KeyPress
        Try
            ' Same rule as the address boxes, but with the digits-only helper for the six port
            ' boxes.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Function LoadData() As Boolean
        Dim Tmp_IgnoreClicks As Boolean, CloseState As Boolean, DevMac As String, DevType As Integer
        Dim DevName As String, Vers As Version, ConflictsFound As Boolean, MatchFound As Boolean
        Dim Record As dbNetwork = Nothing, Items As ListViewItem, V1CtlPort As Integer, V1Mcast As String = ""
        Dim DebugSecPort As Integer, SetupMcast As String = "", DebugMcast As String = ""
        Dim SetupPort As Integer, SecSetupPort As Integer, RouterPort As Integer, DebugPort As Integer
        Dim V1CtlPortErr As Boolean, V1McastErr As Boolean, SetupPortErr As Boolean, SecSetupPortErr As Boolean
        Dim RouterPortErr As Boolean, SetupMcastErr As Boolean, DebugPortErr As Boolean, DebugSecPortErr As Boolean
        Dim DebugMcastErr As Boolean

        Dim SearchFilters As BoxConditions, DevList As List(Of dbBox) = Nothing
        Dim Cnt1 As Integer

        Try
            ' Saves the caller's IgnoreClicks state and restores it in Finally, so filling the
            ' boxes here never marks InfoChanged.
            Tmp_IgnoreClicks = IgnoreClicks
            IgnoreClicks = True

            CloseState = False
            ConflictsFound = False
            Me.lvConflicts.BeginUpdate()
            ' Removes the sorter before clearing and refilling, so the list is not re-sorted on
            ' every add. BeginUpdate is matched by EndUpdate in Finally.
            Me.lvConflicts.ListViewItemSorter = Nothing
            Me.lvConflicts.Items.Clear()

            'Search for devices that need attention
            SearchFilters = New BoxConditions
            SearchFilters.UseScanState = True
            ' Only devices in the StateLoaded scan state are checked.
            SearchFilters.ScanState = ScanStates.StateLoaded
            ' A failed read of the device list or of the network data sets CloseState, which makes
            ' LoadData return False. An empty device list leaves the boxes as they were and the
            ' conflict list hidden.
            If Not dbAccess.Boxes_GetAll(DevList, SearchFilters) Then
                CloseState = True
            Else
                If DevList.Count > 0 Then

                    If Not dbAccess.Network_GetAllData(m_NetRecs) Then
                        CloseState = True
                    Else

                        For Cnt1 = 0 To DevList.Count - 1
                            DevMac = DevList.Item(Cnt1).MacNum
                            DevType = DevList.Item(Cnt1).DevType
                            DevName = DevList.Item(Cnt1).BoxName
                            Vers = DevList.Item(Cnt1).GetVersion
                            ' A device with no name is shown by its MAC instead.
                            If DevName = "" Then
                                DevName = DevMac
                            End If

                            MatchFound = False
                            ' A device with no network record is left out of the list and makes
                            ' LoadData return False, but the other devices are still shown.
                            If m_NetRecs IsNot Nothing AndAlso m_NetRecs.ContainsKey(DevMac) Then
                                Record = m_NetRecs.Item(DevMac)
                                MatchFound = True
                            End If

                            If Not MatchFound Then
                                CloseState = True
                            Else
                                ' The first device actually added becomes the baseline. Using the
                                ' list count instead of the loop index means a skipped device
                                ' without a record never becomes the baseline.
                                If Me.lvConflicts.Items.Count = 0 Then
                                    V1CtlPort = Record.V1CtlPort
                                    V1Mcast = Record.V1Mcast
                                    SetupPort = Record.SetupPort
                                    SecSetupPort = Record.SecSetupPort
                                    RouterPort = Record.RouterPort
                                    SetupMcast = Record.SetupMcast
                                    DebugPort = Record.DebugPort
                                    DebugSecPort = Record.DebugSecPort
                                    DebugMcast = Record.DebugMcast
                                Else
                                    ' Every later device is compared only with the baseline, and
                                    ' each flag covers a whole column. Example: A and B with
                                    ' SetupPort 5000 and C with 5001 set only SetupPortErr, so the
                                    ' Setup Port box is not filled.
                                    If V1CtlPort <> Record.V1CtlPort Then
                                        V1CtlPortErr = True
                                        ConflictsFound = True
                                    End If
                                    If V1Mcast <> Record.V1Mcast Then
                                        V1McastErr = True
                                        ConflictsFound = True
                                    End If

                                    If SetupPort <> Record.SetupPort Then
                                        SetupPortErr = True
                                        ConflictsFound = True
                                    End If
                                    If SecSetupPort <> Record.SecSetupPort Then
                                        SecSetupPortErr = True
                                        ConflictsFound = True
                                    End If
                                    If RouterPort <> Record.RouterPort Then
                                        RouterPortErr = True
                                        ConflictsFound = True
                                    End If

                                    If SetupMcast <> Record.SetupMcast Then
                                        SetupMcastErr = True
                                        ConflictsFound = True
                                    End If
                                    If DebugPort <> Record.DebugPort Then
                                        DebugPortErr = True
                                        ConflictsFound = True
                                    End If
                                    If DebugSecPort <> Record.DebugSecPort Then
                                        DebugSecPortErr = True
                                        ConflictsFound = True
                                    End If
                                    If DebugMcast <> Record.DebugMcast Then
                                        DebugMcastErr = True
                                        ConflictsFound = True
                                    End If
                                End If

                                Items = New ListViewItem(DevName)
                                ' Needed so the per-cell ForeColor set for conflicting columns
                                ' below actually shows; otherwise the item's style covers all of
                                ' its cells.
                                Items.UseItemStyleForSubItems = False

                                ' This add order sets each value's sub-item index (1 to 9, then
                                ' MAC 10, type 11, version 12). MacCol, DevTypeCol, VersCol and
                                ' the designer columns all depend on it.
                                Items.SubItems.Add(Record.V1Mcast)
                                Items.SubItems.Add(Record.V1CtlPort)
                                Items.SubItems.Add(Record.SetupMcast)
                                Items.SubItems.Add(Record.SetupPort)
                                Items.SubItems.Add(Record.SecSetupPort)
                                Items.SubItems.Add(Record.RouterPort)
                                Items.SubItems.Add(Record.DebugMcast)
                                Items.SubItems.Add(Record.DebugPort)
                                Items.SubItems.Add(Record.DebugSecPort)
                                Items.SubItems.Add(DevMac)
                                Items.SubItems.Add(DevType)
                                Items.SubItems.Add(Vers.ToString)
                                Me.lvConflicts.Items.Add(Items)
                            End If
                        Next

                        ' Only fields on which all listed devices agree are copied into the boxes;
                        ' a conflicting field keeps whatever text the box already held.
                        If Not V1CtlPortErr Then Me.txtV1CtlPort.Text = V1CtlPort
                        If Not V1McastErr Then Me.txtV1Mcast.Text = V1Mcast

                        If Not SetupPortErr Then Me.txtSetupPort.Text = SetupPort
                        If Not SecSetupPortErr Then Me.txtSecSetupPort.Text = SecSetupPort
                        If Not RouterPortErr Then Me.txtRouterPort.Text = RouterPort
                        If Not SetupMcastErr Then Me.txtSetupMcast.Text = SetupMcast
                        If Not DebugPortErr Then Me.txtDebugPort.Text = DebugPort
                        If Not DebugSecPortErr Then Me.txtDebugSecPort.Text = DebugSecPort
                        If Not DebugMcastErr Then Me.txtDebugMcast.Text = DebugMcast
                    End If
                End If
            End If

            ' A width of -2 asks the list view to size each column automatically after the refill.
            For Each ColumnHeader As ColumnHeader In Me.lvConflicts.Columns
                ColumnHeader.Width = -2
            Next

            ' Shows the conflict label, list and Select button and uses the taller height only
            ' when some field differed.
            Call SetConflictState(ConflictsFound)

            If ConflictsFound Then
                ' Colors every row's cell in a conflicting column, not only the rows that differ
                ' from the baseline.
                For Each Items In Me.lvConflicts.Items
                    If V1CtlPortErr Then Items.SubItems.Item(Me.ColV1CtlPort.Index).ForeColor = CONF_COLOR
                    If V1McastErr Then Items.SubItems.Item(Me.ColV1Mcast.Index).ForeColor = CONF_COLOR
                    If SetupPortErr Then Items.SubItems.Item(Me.ColSetupPort.Index).ForeColor = CONF_COLOR
                    If SecSetupPortErr Then Items.SubItems.Item(Me.ColSecSetupPort.Index).ForeColor = CONF_COLOR
                    If RouterPortErr Then Items.SubItems.Item(Me.ColRouterPort.Index).ForeColor = CONF_COLOR
                    If SetupMcastErr Then Items.SubItems.Item(Me.ColSetupMcast.Index).ForeColor = CONF_COLOR
                    If DebugPortErr Then Items.SubItems.Item(Me.ColDebugPort.Index).ForeColor = CONF_COLOR
                    If DebugSecPortErr Then Items.SubItems.Item(Me.ColDebugSecPort.Index).ForeColor = CONF_COLOR
                    If DebugMcastErr Then Items.SubItems.Item(Me.ColDebugMcast.Index).ForeColor = CONF_COLOR
                Next
            End If

            Call ListSorter.SortListView(Me.lvConflicts)

            ' True only when devices and network data were read and every device had a record.
            LoadData = Not CloseState
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            Me.lvConflicts.EndUpdate()
            IgnoreClicks = Tmp_IgnoreClicks
        End Try

    End Function

    ''' <summary>
    ''' MsgShown tells the caller whether VerifyData already showed an error message. LocalChanged
    ''' is set when a committed device had a setup or debug routing value changed. The function
    ''' returns True both after a successful save and when there was nothing to save.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean, ByRef LocalChanged As Boolean) As Boolean
        Dim ErrState As Boolean, ErrMsg As String = "", DevMac As String, DevType As Integer
        Dim NetDataOK As Boolean, FoundSourceRoute As Boolean, SourceRouteRestart As Boolean
        Dim FoundNetChanges As Boolean, SourceNetRestart As Boolean, GetSimpleVers As Boolean
        Dim SaveDevList As List(Of String) = Nothing
        Dim GetDebugReset As Boolean, Items As ListViewItem, DevVersObj As Version
        Dim Tmp_NetRec As dbNetwork = Nothing
        Dim NewNetRec As dbNetwork = Nothing
        Dim NetPortChoices As List(Of NetPortTypes) = Nothing, NetAddrChoices As List(Of NetAddrTypes) = Nothing

        Try
            ' Saving runs only if the user edited a box or the conflict list is visible. A visible
            ' conflict list forces a save so the devices are brought into agreement even if no box
            ' was edited. With neither, nothing is written and True is returned.
            ErrState = False
            MsgShown = False
            LocalChanged = False
            FoundSourceRoute = False

            'If changes were made, save them
            If InfoChanged Or lvConflicts.Visible Then

                'Verify that data entered is valid
                If Not VerifyData(MsgShown) Then
                    ' A validation failure returns False with MsgShown already set, so cmdOK
                    ' leaves the form open.
                    ErrState = True
                Else

                    ' Set after VerifyData, whose Finally resets the cursor. The outer Finally
                    ' here restores it.
                    Me.Cursor = Cursors.WaitCursor

                    'Get filled out device record
                    NewNetRec = New dbNetwork
                    ' One record is built from the verified boxes and reused for every device;
                    ' only its MacNum is changed per device before the comparisons.
                    NewNetRec.V1CtlPort = Val(Me.txtV1CtlPort.Text)
                    NewNetRec.V1Mcast = Me.txtV1Mcast.Text
                    NewNetRec.SetupPort = Val(Me.txtSetupPort.Text)
                    NewNetRec.SecSetupPort = Val(Me.txtSecSetupPort.Text)
                    NewNetRec.RouterPort = Val(Me.txtRouterPort.Text)
                    NewNetRec.SetupMcast = Me.txtSetupMcast.Text
                    NewNetRec.DebugPort = Val(Me.txtDebugPort.Text)
                    NewNetRec.DebugSecPort = Val(Me.txtDebugSecPort.Text)
                    NewNetRec.DebugMcast = Me.txtDebugMcast.Text

                    ' The address groups written by Network_UpdateAddrPorts and the port types
                    ' passed to Devices_UpdateMultiRoutes. DebugSecPort is not among the port
                    ' types passed.
                    NetAddrChoices = New List(Of NetAddrTypes)
                    NetAddrChoices.Add(NetAddrTypes.V1Ctl)
                    NetAddrChoices.Add(NetAddrTypes.Setup)
                    NetAddrChoices.Add(NetAddrTypes.DEBUG)
                    NetPortChoices = New List(Of NetPortTypes)
                    NetPortChoices.Add(NetPortTypes.V1CtlPort)
                    NetPortChoices.Add(NetPortTypes.SetupPort)
                    NetPortChoices.Add(NetPortTypes.SecSetupPort)
                    NetPortChoices.Add(NetPortTypes.RouterPort)
                    NetPortChoices.Add(NetPortTypes.DebugPort)

                    ' Collects the MACs whose committed changes need a device restart; after the
                    ' loop it is passed to the main form.
                    SaveDevList = New List(Of String)

                    ' The multi-transaction wraps the whole loop. Each device gets its own Begin
                    ' and Commit or Rollback, so a failure on one device undoes only that device's
                    ' writes and the loop goes on. MultiEnd always runs in Finally.
                    If Not dbAccess.Transaction_MultiBegin() Then
                        ErrState = True
                    Else
                        Try
                            For Each Items In Me.lvConflicts.Items
                                Try
                                    ' The per-device flags are declared outside the loop, so they
                                    ' must be reset for each row or one device's result would
                                    ' carry over to the next.
                                    ErrMsg = ""
                                    NetDataOK = True
                                    Tmp_NetRec = Nothing
                                    DevVersObj = Nothing
                                    GetDebugReset = False
                                    GetSimpleVers = False
                                    SourceRouteRestart = False
                                    FoundNetChanges = False
                                    SourceNetRestart = False

                                    ' Reads the MAC, type and version from their fixed sub-item
                                    ' positions. The type text is converted implicitly to Integer.
                                    DevMac = Items.SubItems(MacCol).Text
                                    DevType = Items.SubItems(DevTypeCol).Text
                                    ' If the version text cannot be parsed, GetDebugReset stays
                                    ' False, so debug changes do not force a restart for that
                                    ' device.
                                    If Version.TryParse(Items.SubItems(VersCol).Text, DevVersObj) Then
                                        GetDebugReset = DEVINFO(DevType).UseDebugPorts.HasFeature(DevVersObj)
                                    End If

                                    ' For a device whose setup port type is Router, a router port
                                    ' change also needs a restart (see below).
                                    GetSimpleVers = (DEVINFO(DevType).SetupPortType = SetupPortTypes.Router)

                                    ' A device whose record is missing counts as a failure and
                                    ' sets ErrState, but the remaining devices are still saved.
                                    If m_NetRecs IsNot Nothing AndAlso m_NetRecs.ContainsKey(DevMac) Then
                                        Tmp_NetRec = m_NetRecs.Item(DevMac)
                                    End If
                                    If Tmp_NetRec Is Nothing Then
                                        NetDataOK = False
                                    Else

                                        'Get the network record to be sent to device
                                        NewNetRec.MacNum = DevMac

                                        ' Any V1 change, and any setup port, secondary setup port
                                        ' or setup address change, needs both a restart and a
                                        ' route update. A router port change needs a route update
                                        ' and a restart only for router-type setup. Debug port and
                                        ' address changes need a route update and a restart only
                                        ' with the debug feature. Example: a Router-type device
                                        ' whose only change is RouterPort 5000 to 5001 gets both
                                        ' flags, is queued for update, and sets LocalChanged.
                                        If NewNetRec.V1CtlPort <> Tmp_NetRec.V1CtlPort Then
                                            FoundNetChanges = True
                                            SourceNetRestart = True
                                        End If
                                        If NewNetRec.V1Mcast <> Tmp_NetRec.V1Mcast Then
                                            FoundNetChanges = True
                                            SourceNetRestart = True
                                        End If

                                        If NewNetRec.SetupPort <> Tmp_NetRec.SetupPort Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            SourceNetRestart = True
                                        End If
                                        If NewNetRec.SecSetupPort <> Tmp_NetRec.SecSetupPort Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            SourceNetRestart = True
                                        End If
                                        If NewNetRec.RouterPort <> Tmp_NetRec.RouterPort Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            If GetSimpleVers Then
                                                SourceNetRestart = True
                                            End If
                                        End If

                                        If NewNetRec.SetupMcast <> Tmp_NetRec.SetupMcast Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            SourceNetRestart = True
                                        End If

                                        If NewNetRec.DebugPort <> Tmp_NetRec.DebugPort Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            If GetDebugReset Then
                                                SourceNetRestart = True
                                            End If
                                        End If

                                        ' A secondary debug port change never sets
                                        ' SourceRouteRestart, so on its own it does not trigger
                                        ' the reminder message in cmdOK.
                                        If NewNetRec.DebugSecPort <> Tmp_NetRec.DebugSecPort Then
                                            FoundNetChanges = True
                                            If GetDebugReset Then
                                                SourceNetRestart = True
                                            End If
                                        End If


                                        If NewNetRec.DebugMcast <> Tmp_NetRec.DebugMcast Then
                                            SourceRouteRestart = True
                                            FoundNetChanges = True
                                            If GetDebugReset Then
                                                SourceNetRestart = True
                                            End If
                                        End If

                                        ' A device whose stored values already match the entered
                                        ' ones gets no transaction and no writes.
                                        If FoundNetChanges Then

                                            'Begin the transaction
                                            If Not dbAccess.Transaction_Begin(ErrMsg) Then
                                                NetDataOK = False
                                            Else

                                                If NetDataOK Then
                                                    'Update the network settings
                                                    If Not dbAccess.Network_UpdateAddrPorts(NewNetRec, NetAddrChoices) Then
                                                        NetDataOK = False
                                                    End If
                                                End If
                                                If NetDataOK Then
                                                    If SourceNetRestart Then
                                                        ' Marks the device as needing an update in the
                                                        ' database. The MAC is also added to SaveDevList
                                                        ' after commit so the main form's list is told.
                                                        If Not dbAccess.Boxes_SetUpdateRequired(True, DevMac) Then
                                                            NetDataOK = False
                                                        End If
                                                    End If
                                                End If

                                                If NetDataOK Then
                                                    ' Only device types whose info has RouterVals get
                                                    ' route updates; the old and new records let that
                                                    ' call compare the values it needs.
                                                    If DEVINFO(DevType).RouterVals Then
                                                        If Not dbAccess.Devices_UpdateMultiRoutes(DevMac, Tmp_NetRec, NewNetRec, NetPortChoices) Then
                                                            NetDataOK = False
                                                        End If
                                                    End If
                                                End If

                                                ' Any failed step rolls back this device's
                                                ' transaction. Commit happens only if every step
                                                ' succeeded.
                                                If Not NetDataOK Then
                                                    Call dbAccess.Transaction_Rollback()
                                                Else
                                                    'Commit the change to the database
                                                    If Not dbAccess.Transaction_Commit() Then
                                                        NetDataOK = False
                                                    Else
                                                        'Done with the transaction
                                                        ErrMsg = ""

                                                        ' The restart and reminder flags are recorded only
                                                        ' after a successful commit, so a rolled-back device
                                                        ' never triggers them.
                                                        If SourceRouteRestart Then
                                                            FoundSourceRoute = True
                                                        End If

                                                        If SourceNetRestart Then
                                                            SaveDevList.Add(DevMac)
                                                        End If

                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    ' An exception inside one device rolls back that device's
                                    ' transaction, and Finally turns it into ErrState while the
                                    ' loop moves on.
                                    NetDataOK = False
                                    Call dbAccess.Transaction_Rollback(ErrMsg)
                                    Trace.WriteLine(ex.ToString)
                                Finally
                                    If Not NetDataOK Then
                                        ErrState = True
                                    End If
                                End Try

                            Next
                        Catch ex As Exception
                            ErrState = True
                            Trace.WriteLine(ex.ToString)
                        Finally
                            ' LocalChanged and the main-form notice are set only if the
                            ' multi-transaction ends cleanly. If MultiEnd fails, the function
                            ' reports failure even when the devices were committed.
                            If Not dbAccess.Transaction_MultiEnd() Then
                                ErrState = True
                            Else
                                If FoundSourceRoute Then
                                    LocalChanged = True
                                End If
                                If SaveDevList.Count > 0 Then
                                    frmMaine.DefInstance.SetListUpdateRequired(True, SaveDevList)
                                End If
                            End If
                        End Try
                    End If
                End If
            End If

            ' A False result with MsgShown still False leads cmdOK to show its generic data error
            ' and close.
            SaveData = Not ErrState
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Shows or hides the conflict label, list and Select button and switches between the two
    ''' heights measured in Load. SaveData reads the list's visibility as a reason to save.
    ''' </summary>
    Private Function SetConflictState(ByVal ConflictState As Boolean) As Boolean
        Try

            If ConflictState Then
                Me.lblConflicts.ForeColor = FAIL_COLOR
                Me.lblConflicts.Visible = True
                Me.lvConflicts.Visible = True
                Me.cmdSelect.Visible = True
                Me.Height = ConflictsHeight
            Else
                Me.lblConflicts.Visible = False
                Me.lvConflicts.Visible = False
                Me.cmdSelect.Visible = False
                Me.Height = NormalHeight
            End If

            SetConflictState = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetConflictState = False
        End Try


    End Function

    ''' <summary>
    ''' Checks the six ports, then the three multicast addresses, and stops at the first problem. It
    ''' writes each value back in normalized form, which also marks InfoChanged. It then requires
    ''' all ports and all addresses to be distinct. On an error it shows one message, sets MsgShown
    ''' and focuses the failing box where there is one.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim ErrMsg As String, Cnt1 As Integer, NumInUse As Integer, AddrInUse As Integer
        Dim RqstNum As Integer, CheckVal As String, ErrField As Control = Nothing
        Dim ErrTxt As String = "", ErrText As TextBox = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            VerifyData = False
            MsgShown = False
            ErrMsg = ""
            ' These counts must match the number of cases in the two Select blocks below and the
            ' uniqueness checks at the end.
            NumInUse = 6
            AddrInUse = 3
            Dim NumVals As New List(Of Integer)
            Dim AddrVals As New List(Of String)
            Dim CheckParams As New AddrCheckParams

            ' The in-use checks get all six port types and all three address types this form edits
            ' as exclusions.
            CheckParams.ExcludePortTypes = New List(Of NetPortTypes)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.V1CtlPort)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.SetupPort)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.SecSetupPort)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.DebugSecPort)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.RouterPort)
            CheckParams.ExcludePortTypes.Add(NetPortTypes.DebugPort)

            CheckParams.ExcludeAddrTypes = New List(Of NetAddrTypes)
            CheckParams.ExcludeAddrTypes.Add(NetAddrTypes.V1Ctl)
            CheckParams.ExcludeAddrTypes.Add(NetAddrTypes.Setup)
            CheckParams.ExcludeAddrTypes.Add(NetAddrTypes.DEBUG)

            If ErrMsg = "" Then
                For Cnt1 = 1 To NumInUse
                    Select Case Cnt1
                        Case 1
                            ErrText = Me.txtV1CtlPort
                            ErrTxt = "V1 Control"
                        Case 2
                            ErrText = Me.txtSetupPort
                            ErrTxt = "Primary Setup"
                        Case 3
                            ErrText = Me.txtSecSetupPort
                            ErrTxt = "Secondary Setup"
                        Case 4
                            ErrText = Me.txtRouterPort
                            ErrTxt = "Router Setup"
                        Case 5
                            ErrText = Me.txtDebugPort
                            ErrTxt = "Primary Debug"
                        Case 6
                            ErrText = Me.txtDebugSecPort
                            ErrTxt = "Secondary Debug"
                    End Select

                    If ErrMsg = "" Then
                        CheckVal = Trim(ErrText.Text)
                        If Not ValidPort(CheckVal) Then
                            ErrMsg = "The " & ErrTxt & " Port must be a valid number between " & PORT_MIN & " and " & PORT_MAX & "."
                            ErrField = ErrText
                        Else
                            RqstNum = Val(CheckVal)

                            ' Writes the parsed number back, so text such as " 05000" becomes
                            ' "5000".
                            ErrText.Text = RqstNum

                            ' A port reported in use stops the checks; the in-use result depends
                            ' on the exclusions in CheckParams.
                            If dbAccess.Devices_PortInUse(RqstNum, CheckParams) Then
                                ErrMsg = "The " & ErrTxt & " Port that was entered is already in use.  Please enter a different port."
                                ErrField = ErrText
                            Else
                                ' Equal entries are stored once, so a repeated port leaves fewer
                                ' values than NumInUse and fails the uniqueness check later.
                                If Not NumVals.Contains(RqstNum) Then
                                    NumVals.Add(RqstNum)
                                End If
                            End If
                        End If
                        If Len(ErrMsg) > 0 Then
                            Exit For
                        End If
                    End If
                Next
            End If

            If ErrMsg = "" Then
                For Cnt1 = 1 To AddrInUse
                    Select Case Cnt1
                        Case 1
                            ErrText = Me.txtV1Mcast
                            ErrTxt = "V1"
                        Case 2
                            ErrText = Me.txtSetupMcast
                            ErrTxt = "Setup"
                        Case 3
                            ErrText = Me.txtDebugMcast
                            ErrTxt = "Debug"
                    End Select

                    If ErrMsg = "" Then
                        CheckVal = Trim(ErrText.Text)
                        If Not ValidMulticast(CheckVal) Then
                            ErrMsg = "A valid " & ErrTxt & " Multicast Address is required."
                            ErrField = ErrText
                        Else
                            ' The address is normalized by FixIP before the in-use check and the
                            ' uniqueness list, and the box shows that form.
                            CheckVal = FixIP(CheckVal)
                            ErrText.Text = CheckVal
                            If dbAccess.Devices_MulticastAddrInUse(CheckVal, CheckParams) Then
                                ErrMsg = "The " & ErrTxt & " Multicast Address that was entered is already in use.  Please enter a different address."
                                ErrField = ErrText
                            Else
                                If Not AddrVals.Contains(CheckVal) Then
                                    AddrVals.Add(CheckVal)
                                End If
                            End If
                        End If
                        If Len(ErrMsg) > 0 Then
                            Exit For
                        End If
                    End If
                Next
            End If

            If ErrMsg = "" Then
                ' Example: Primary and Secondary Setup both 5000 leave five distinct values
                ' instead of six, so this message is shown. ErrField stays Nothing, so focus does
                ' not move.
                If NumVals.Count <> NumInUse Then
                    ErrMsg = "Please enter unique values for all required ports."
                End If
            End If

            If ErrMsg = "" Then
                If AddrVals.Count <> AddrInUse Then
                    ErrMsg = "Please enter unique values for all multicast addresses."
                End If
            End If

            If ErrMsg = "" Then
                VerifyData = True
            Else
                ' MsgShown lets SaveData and cmdOK know a message was already shown, so the form
                ' stays open for correction.
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrMsg, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), "Invalid Data")
                If ErrField IsNot Nothing Then
                    If ErrField.Enabled Then ErrField.Focus()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception returns the value set so far, normally False, with MsgShown still
            ' False. cmdOK then shows its generic error and closes the form.
            Return VerifyData
        Finally
            ' Always puts the default cursor back, including on the early Return from the Catch.
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
