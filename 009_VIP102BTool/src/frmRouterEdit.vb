' Dialog for creating or editing one route on a router device: a source, stored as an input
' record, and a list of destinations, stored as output records grouped under a link ID, all read
' and written through dbAccess. Its behavior splits on the router's ActiveView: in the multicast
' view the source is unicast and the destinations multicast, while in the unicast view the source
' is multicast and the destinations unicast. Load fills the combo boxes in a fixed order, loads
' the stored input when InputID is at least 1, then fills the destination listview, while
' m_IgnoreClicks keeps the change handlers from setting m_SrcChanged and m_DstChanged. OK runs
' VerifyData and then SaveData, which writes the input and outputs in one transaction and can then
' build reverse routes. RouterObject must be assigned before the form loads.
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Friend Class frmRouterEdit
    Inherits System.Windows.Forms.Form

    '// Constants
    Private Const ANY_UNICAST As Integer = 0
    ''' <summary>
    ''' Item values for the source-type combo. ANY_UNICAST, ROUTER_UNICAST and MANUAL_UNICAST are
    ''' used in the multicast view. MANUAL_MULTICAST is used in the unicast view, where the other
    ''' items carry NetPortTypes values. LoadSourceData, VerifyData, SaveData and
    ''' SetupForAddressType compare the selected item's value against these.
    ''' </summary>
    Private Const ROUTER_UNICAST As Integer = 1
    Private Const MANUAL_UNICAST As Integer = 2
    Private Const MANUAL_MULTICAST As Integer = 0

    '// This is the object used for the form
    Private m_Router As clsRouter

    '// This is the original IP address it had
    Private m_OrigAddress As String = ""
    ''' <summary>
    ''' Port of the stored input, filled by LoadSourceData. SetupForAddressType puts it back into
    ''' the port box when the selected type is not one the router can route.
    ''' </summary>
    Private m_OrigPort As Integer = 0
    ''' <summary>
    ''' Link ID of the stored input, which stays -1 for a new route. It is compared with the current
    ''' link selection to enable Restore and to decide whether a link change counts as a source
    ''' change.
    ''' </summary>
    Private m_OrigOutputList As Integer = -1
    ''' <summary>
    ''' Previous selected indexes of cboType and cboOutputList. Their change handlers act only when
    ''' the new index differs, and they update these values in Finally even while clicks are
    ''' ignored, so selections made during setup are recorded as well.
    ''' </summary>
    Private m_LastTypeIndex As Integer = 0
    Private m_LastListIndex As Integer = 0
    '
    '// This is set to true if the destination list box was changed
    Private m_DstChanged As Boolean = False
    ''' <summary>
    ''' Set when the source fields, source type or link ID change outside setup. SaveData rewrites
    ''' the input record only when this is set, and cmdOK_Click skips saving when neither change
    ''' flag is set.
    ''' </summary>
    Private m_SrcChanged As Boolean = False
    '
    '// This is set while the program sets up the form.  The designer likes
    '// to mess around with index values when filling the drop-down list boxes.
    '// We can't get correct values to save to the repeater table unless the
    '// passed string inputs are ignored during setup.
    '
    Private m_IgnoreClicks As Boolean = False
    '
    '// Listview column sorters
    Private m_DstSorter As clsListViewSorter
    '
    Private m_ActiveLists As List(Of Integer) = Nothing
    ''' <summary>
    ''' Tracks the current scale factor. ScaleControl updates it, and SetupButtonImages reads it to
    ''' choose between large and small images.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' ID of the stored route being edited, or 0 for a new route. Load treats any value of 1 or
    ''' more as an existing route. After a successful commit, SaveData writes the newly allocated ID
    ''' back here, so a second save updates the route instead of adding another.
    ''' </summary>
    Public Property InputID As Integer = 0

    '============================================================================
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)

        ' Runs whenever WinForms rescales the form. The base scaling is applied first, then the
        ' scaler's factor is updated before the button image and the listview column widths are
        ' recalculated from it.
        Try

            MyBase.ScaleControl(factor, specified)
            '
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(lvDst, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    '=============================================================================
    Private Sub frmRouterEdit_Load(sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setup order matters. The sorter must exist before any destination fill, and the router
        ' address list must be filled before SetupTypeList decides whether to offer the Router
        ' type. LoadSourceData must set m_OrigOutputList and m_OrigAddress before
        ' LoadOrigOutputList and SetupForAddressType read them. A failed step only clears
        ' ReturnVal, so later steps still run.
        Dim ReturnVal As Boolean

        Try

            '// Assume success (overconfident, I guess)
            ReturnVal = True
            '
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            '
            Me.Icon = My.Resources.BoxGray
            pbLink.BackColor = frmRouterMain.LINK_COLOR
            ' The reverse-route box starts hidden and checked, and SetupForAddressType shows it
            ' when ReverseRouteAllowed permits. A TTL of 64 is the default for new routes and is
            ' replaced by the stored value in LoadSourceData.
            chkReverseRoutes.Visible = False
            chkReverseRoutes.Checked = True
            txtTTL.Text = 64
            '
            '// Max lengths of inputs
            txtSrcPort.MaxLength = Len(CStr(PORT_MAX))
            '
            CreateListSorters()
            '
            SetupRouterAddrList()
            '
            '// Setup the port type drop-down list
            If Not SetupTypeList() Then ReturnVal = False
            '
            '// Get output lists used by routes
            If Not SetupOutputList() Then ReturnVal = False
            '
            '// Load all the source details
            If Not LoadSourceData() Then ReturnVal = False
            '
            '// Load the output list and allow refills
            If Not LoadOrigOutputList() Then ReturnVal = False
            '
            '// Setup source fields
            If Not SetupForAddressType() Then ReturnVal = False

        Catch ex As Exception
            ' An exception during setup is treated like a failed step, so the warning below can
            ' still appear.
            ReturnVal = False
            Trace.WriteLine(ex.ToString())

        Finally
            '
            m_IgnoreClicks = False
            ' Cleared here so that the form opens with no pending changes, whatever setup touched.
            ' Pressing OK without edits then closes the dialog with Cancel.
            m_DstChanged = False
            m_SrcChanged = False
            Me.Cursor = Cursors.Default
            '
            If InputID >= 1 And Not ReturnVal Then
                ' The warning is shown only for existing routes. A new route with InputID 0 opens
                ' without a warning even if a setup step failed.
                MsgBox("Errors occurred and the route settings might not be shown correctly.", _
                    MsgBoxStyle.Exclamation, "Route Error")
            End If
            '
        End Try

    End Sub

    '=============================================================================
    Public Property RouterObject As clsRouter
        Get
            ' The router must be assigned before the form loads, because every setup step reads
            ' m_Router's view, MAC number or network information.
            RouterObject = m_Router
        End Get
        Set(ByVal Value As clsRouter)
            m_Router = Value
        End Set
    End Property

    '=============================================================================
    Private Sub cboOutputList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboOutputList.SelectedIndexChanged
        
        Dim NewIndex As Integer

        Try

            '// Get the current index
            NewIndex = cboOutputList.SelectedIndex
            '
            '// Only continue if the value if the control isn't ignoring clicks
            '// and the index value has changed
            If Not m_IgnoreClicks Then
                ' On a real change, the destination rows are reloaded from the database for the
                ' newly chosen link ID. FillDestList also clears m_DstChanged, so destination
                ' edits made before switching links are dropped. Choosing New Link ID gives -1 and
                ' leaves the list empty.
                If NewIndex <> m_LastListIndex Then
                    Dim OutList As Integer
                    '
                    OutList = GetOutputList()
                    '
                    If OutList <> m_OrigOutputList Then m_SrcChanged = True
                    SetLinkImageState()
                    SetRestoreButtonState()
                    FillDestList(OutList)

                    '
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            '
            '// Finally update the current index value
            m_LastListIndex = NewIndex
            '
        End Try

    End Sub

    '=============================================================================
    Private Sub cboSrcAddr_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboSrcAddr.SelectedIndexChanged

        ' Choosing a different router address marks the source as changed. The chosen value
        ' reaches the input record through VerifyData, which copies it into txtSrcAddr.
        Try

            '// Only continue if the value if the control isn't ignoring clicks
            If Not m_IgnoreClicks Then
                m_SrcChanged = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub cboType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboType.SelectedIndexChanged

        Dim NewIndex As Integer

        Try

            '// Get the current index
            NewIndex = cboType.SelectedIndex
            '
            '// Only continue if the value if the control isn't ignoring clicks
            '// and the index value has changed
            If Not m_IgnoreClicks Then
                ' Changing the type also resets the address fields through SetupForAddressType. In
                ' the unicast view that either fills them from the router or restores the original
                ' address and port.
                If NewIndex <> m_LastTypeIndex Then
                    m_SrcChanged = True
                    SetupForAddressType()

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            '
            '// Finally update the current index value
            m_LastTypeIndex = NewIndex
            '
        End Try

    End Sub

    '=============================================================================
    Private Sub cmdCancel_Click(sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' A Cancel result tells the caller that nothing was saved.
        Try
            '
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub cmdOK_Click(sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            Dim ReturnVal As Boolean

            ' Nothing is saved when neither flag is set, and the dialog returns Cancel rather than
            ' OK. When SaveData fails, DialogResult is left unset, so the dialog stays open for
            ' corrections.
            If m_SrcChanged Or m_DstChanged Then
                '
                ReturnVal = SaveData()
                '
                If ReturnVal Then
                    DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            Else
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub cmdAdd_Click(sender As Object, e As System.EventArgs) Handles cmdAdd.Click

        ' Opens the destination entry dialog and appends each returned record whose address:port
        ' key is not already in the listview. In the multicast view, the user must confirm before
        ' a second destination is added to a list that already holds one.
        Dim ItemKey As String
        Dim NewOkay As Boolean
        Dim DstForm As frmRouterDest
        Dim NewOutputItem As ListViewItem
        Dim NewOutputRec As dbRouterOutput
        Dim EnteredItems As List(Of dbRouterOutput)
        Dim CurKeys As HashSet(Of String)

        Try

            NewOkay = True
            '// May want to implement this to only allow one multicast destination
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                If lvDst.Items.Count = 1 Then
                    If MsgBox("A single multicast destination is recommended for this route.  " & _
                        "Do you want to continue to add another destination?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, _
                        "Add Multiple Destinations") <> MsgBoxResult.Yes Then
                        NewOkay = False
                    End If
                End If
            End If
            '
            If NewOkay Then
                DstForm = New frmRouterDest
                '
                DstForm.RouterObject = m_Router
                '
                '// These are the defaults that are used when items are entered with no port
                DstForm.DefaultDevicePort = GetDefaultDevicePort()
                ' Both defaults are 0 in the multicast view. In the unicast view they come from
                ' the source port text and from the router's default for the selected port type.
                DstForm.DefaultRouterPort = GetDefaultRouterPort()
                '
                If DstForm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    '
                    '// An item is created here for each record that was entered.
                    EnteredItems = DstForm.EnteredItems
                    If EnteredItems IsNot Nothing Then
                        If EnteredItems.Count > 0 Then
                            '
                            '// Keep a list of all the items that will be in the listview.
                            '// Some are already present and wouldn't need to be added.
                            CurKeys = New HashSet(Of String)
                            For Each NewOutputItem In lvDst.Items
                                CurKeys.Add(NewOutputItem.Name)
                            Next
                            '
                            Try
                                lvDst.BeginUpdate()
                                ' The sorter is detached so that each Add does not trigger a
                                ' re-sort. Sorting is applied again through SortListView once all
                                ' items are in.
                                lvDst.ListViewItemSorter = Nothing
                                '
                                For Each NewOutputRec In EnteredItems
                                    '
                                    '// This is used as the key value in the listview
                                    ItemKey = BuildDestName(NewOutputRec.Addr, NewOutputRec.Port)
                                    '
                                    '// Only continue with this new record if not add to the listview already
                                    If Not CurKeys.Contains(ItemKey) Then
                                        '
                                        '// Add the new item
                                        If AddDestinationItem(NewOutputRec) Then
                                            '
                                            m_DstChanged = True
                                            CurKeys.Add(ItemKey)
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString())
                            Finally
                                lvDst.EndUpdate()
                            End Try
                            '
                            '// Make the columns all line up properly
                            lvDst.Columns(lvDst.Columns.Count - 1).Width = -2
                            ' A width of -2 makes the last column size itself. The list is then
                            ' sorted again with the current sort settings.
                            m_DstSorter.SortListView(lvDst)
                        End If
                    End If
                End If

                ' The entry dialog is disposed whether or not it returned OK.
                DstForm.Dispose()
                DstForm = Nothing
                '
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub cmdDelete_Click(sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Try

            DeleteSelectedItems()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub cmdRestore_Click(sender As Object, e As System.EventArgs) Handles cmdRestore.Click

        ' Reselects the stored link ID and reloads its destinations from the database, which
        ' discards destination edits. m_SrcChanged is not reset here.
        Try
            LoadOrigOutputList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub


    '=============================================================================
    Private Sub lvDst_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDst.ColumnClick

        Dim LCode As Integer

        Try
            ' The ignore flag is raised while sorting and afterwards set to False, not back to its
            ' earlier value.
            m_IgnoreClicks = True
            LCode = e.Column
            '
            If LCode = chDstAddr.Index Then
                '// Secondary sort on the port column
                m_DstSorter.SortOnColumnClick(lvDst, e.Column, False, True)

            ElseIf LCode = chDstPort.Index Then
                '// Secondary sort on the address column
                m_DstSorter.SortOnColumnClick(lvDst, e.Column, True)

            Else
                m_DstSorter.SortOnColumnClick(lvDst, e.Column)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            m_IgnoreClicks = False

        End Try

    End Sub

    '=============================================================================
    Private Sub lvDst_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvDst.KeyDown

        Try

            ' Delete in the listview removes the selected rows, just as the Delete button does.
            If e.KeyCode = Keys.Delete Then
                DeleteSelectedItems()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Sub txtSrcAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSrcAddr.KeyPress

        Dim KeyAscii As Integer
        Try

            ' Allow_IPDigits_Only receives the character code. The keystroke is swallowed when the
            ' code comes back as 0, and on any exception it is swallowed as well.
            KeyAscii = AscW(e.KeyChar)
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True

        End Try

    End Sub

    '=============================================================================
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTTL.KeyPress, txtSrcPort.KeyPress

        Dim KeyAscii As Integer
        Try

            ' Same filtering for the TTL and source port boxes, using the digits-only check.
            KeyAscii = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True

        End Try

    End Sub

    '=============================================================================
    Private Sub SrcBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSrcAddr.TextChanged, txtTTL.TextChanged, txtSrcPort.TextChanged

        ' Edits to the address, TTL and port all mark the source as changed, except while setup,
        ' verification or a link restore holds m_IgnoreClicks.
        Try
            '
            '// Only continue if the value if the control isn't ignoring clicks
            If Not m_IgnoreClicks Then
                m_SrcChanged = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    '=============================================================================
    Private Function AddDestinationItem(ByVal OutputRec As dbRouterOutput) As Boolean

        ' Adds one listview row for an output record: the description from the router, then the
        ' address and port subitems. The Name is the address:port key used for duplicate checks.
        ' The address subitem's Tag holds the IP sequence that m_DstSorter sorts on. The code
        ' assumes the columns run description, address, port, so that chDstAddr.Index matches the
        ' first added subitem.
        Dim ReturnVal As Boolean
        Dim AddrDesc As String
        Dim AddrSeq As String
        Dim NewOutputItem As ListViewItem

        Try

            ' A multicast description is looked up by address and port, while a unicast
            ' description uses the address alone.
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                AddrDesc = m_Router.GetMulticastDesc(OutputRec.Addr, OutputRec.Port)
            Else
                AddrDesc = m_Router.GetUnicastDesc(OutputRec.Addr)
            End If
            '
            '// Build a new listview item and subitems
            AddrSeq = BuildIPSeq(OutputRec.Addr)
            '
            NewOutputItem = New ListViewItem(AddrDesc)
            NewOutputItem.Name = BuildDestName(OutputRec.Addr, OutputRec.Port)
            NewOutputItem.SubItems.Add(OutputRec.Addr)
            NewOutputItem.SubItems(chDstAddr.Index).Tag = AddrSeq
            NewOutputItem.SubItems.Add(OutputRec.Port)
            lvDst.Items.Add(NewOutputItem)
            '
            ReturnVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function BuildDestName(ByVal Addr As String, ByVal Port As Integer) As String

        Return Addr & ":" & Port

    End Function

    '=============================================================================
    Private Function CreateListSorters() As Boolean

        ' The sorter is set up once at load to sort ascending on the address column, using each
        ' subitem's Tag as text. Addresses therefore sort by their built IP sequence rather than
        ' by their display string.
        Dim ReturnVal As Boolean

        Try
            '
            '// Setup the list sorting by IP address field.
            '// This sorts using the IP sequence stored in the tag field of each listviewitem.
            m_DstSorter = New clsListViewSorter
            m_DstSorter.ColumnForSort = chDstAddr.Index
            m_DstSorter.UseColumnTag = True
            m_DstSorter.IsNumericColumn = False
            m_DstSorter.OrderForSort = SortOrder.Ascending
            '
            ReturnVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function

    '// Creates the opposite direction route when a bi-directional source is used
    '=============================================================================
    Private Function CreateReverseRoute(ByVal MainInputRec As dbRouterInput, ByVal MainOutputRec As dbRouterOutput) As Boolean

        ' Makes sure traffic can flow back along one output of the main route. It finds or creates
        ' an input on the output's port with the opposite multicast flag, then makes sure that
        ' input's output list sends to the main input's address and port. Any new input and output
        ' are written in one transaction. It returns False when a rule rejects the pair or a
        ' lookup or write fails, and True when nothing needed adding.
        Dim ReturnVal As Boolean
        Dim InputMac As String
        Dim OkayToCont As Boolean
        Dim SingleList As Integer
        Dim OutListID As Integer
        Dim PreSaveMsg As String = ""
        Dim RevInput As dbRouterInput = Nothing
        Dim NewRevOutput As dbRouterOutput = Nothing
        Dim Curinput As dbRouterInput = Nothing
        Dim InputList As List(Of dbRouterInput) = Nothing
        Dim NeedNewInput As Boolean
        Dim NeedNewOutput As Boolean

        Try

            OkayToCont = True
            NeedNewInput = False
            NeedNewOutput = False
            '
            '// Source port must be different
            If MainInputRec.Port <> MainOutputRec.Port Then
                '
                '// Input and output records must belong to the same device
                If MainInputRec.MacNum <> MainOutputRec.MacNum Then
                    OkayToCont = False
                Else
                    '
                    '// Device mac belongs to this device
                    InputMac = MainInputRec.MacNum
                    ' Only pairs whose input and output carry this router's MAC are reversed. A
                    ' mismatch leaves OkayToCont False without writing anything.
                    If InputMac <> m_Router.MacNum Then
                        OkayToCont = False
                    Else
                        '
                        '// Destination must be a specific device address with configured port
                        If MainInputRec.Addr = "0.0.0.0" Or MainInputRec.Addr.Length = 0 Then
                            OkayToCont = False

                        Else

                            '// The new input record is the opposite of the main input's unicast or multicast state
                            Dim NewRevInputIsMulticast As Boolean = Not MainInputRec.MCast
                            '
                            '// Get a list of current inputs that send to the main output's port
                            If OkayToCont Then
                                If Not dbAccess.RouterInputs_GetAllForPort(InputMac, MainOutputRec.Port, InputList) Then
                                    OkayToCont = False
                                Else
                                    If InputList.Count = 0 Then
                                        NeedNewInput = True
                                        RevInput = New dbRouterInput
                                        RevInput.MacNum = InputMac
                                        RevInput.InputID = dbAccess.RouterInputs_GetNextID(InputMac)
                                        RevInput.MCast = NewRevInputIsMulticast
                                        RevInput.Addr = If(NewRevInputIsMulticast, MainOutputRec.Addr, "0.0.0.0")
                                        RevInput.Port = MainOutputRec.Port
                                        RevInput.WhiteList = -1
                                        RevInput.OutputList = -1
                                        RevInput.MCastTTL = MainInputRec.MCastTTL
                                        '
                                        If RevInput.InputID = 0 Then
                                            OkayToCont = False
                                        ElseIf NewRevInputIsMulticast Then
                                            '// Reverse multicast address must be valid.
                                            If Not ValidMulticast(RevInput.Addr, True) Then
                                                OkayToCont = False
                                            End If
                                        End If
                                        '
                                    Else
                                        '
                                        For Each Curinput In InputList
                                            If Curinput.MCast = NewRevInputIsMulticast Then
                                                If Curinput.Addr = MainOutputRec.Addr Then
                                                    RevInput = Curinput
                                                    Exit For
                                                ElseIf Not NewRevInputIsMulticast Then
                                                    If Curinput.Addr = "0.0.0.0" Then
                                                        RevInput = Curinput
                                                    End If
                                                End If
                                            End If
                                        Next
                                        '
                                        '// No input to use
                                        If RevInput Is Nothing Then OkayToCont = False
                                    End If
                                End If
                            End If
                            '
                            '// Get the reverse output list for the current input
                            If OkayToCont Then
                                ' An existing input that has no output list stops the reverse
                                ' route. A new input first reuses the list that
                                ' RouterOutputs_GetSingleList returns for the main input's address
                                ' and port. Only when that is -1 is a new list ID allocated, and
                                ' -1 from that call means none is available.
                                OutListID = RevInput.OutputList
                                '
                                If OutListID = -1 Then
                                    If Not NeedNewInput Then
                                        OkayToCont = False
                                    Else
                                        '// We'd need a new input at this point, but the main port may be shared
                                        '// with another route.
                                        SingleList = dbAccess.RouterOutputs_GetSingleList(InputMac, MainInputRec.Addr, MainInputRec.Port)
                                        If SingleList = -1 Then
                                            OutListID = dbAccess.RouterOutputs_GetNextListID(InputMac)
                                            If OutListID = -1 Then
                                                OkayToCont = False
                                            Else
                                                NeedNewOutput = True
                                                RevInput.OutputList = OutListID
                                            End If
                                        Else
                                            OutListID = SingleList
                                            RevInput.OutputList = OutListID
                                        End If
                                    End If
                                Else
                                    ' For an existing list, the output back to the main input is
                                    ' added only when that address and port is not already in it,
                                    ' so repeated saves do not duplicate it.
                                    If Not dbAccess.RouterOutputs_Exists(InputMac, OutListID, MainInputRec.Addr, MainInputRec.Port) Then
                                        NeedNewOutput = True
                                    End If
                                End If

                                If OkayToCont And NeedNewOutput Then
                                    NewRevOutput = New dbRouterOutput
                                    NewRevOutput.MacNum = InputMac
                                    NewRevOutput.OutputList = OutListID
                                    NewRevOutput.OutputID = dbAccess.RouterOutputs_GetNextOutputID(InputMac, OutListID)
                                    NewRevOutput.Addr = MainInputRec.Addr
                                    NewRevOutput.Port = MainInputRec.Port
                                    '
                                    If NewRevOutput.OutputID = 0 Then
                                        OkayToCont = False
                                    ElseIf Not NewRevInputIsMulticast Then
                                        '// Save a multicast address only if it's valid
                                        If Not ValidMulticast(NewRevOutput.Addr, True) Then
                                            OkayToCont = False
                                        End If
                                    End If
                                End If
                            End If

                            '// Save the new reverse input and/or output
                            If OkayToCont And (NeedNewInput Or NeedNewOutput) Then
                                '
                                If Not dbAccess.Transaction_Begin(PreSaveMsg) Then
                                    OkayToCont = False
                                    '
                                Else
                                    '
                                    If OkayToCont Then
                                        ' The input is written before the output. A failure in
                                        ' either rolls back both, so neither half of a new reverse
                                        ' route is committed alone.
                                        If NeedNewInput Then
                                            If Not dbAccess.RouterInputs_Add(RevInput) Then
                                                OkayToCont = False
                                            End If
                                        End If
                                    End If
                                    '
                                    If OkayToCont Then
                                        If NeedNewOutput Then
                                            If Not dbAccess.RouterOutputs_Add(NewRevOutput) Then
                                                OkayToCont = False
                                            End If
                                        End If
                                    End If
                                    '
                                    If OkayToCont Then
                                        OkayToCont = dbAccess.Transaction_Commit()
                                    Else
                                        dbAccess.Transaction_Rollback()
                                    End If
                                End If
                                '
                            End If

                        End If
                    End If
                End If
            End If
            
            ReturnVal = OkayToCont


        Catch ex As Exception
            ' This rollback passes PreSaveMsg, which Transaction_Begin filled, while the normal
            ' failure path above calls it without an argument.
            dbAccess.Transaction_Rollback(PreSaveMsg)
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function DeleteSelectedItems() As Boolean

        ' Removes all selected rows and marks the destinations as changed only when something was
        ' removed. Afterwards the focused row is selected, so the next Delete press has a
        ' selection to act on.
        Dim CurItem As ListViewItem
        Dim ReturnVal As Boolean

        Try
            '
            If lvDst.SelectedItems.Count > 0 Then
                lvDst.BeginUpdate()
                For Each CurItem In lvDst.SelectedItems
                    CurItem.Remove()
                    m_DstChanged = True
                Next
                '
                If lvDst.Items.Count > 0 AndAlso lvDst.SelectedItems.Count = 0 AndAlso lvDst.FocusedItem IsNot Nothing Then
                    lvDst.FocusedItem.Selected = True
                End If
                '
                '// Make the columns all line up properly
                lvDst.Columns(lvDst.Columns.Count - 1).Width = -2
                '
            End If
            '
            ReturnVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        Finally
            lvDst.EndUpdate()

        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function FillDestList(ByVal OutputList As Integer) As Boolean

        ' Rebuilds the listview from the stored outputs of one link ID, and -1 leaves it empty. It
        ' always clears m_DstChanged, since the shown rows then match the database. A row that
        ' fails to add makes the result False without stopping the remaining rows.
        Dim ReturnVal As Boolean
        Dim RouterDestRecord As dbRouterOutput
        Dim OutputRecs As List(Of dbRouterOutput) = Nothing

        Try

            ReturnVal = True
            '
            lvDst.BeginUpdate()
            lvDst.Items.Clear()
            lvDst.ListViewItemSorter = Nothing
            '
            If OutputList >= 0 Then
                If Not dbAccess.RouterOutputs_GetList(m_Router.MacNum, OutputList, OutputRecs) Then
                    ReturnVal = False

                ElseIf OutputRecs.Count > 0 Then
                    For Each RouterDestRecord In OutputRecs
                        If Not AddDestinationItem(RouterDestRecord) Then
                            ReturnVal = False
                        End If
                    Next
                End If
            End If
            '
            lvDst.Columns(lvDst.Columns.Count - 1).Width = -2
            m_DstSorter.SortListView(lvDst)
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        Finally
            '
            m_DstChanged = False
            lvDst.EndUpdate()
            '
        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function GetDefaultDevicePort() As Integer

        ' Gives the destination dialog a port for entries typed without one. In the unicast view
        ' this is the source port when it passes ValidPort, otherwise 0; in the multicast view it
        ' is always 0.
        Dim PortStr As String
        Dim PortVal As Integer

        Try

            '// For multicast it's the source addr port.  For unicast it
            '// doesn't matter because a specific device port is selected
            '// from a list that is defined by the selected port type.
            PortVal = 0
            '
            If m_Router.ActiveView = clsRouter.VIEW_UNICAST Then
                PortStr = txtSrcPort.Text
                If PortStr.Length > 0 Then
                    If ValidPort(PortStr, True) Then
                        PortVal = CInt(PortStr)
                    End If
                End If
            End If
            '
            GetDefaultDevicePort = PortVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            GetDefaultDevicePort = 0

        End Try


    End Function

    '=============================================================================
    Private Function GetDefaultRouterPort() As Integer

        ' In the multicast view nothing is assigned, so the function returns Integer's default of
        ' 0. In the unicast view the selected port type, or 0 when nothing is selected, is passed
        ' to the router's GetDefaultRouterPort.
        Dim PortTypeVal As Integer

        Try

            '// For multicast it's the source addr port.  For unicast it
            '// doesn't matter because a specific device port is selected
            '// from a list that is defined by the selected port type.
            PortTypeVal = 0
            '
            If m_Router.ActiveView = clsRouter.VIEW_UNICAST Then
                If Not cboType.SelectedItem Is Nothing Then
                    PortTypeVal = CType(cboType.SelectedItem, clsItemForList).ItemVal
                Else
                    PortTypeVal = 0
                End If
                '
                GetDefaultRouterPort = m_Router.GetDefaultRouterPort(PortTypeVal)
            End If
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            GetDefaultRouterPort = 0

        End Try

    End Function
    '=============================================================================
    Private Function GetOutputList() As Integer

        ' Returns the selected link ID. The result is -1 when nothing is selected or when New Link
        ' ID is chosen, since that item's value is -1.
        Try

            '// Get the key from the control
            GetOutputList = -1
            '
            If Not cboOutputList.SelectedItem Is Nothing Then
                Dim TempList As Integer
                '
                TempList = CType(cboOutputList.SelectedItem, clsItemForList).ItemVal
                GetOutputList = TempList
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            GetOutputList = -1

        End Try

    End Function

    '=============================================================================
    Private Function LoadOrigOutputList() As Boolean

        ' Selects the stored link ID without triggering change handling, adding it as a new combo
        ' item when it is not among the listed ones. It then refreshes the link image, the Restore
        ' button and the destination rows. The earlier ignore state is saved and restored, so a
        ' call during Load keeps clicks ignored until Load finishes.
        Dim ReturnVal As Boolean
        Dim AllowedSave As Boolean

        Try

            ReturnVal = True
            AllowedSave = m_IgnoreClicks
            m_IgnoreClicks = True
            '
            If Not SelectComboByValue(cboOutputList, CInt(m_OrigOutputList)) Then
                If m_OrigOutputList <> -1 Then
                    cboOutputList.Items.Add(New clsItemForList(m_OrigOutputList, m_OrigOutputList))
                    cboOutputList.SelectedIndex = cboOutputList.Items.Count - 1
                End If
            End If
            If Not SetLinkImageState() Then ReturnVal = False
            If Not SetRestoreButtonState() Then ReturnVal = False
            If Not FillDestList(m_OrigOutputList) Then ReturnVal = False
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        Finally
            m_IgnoreClicks = AllowedSave
        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function LoadSourceData() As Boolean

        ' Resets the original values, so a new route keeps -1 as its link ID and a blank address.
        ' For an existing route it reads the stored input and picks the source type.
        ' SelectComboByValue returning True means a match, and OkayToCont then turns False to
        ' suppress the Manual fallback.
        Dim ReturnVal As Boolean
        Dim OkayToCont As Boolean
        Dim NetType As VoipDeviceInfo.DeviceEnums.NetPortTypes
        Dim InputRec As dbRouterInput = Nothing

        Try
            '
            ReturnVal = True
            m_OrigAddress = ""
            m_OrigPort = 0
            m_OrigOutputList = -1
            OkayToCont = True
            '
            If InputID >= 1 Then
                '
                If Not dbAccess.RouterInputs_GetItem(m_Router.MacNum, InputID, InputRec) Then
                    '
                    ReturnVal = False
                Else
                    '// Save the current setting in case the user wants to change it later
                    m_OrigAddress = InputRec.Addr
                    m_OrigPort = InputRec.Port
                    m_OrigOutputList = InputRec.OutputList
                    '
                    '// Post the source info
                    If Not SetAddressFields(m_OrigAddress, m_OrigPort) Then
                        ReturnVal = False
                    End If

                    txtTTL.Text = InputRec.MCastTTL

                    If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                        If m_OrigAddress = "0.0.0.0" Then
                            '
                            If SelectComboByValue(cboType, ANY_UNICAST) Then
                                OkayToCont = False
                            End If
                        Else
                            If SelectStrComboByValue(cboSrcAddr, m_OrigAddress) Then
                                If SelectComboByValue(cboType, ROUTER_UNICAST) Then
                                    OkayToCont = False
                                End If
                            End If
                        End If
                        '
                        '// Select "Manual" if no other type matched
                        If OkayToCont Then
                            If Not SelectComboByValue(cboType, MANUAL_UNICAST) Then
                                ReturnVal = False
                            End If
                        End If

                    Else
                        '
                        If Not m_Router.LocalNetwork Is Nothing Then
                            ' In the unicast view, the router's local network reports which port
                            ' type the stored address and port belong to. A known type present in
                            ' the combo is selected; otherwise the Manual item with value 0 is
                            ' selected.
                            NetType = m_Router.LocalNetwork.GetNetPortType(m_OrigAddress, m_OrigPort)
                            If NetType <> NetPortTypes.Unknown Then
                                If SelectComboByValue(cboType, CInt(NetType)) Then
                                    OkayToCont = False
                                End If
                            End If
                        End If
                        '
                        '// Select "Manual Entry" if there are no ports on this device for the target
                        If OkayToCont Then
                            If Not SelectComboByValue(cboType, 0) Then
                                ReturnVal = False
                            End If
                        End If
                    End If

                End If
            End If
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function


    '=============================================================================
    Private Function ReverseRouteAllowed(ByVal AddrType As Integer) As Boolean

        ' Reverse routes are offered in the unicast view for every source type, and in the
        ' multicast view for every type except Any Address. SetupForAddressType uses this to show
        ' the checkbox, and SaveData uses it to decide whether to honor the checkbox.
        Dim ReturnVal As Boolean

        Try

            ReturnVal = False
            '
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                If AddrType <> ANY_UNICAST Then
                    ReturnVal = True
                End If
            Else
                ReturnVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return ReturnVal

        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function SaveData() As Boolean

        ' Validates the form, allocates the IDs a new route needs, builds the input and output
        ' records and writes them in one transaction. Its result is whether that transaction
        ' committed, not ReturnVal, so reverse-route failures after the commit still return True.
        ' When the save does not commit, the generic message in Finally appears only if no earlier
        ' message or prompt was shown.
        Dim ReturnVal As Boolean
        Dim InTransaction As Boolean
        Dim MsgShown As Boolean
        Dim DoReverse As Boolean
        Dim ReverseErrors As Boolean
        Dim MainMac As String
        Dim tempStr As String
        Dim DestAddr As String
        Dim AddrType As Integer
        Dim DestPort As Integer
        Dim DestID As Integer
        Dim InputID As Integer
        Dim OutputList As Integer
        Dim PreSaveMsg As String = ""
        Dim MainInputRec As dbRouterInput = Nothing
        Dim NewOutput As dbRouterOutput = Nothing
        Dim AddrKeys As List(Of String) = Nothing
        Dim TempKeys As HashSet(Of String) = Nothing
        Dim NewOutputRecs As List(Of dbRouterOutput) = Nothing
        Dim DevIPFound As Boolean
        Dim DstItem As ListViewItem

        Try

            ReturnVal = True
            InTransaction = False
            MsgShown = False
            DoReverse = False
            ReverseErrors = False
            MainMac = m_Router.MacNum
            ' The local InputID hides the property. The property keeps its old value until commit,
            ' so Me.InputID = 0 still marks a new route when choosing between add and update.
            InputID = Me.InputID
            '
            If Not VerifyData(MsgShown) Then
                ReturnVal = False

            Else
                Me.Cursor = Cursors.WaitCursor
                OutputList = GetOutputList()
                '
                '// These are the combo index, but the bound items above should match them
                AddrType = CType(cboType.SelectedItem, clsItemForList).ItemVal
                ' VerifyData has already confirmed that a type is selected, so the cast needs no
                ' Nothing check. The reverse checkbox counts only where ReverseRouteAllowed
                ' permits it for that type.
                If ReverseRouteAllowed(AddrType) Then
                    DoReverse = chkReverseRoutes.Checked
                End If

                '
                '// Input ID is always assigned here when the route is new.
                If ReturnVal Then
                    ' A new route always writes its input record, so m_SrcChanged is forced on. An
                    ' ID of 0 from RouterInputs_GetNextID means no slot is free.
                    If InputID = 0 Then
                        '
                        '// Tells the code to get an updated output list
                        m_SrcChanged = True
                        '
                        InputID = dbAccess.RouterInputs_GetNextID(MainMac)
                        If InputID = 0 Then
                            ReturnVal = False
                            MsgShown = True
                            tempStr = "Unable to assign Route ID.  Source tables may be full."
                            MsgBox(tempStr, MsgBoxStyle.Exclamation, "Data Error")

                        End If
                    End If
                End If

                If ReturnVal Then
                    ' Choosing New Link ID means a fresh list ID is allocated now, and -1 in
                    ' return means none is left.
                    If OutputList = -1 Then
                        OutputList = dbAccess.RouterOutputs_GetNextListID(MainMac)
                        If OutputList = -1 Then
                            ReturnVal = False
                            MsgShown = True
                            tempStr = "Unable to assign Link ID.  Destination tables may be full."
                            MsgBox(tempStr, MsgBoxStyle.Exclamation, "Data Error")

                        End If
                    End If
                End If

                '
                '// Only update the input table when the source is changed
                '// MCastTTL applies to unicast also because it is used for the return route
                If ReturnVal Then
                    If m_SrcChanged Then
                        MainInputRec = New dbRouterInput
                        MainInputRec.MacNum = MainMac
                        MainInputRec.InputID = InputID
                        MainInputRec.Port = CInt(txtSrcPort.Text)
                        MainInputRec.WhiteList = -1
                        MainInputRec.OutputList = OutputList
                        MainInputRec.MCastTTL = CInt(txtTTL.Text)
                        '
                        If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                            MainInputRec.MCast = False
                            MainInputRec.Addr = If(AddrType = ANY_UNICAST, "0.0.0.0", txtSrcAddr.Text)
                        Else
                            MainInputRec.MCast = True
                            MainInputRec.Addr = txtSrcAddr.Text
                        End If
                    End If
                End If
                '
                '// Build the new destination records only when the destinations were changed
                If ReturnVal Then
                    If m_DstChanged Then
                        DevIPFound = False
                        DestID = 1
                        AddrKeys = New List(Of String)
                        TempKeys = New HashSet(Of String)
                        NewOutputRecs = New List(Of dbRouterOutput)
                        '
                        '// Make a list of unique items
                        For Each DstItem In lvDst.Items
                            DestAddr = DstItem.SubItems(chDstAddr.Index).Text
                            DestPort = CInt(DstItem.SubItems(chDstPort.Index).Text)
                            '
                            If m_Router.IsLocalAddress(DestAddr) Then
                                DevIPFound = True
                            Else
                                tempStr = DestAddr & ":" & DestPort
                                '
                                '// Only add unique items
                                If Not AddrKeys.Contains(tempStr) Then
                                    AddrKeys.Add(tempStr)
                                    '
                                    NewOutput = New dbRouterOutput
                                    NewOutput.MacNum = MainMac
                                    NewOutput.OutputList = OutputList
                                    NewOutput.OutputID = DestID
                                    NewOutput.Addr = DestAddr
                                    NewOutput.Port = DestPort
                                    NewOutputRecs.Add(NewOutput)
                                    '
                                    TempKeys.Add(DestAddr)
                                    DestID += 1
                                End If
                            End If
                        Next
                        '
                        If NewOutputRecs.Count = 0 Then
                            ' No usable rows means the list was empty or every row was a local
                            ' address, and the message says which case applies.
                            ReturnVal = False
                            MsgShown = True
                            If DevIPFound Then
                                tempStr = "The IP address of this device cannot be used as a destination."
                            Else
                                tempStr = "There are no valid destinations defined for this route."
                            End If
                            MsgBox(tempStr, MsgBoxStyle.Exclamation, "Data Error")
                            '
                            '// Only unicast routes have a max device limit
                        ElseIf m_Router.ActiveView = clsRouter.VIEW_UNICAST Then
                            ' A MaxUnicastRoutes of 0 or less means no limit is checked. The limit
                            ' counts distinct addresses, so in the example above a limit of 2
                            ' raises no prompt. Answering No cancels the save without a further
                            ' message.
                            If m_Router.MaxUnicastRoutes > 0 Then
                                If TempKeys.Count > m_Router.MaxUnicastRoutes Then
                                    tempStr = "This device only supports a maximum of {0} unique unicast destinations, " & _
                                        "but {1} have been entered.  Some routes might not function properly.  Do you want to continue?"
                                    tempStr = String.Format(tempStr, m_Router.MaxUnicastRoutes, TempKeys.Count)
                                    If MsgBox(tempStr, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Max Destinations Exceeded") <> MsgBoxResult.Yes Then
                                        ReturnVal = False
                                        MsgShown = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                '
                '// Save all of the data
                If ReturnVal Then
                    '
                    If Not dbAccess.Transaction_Begin(PreSaveMsg) Then
                        ReturnVal = False
                    Else
                        ' The writes run in order: add or update the input, delete and re-add the
                        ' whole output list, remove unused lists, then flag the device for update.
                        ' A failure skips the remaining writes and rolls everything back.
                        If ReturnVal Then
                            If m_SrcChanged Then
                                ' Me.InputID still holds the value the form was opened with, so 0
                                ' means the record is new and must be added rather than updated.
                                If Me.InputID = 0 Then
                                    If Not dbAccess.RouterInputs_Add(MainInputRec) Then
                                        ReturnVal = False
                                    End If
                                Else
                                    If Not dbAccess.RouterInputs_Update(MainInputRec) Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        End If
                        '
                        '// Delete and re-add all destinations if any were changed
                        If ReturnVal Then
                            If m_DstChanged Then
                                If ReturnVal Then
                                    ' The list is replaced rather than merged, so output IDs are
                                    ' renumbered from 1 on each save that changes destinations.
                                    If Not dbAccess.RouterOutputs_Delete(MainMac, OutputList) Then
                                        ReturnVal = False
                                    End If
                                End If
                                If ReturnVal Then
                                    If Not dbAccess.RouterOutputs_Add(NewOutputRecs) Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        End If
                        '
                        If ReturnVal Then
                            ' Runs on every save, including saves where the destinations did not
                            ' change.
                            If Not dbAccess.RouterOutputs_DeleteUnused(MainMac) Then
                                ReturnVal = False
                            End If
                        End If
                        '
                        '// Update the updates required field for the device
                        If ReturnVal Then
                            If Not dbAccess.Boxes_SetUpdateRequired(True, MainMac) Then
                                ReturnVal = False
                            End If
                        End If
                        '
                        If Not ReturnVal Then
                            dbAccess.Transaction_Rollback()
                        Else
                            '
                            InTransaction = dbAccess.Transaction_Commit()
                            ' After the commit, the flags are cleared and the allocated ID is
                            ' stored, so a later save updates this route. Reverse routes are then
                            ' built outside the committed transaction, so their failure leaves the
                            ' main route saved and only raises a warning in Finally.
                            If InTransaction Then
                                PreSaveMsg = ""
                                '
                                m_SrcChanged = False
                                m_DstChanged = False
                                Me.InputID = InputID
                                frmMaine.DefInstance.SetUpdateRequired(True, MainMac)
                                '
                                '// Override all reverse routes when needed
                                If DoReverse Then
                                    If Not SaveReverseRoutes(InputID) Then
                                        ReverseErrors = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            '
            SaveData = InTransaction
            '
        Catch ex As Exception
            ReturnVal = False
            ' The exception path rolls back with PreSaveMsg, which is cleared after a successful
            ' commit.
            dbAccess.Transaction_Rollback(PreSaveMsg)
            Trace.WriteLine(ex.ToString())
            SaveData = InTransaction

        Finally
            Me.Cursor = Cursors.Default
            '
            If InTransaction Then
                ' A committed save with failed reverse routes shows a warning but still returns
                ' True.
                If DoReverse And ReverseErrors Then
                    MsgShown = True
                    tempStr = "The route was saved but all reverse routes could not be configured."
                    MsgBox(tempStr, MsgBoxStyle.Exclamation, "Reverse Routes Failed")
                End If
            Else
                If Not MsgShown Then
                    MsgShown = True
                    tempStr = "Changes to the route could not be saved at this time."
                    MsgBox(tempStr, MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If
        End Try

    End Function

    '=============================================================================
    Private Function SaveReverseRoutes(ByVal MainInputID As Integer) As Boolean

        ' Rereads the committed input and its outputs and checks that the input's multicast flag
        ' fits the view. It then calls CreateReverseRoute for every output between
        ' Transaction_MultiBegin and Transaction_MultiEnd. A failed output does not stop the loop;
        ' the result is False if any output, a lookup or MultiEnd failed.
        Dim OkayToCont As Boolean
        Dim MainInputRec As dbRouterInput = Nothing
        Dim MainOutputRec As dbRouterOutput = Nothing
        Dim MainOutputs As List(Of dbRouterOutput) = Nothing

        Try

            OkayToCont = True
            '
            '// Get main input record
            If Not dbAccess.RouterInputs_GetItem(m_Router.MacNum, MainInputID, MainInputRec) Then
                OkayToCont = False
                '
            ElseIf Not dbAccess.RouterOutputs_GetList(m_Router.MacNum, MainInputRec.OutputList, MainOutputs) Then
                OkayToCont = False
                '
            ElseIf MainOutputs.Count = 0 Then
                '// This should never happen, but just in case....
                OkayToCont = False
            Else
                '
                If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                    '// In multicast view mode the main input
                    '// must be unicast
                    If MainInputRec.MCast Then
                        OkayToCont = False
                    End If
                Else
                    If Not MainInputRec.MCast Then
                        OkayToCont = False
                    End If
                End If
                '
                If OkayToCont Then
                    '
                    If Not dbAccess.Transaction_MultiBegin() Then
                        OkayToCont = False
                    Else
                        Try
                            For Each MainOutputRec In MainOutputs
                                If Not CreateReverseRoute(MainInputRec, MainOutputRec) Then
                                    OkayToCont = False
                                End If
                            Next

                        Catch ex As Exception
                            OkayToCont = False
                            Trace.WriteLine(ex.ToString())
                        Finally
                            ' MultiEnd runs in Finally, so it is reached even when
                            ' CreateReverseRoute throws.
                            If Not dbAccess.Transaction_MultiEnd() Then
                                OkayToCont = False
                            End If
                        End Try
                    End If
                End If
            End If
            '
            SaveReverseRoutes = OkayToCont
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SaveReverseRoutes = False

        End Try

    End Function

    '=============================================================================
    Private Function SetAddressFields(ByVal Addr As String, ByVal Port As Integer) As Boolean

        Dim ReturnVal As Boolean

        Try
            '
            txtSrcAddr.Text = If(Addr = "0.0.0.0", "", Addr)
            txtSrcPort.Text = If(Port <= 0, "", Port)
            ReturnVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function SetLinkImageState() As Boolean

        ' The link image shows only when the selected link ID is in m_ActiveLists, the lists that
        ' SetupOutputList fetched for this router and this InputID. New Link ID, or a list not in
        ' m_ActiveLists, hides it.
        Dim ReturnVal As Boolean

        Try

            Dim ImageVisible As Boolean = False
            Dim CurList As Integer = GetOutputList()
            '
            If m_ActiveLists IsNot Nothing Then
                If m_ActiveLists.Contains(CurList) Then
                    ImageVisible = True
                End If
            End If
            '
            pbLink.Visible = ImageVisible
            ReturnVal = True
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False
        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function SetRestoreButtonState() As Boolean

        ' Restore is enabled only while the selected link differs from the stored one. For a new
        ' route the stored value is -1, which matches New Link ID.
        Dim ReturnVal As Boolean

        Try
            If GetOutputList() = m_OrigOutputList Then
                cmdRestore.Enabled = False
            Else
                cmdRestore.Enabled = True
            End If
            ReturnVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False
        End Try

        Return ReturnVal

    End Function

    ''' <summary>
    ''' Called from ScaleControl after the scaler's factor is updated, so the undo image on Restore
    ''' matches the current scale.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdRestore.Image = My.Resources.UndoLarge
            Else
                cmdRestore.Image = My.Resources.UndoSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '=============================================================================
    Private Function SetupForAddressType() As Boolean

        ' Shows or fills the source fields for the selected type, using type 0 when nothing is
        ' selected. In the multicast view only visibility changes: Any hides the address, Router
        ' shows the combo, and the other types show the text box. In the unicast view, a type the
        ' router can route fills address and port from the router and locks them. Any other type
        ' restores the stored values and unlocks them, so switching back discards typed edits.
        Dim AddrType As Integer
        Dim ReturnVal As Boolean

        Try

            ReturnVal = True
            '
            If Not cboType.SelectedItem Is Nothing Then

                AddrType = CType(cboType.SelectedItem, clsItemForList).ItemVal
            Else
                If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                    AddrType = 0
                Else
                    AddrType = 0
                End If
            End If
            chkReverseRoutes.Visible = ReverseRouteAllowed(AddrType)
            '
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                Select Case AddrType

                    Case ANY_UNICAST
                        lblSrcAddr.Visible = False
                        txtSrcAddr.Visible = False
                        cboSrcAddr.Visible = False

                    Case ROUTER_UNICAST
                        lblSrcAddr.Visible = True
                        txtSrcAddr.Visible = False
                        cboSrcAddr.Visible = True

                    Case Else 'Manual
                        lblSrcAddr.Visible = True
                        txtSrcAddr.Visible = True
                        cboSrcAddr.Visible = False

                End Select
            Else
                Dim TempAddr As String = ""
                Dim TempPort As Integer = 0
                '
                cboSrcAddr.Visible = False
                If m_Router.CanRoutePortType(AddrType) Then
                    TempAddr = m_Router.GetLocalAddress(AddrType)
                    TempPort = m_Router.GetLocalPort(AddrType)
                    txtSrcAddr.Enabled = False
                    txtSrcPort.Enabled = False
                Else

                    TempAddr = m_OrigAddress
                    TempPort = m_OrigPort
                    txtSrcAddr.Enabled = True
                    txtSrcPort.Enabled = True
                End If
                '
                If Not SetAddressFields(TempAddr, TempPort) Then
                    ReturnVal = False
                End If
            End If
            '
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString())
            SetupForAddressType = False

        End Try

        Return ReturnVal

    End Function

    ''' <summary>
    ''' Fills the link combo with New Link ID (-1), followed by the link IDs that
    ''' RouterInputs_GetUsedLists returns; it passes True in the unicast view and False in the
    ''' multicast view. It also loads m_ActiveLists for the link image. New Link ID is selected at
    ''' the end, and LoadOrigOutputList later picks the stored link.
    ''' </summary>
    Private Function SetupOutputList() As Boolean

        Dim ReturnVal As Boolean
        Dim Index As Integer
        Dim MulticastOutputs As Boolean
        Dim OutputLists As List(Of Integer) = Nothing

        Try
            '
            ReturnVal = True
            '
            cboOutputList.BeginUpdate()
            cboOutputList.Items.Clear()
            cboOutputList.Items.Add(New clsItemForList(-1, "New Link ID"))

            MulticastOutputs = m_Router.ActiveView <> clsRouter.VIEW_MULTICAST
            '
            If Not dbAccess.RouterInputs_GetUsedLists(m_Router.MacNum, MulticastOutputs, OutputLists) Then
                ReturnVal = False

            ElseIf OutputLists.Count > 0 Then
                For Index = 0 To OutputLists.Count - 1
                    cboOutputList.Items.Add(New clsItemForList(OutputLists(Index), OutputLists(Index)))
                Next
            End If
            '
            '// Get the list of active links on this router
            If Not dbAccess.RouterInputs_GetActiveLists(m_Router.MacNum, Me.InputID, m_ActiveLists) Then
                ReturnVal = False
            End If
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        Finally
            cboOutputList.EndUpdate()

            If cboOutputList.Items.Count > 0 Then
                cboOutputList.SelectedIndex = 0
            End If

        End Try

        Return ReturnVal

    End Function
    ''' <summary>
    ''' In the multicast view, lists other loaded devices as possible Router sources. Each entry
    ''' needs a different MAC, a device type whose DEVINFO entry has RouterVals set, a defined
    ''' address, and an address that is not local to this router. The unicast view leaves the combo
    ''' empty, which also keeps the Router type out of cboType.
    ''' </summary>
    Private Function SetupRouterAddrList() As Boolean

        Dim ReturnVal As Boolean
        Dim TempAddr As String
        Dim TempPort As Integer
        Dim DevBasicRec As dbBoxBasic
        Dim TempText As String
        Dim TempList As List(Of dbBoxBasic) = Nothing

        Try

            ReturnVal = True
            '
            '// Get loaded IP addresses
            cboSrcAddr.BeginUpdate()
            cboSrcAddr.Items.Clear()
            '
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                If Not dbAccess.Boxes_GetLoadedIPRecs(False, DevConditionTypes.AnyDevice, TempList) Then
                    ReturnVal = False
                ElseIf TempList.Count > 0 Then
                    '
                    For Each DevBasicRec In TempList
                        TempAddr = DevBasicRec.IPAddr
                        ' TempPort holds the device type here and is used only to index DEVINFO.
                        TempPort = DevBasicRec.DevType
                        If DevBasicRec.MacNum <> m_Router.MacNum Then


                            If DEVINFO(TempPort).RouterVals Then
                                If IsDefinedAddress(TempAddr) Then
                                    If Not m_Router.IsLocalAddress(TempAddr) Then
                                        TempText = DevBasicRec.ToString & " : " & "( " & TempAddr & " )"
                                        cboSrcAddr.Items.Add(New clsItemForStrList(TempAddr, TempText))
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            '
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString())
            SetupRouterAddrList = False

        Finally
            cboSrcAddr.EndUpdate()
            If cboSrcAddr.Items.Count > 0 Then
                cboSrcAddr.SelectedIndex = 0
            End If
        End Try

        Return ReturnVal


    End Function

    '=============================================================================
    Private Function SetupTypeList() As Boolean

        Dim ReturnVal As Boolean
        Dim PortCounter As Integer
        Dim PortType As NetPortTypes
        Dim NewPort As String


        Try

            ' Router is offered only when SetupRouterAddrList found at least one device, so that
            ' method must run first.
            If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                gbSrc.Text = "Unicast Source"
                gbDst.Text = "Multicast Destinations"
                cboType.Items.Clear()
                cboType.Items.Add(New clsItemForList(ANY_UNICAST, "Any Address"))
                If cboSrcAddr.Items.Count > 0 Then
                    cboType.Items.Add(New clsItemForList(ROUTER_UNICAST, "Router"))
                End If
                cboType.Items.Add(New clsItemForList(MANUAL_UNICAST, "Manual"))
                '
            Else

                gbSrc.Text = "Multicast Source"
                gbDst.Text = "Unicast Destinations"
                cboType.Items.Clear()
                cboType.Items.Add(New clsItemForList(MANUAL_MULTICAST, "Manual"))

                ' In the unicast view, each NetPortTypes value that the router can route and that
                ' has a non-empty description is added after Manual, with its enum value as the
                ' item value. Without a local network, only Manual is offered.
                If Not m_Router.LocalNetwork Is Nothing Then

                    Dim AllTypes As Array = System.Enum.GetValues(GetType(NetPortTypes))
                    If AllTypes.Length > 0 Then
                        '
                        For PortCounter = 0 To AllTypes.Length - 1
                            PortType = CType(AllTypes(PortCounter), NetPortTypes)
                            If m_Router.CanRoutePortType(PortType) Then
                                NewPort = GetNetPortDesc(PortType)
                                If NewPort.Length > 0 Then
                                    cboType.Items.Add(New clsItemForList(CInt(PortType), NewPort))
                                End If
                            End If
                        Next
                    End If
                End If
                '
            End If
            '
            ReturnVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReturnVal = False

        Finally
            ' The first item is selected even after a failure, so type-dependent code has a
            ' selection. LoadSourceData changes it for stored routes.
            If cboType.Items.Count > 0 Then
                cboType.SelectedIndex = 0
            End If
        End Try

        Return ReturnVal

    End Function

    '=============================================================================
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean

        ' Checks the fields in a fixed order and stops at the first failure: capacity for new
        ' routes, type, link ID, source address, port, TTL, then destinations. Only that first
        ' error is shown. Focus moves to the control at fault, and MsgShown tells SaveData not to
        ' show a second message. Normalized values are written back to the text boxes while clicks
        ' are ignored, so cleanup alone does not mark a source change.
        Dim ErrMsg As String
        Dim VerifyOkay As Boolean
        Dim AllowedSave As Boolean
        Dim DataErrCtrl As System.Windows.Forms.Control
        Dim PortVal As Integer
        Dim PortStr As String

        Dim AddrVal As String
        Dim AddrType As Integer

        Try

            AllowedSave = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            VerifyOkay = False
            MsgShown = False
            DataErrCtrl = Nothing
            '
            '// Source table capacity
            ErrMsg = ""
            '
            If ErrMsg.Length = 0 And Not MsgShown Then
                If Me.InputID = 0 Then
                    ' New routes are refused once the device already has 500 inputs.
                    If dbAccess.RouterInputs_GetCount(m_Router.MacNum) >= 500 Then
                        ErrMsg = "Source tables are full.  No more routes can be added."
                    End If
                End If
            End If
            '
            '// Address Type
            If ErrMsg.Length = 0 And Not MsgShown Then

                If cboType.SelectedItem Is Nothing Then
                    ErrMsg = "A valid address type must be selected."
                    DataErrCtrl = cboType
                Else
                    AddrType = CType(cboType.SelectedItem, clsItemForList).ItemVal
                End If
            End If
            '
            '// Only check if the ID is required because it may not have been sent
            If ErrMsg.Length = 0 And Not MsgShown Then
                If cboOutputList.SelectedItem Is Nothing Then
                    ErrMsg = "A valid Link ID must be selected."
                    DataErrCtrl = cboOutputList
                End If
            End If
            '
            '// Source Address
            If ErrMsg.Length = 0 And Not MsgShown Then
                ' In the multicast view, Any Address needs no address, Router takes the combo
                ' value and Manual takes the typed text. A valid address is normalized with FixIP
                ' and copied into txtSrcAddr, where SaveData reads it. It is then refused if it
                ' belongs to this router.
                If m_Router.ActiveView = clsRouter.VIEW_MULTICAST Then
                    If AddrType <> ANY_UNICAST Then
                        AddrVal = ""
                        If AddrType = ROUTER_UNICAST Then
                            If Not cboSrcAddr.SelectedItem Is Nothing Then
                                AddrVal = CType(cboSrcAddr.SelectedItem, clsItemForStrList).ItemVal
                            End If
                        Else
                            AddrVal = Trim(txtSrcAddr.Text)
                        End If
                        '
                        If Not ValidIPString(AddrVal) Then
                            ErrMsg = "A valid unicast source address is required."
                            DataErrCtrl = If(AddrType <> ROUTER_UNICAST, txtSrcAddr, cboSrcAddr)
                        Else
                            AddrVal = FixIP(AddrVal)
                            txtSrcAddr.Text = AddrVal
                            If m_Router.IsLocalAddress(AddrVal) Then
                                ErrMsg = "The IP address of this device cannot be used as the source."
                                DataErrCtrl = If(AddrType <> ROUTER_UNICAST, txtSrcAddr, cboSrcAddr)
                            End If
                        End If
                    End If
                Else
                    '// Multicast source is required in the other views
                    AddrVal = Trim(txtSrcAddr.Text)
                    ' In the unicast view, the source must pass ValidMulticast and is normalized
                    ' the same way.
                    If Not ValidMulticast(AddrVal, True) Then
                        ErrMsg = "A valid multicast source address is required."
                        DataErrCtrl = txtSrcAddr
                    Else
                        AddrVal = FixIP(AddrVal)
                        txtSrcAddr.Text = AddrVal
                    End If
                End If
            End If
            '
            '// Source port
            If ErrMsg.Length = 0 And Not MsgShown Then
                '
                PortStr = Trim(txtSrcPort.Text)
                If Not ValidPort(PortStr, True) Then
                    ErrMsg = "A valid port between 1 and 65535 is required."
                    DataErrCtrl = txtSrcPort
                Else
                    PortVal = CInt(PortStr)
                    txtSrcPort.Text = PortVal
                    ' The port must not be reported as used by another route on this device. The
                    ' check also receives the form's InputID, which is 0 for a new route.
                    If dbAccess.RouterInputs_PortUsed(m_Router.MacNum, PortVal, InputID) Then
                        ErrMsg = "The source port " & PortVal & " is used by another route on this device."
                        DataErrCtrl = txtSrcPort
                    End If
                End If
            End If
            '
            '// TTL for multicast outputs
            If Len(ErrMsg) = 0 And Not MsgShown Then
                ' The TTL must be all digits and within 1 to 255. A value such as 064 is written
                ' back as 64.
                AddrVal = Trim(txtTTL.Text)
                If Len(AddrVal) = 0 Then
                    ErrMsg = "A valid Time To Live is required."
                    DataErrCtrl = txtTTL
                ElseIf Not AllDigits(AddrVal) Then
                    ErrMsg = "The Time To Live that was entered is invalid."
                    DataErrCtrl = txtTTL

                ElseIf CInt(AddrVal) < 1 Or CInt(AddrVal) > 255 Then
                    ErrMsg = "The Time To Live must be between 1 and 255."
                    DataErrCtrl = txtTTL
                Else
                    txtTTL.Text = CInt(AddrVal)
                End If
            End If
            '
            '// Destinations
            If Len(ErrMsg) = 0 And Not MsgShown And lvDst.Items.Count = 0 Then
                ' An empty destination list is refused here, while SaveData separately refuses
                ' lists whose rows are all local addresses.
                ErrMsg = "Please enter a valid destination for this route."
            End If
            '
            If Len(ErrMsg) = 0 And Not MsgShown Then
                VerifyOkay = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                ' Focus moves only to an enabled control, so a locked address box in the unicast
                ' view is not focused.
                If DataErrCtrl IsNot Nothing Then
                    If DataErrCtrl.Enabled Then
                        DataErrCtrl.Focus()
                    End If
                End If
            End If

            VerifyData = VerifyOkay

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return VerifyOkay

        Finally
            ' The earlier ignore state is restored, so verification does not clear a flag that a
            ' caller raised.
            m_IgnoreClicks = AllowedSave
            Me.Cursor = Cursors.Default
        End Try

    End Function


End Class
