' Walks the user through a wizard that creates router input and output records in the database,
' linking the current device (m_Router) with other routing-capable devices. Each Next press runs a
' Verify function that copies the current panel's grid, list or option values into the shared
' WizardSettings object, and the Configure step then works only from that snapshot. BeginConfigure
' runs ConfigureRoutes on a background delegate. ConfigureRoutes walks each device and each
' address through ConfigureItemRoutes, which calls the multicast and unicast builders that write
' records and append ResultItem rows to m_ResultItems. ConfigureComplete then marshals
' SetupForComplete back to the UI thread, which shows the results and clears m_Working.
' RouterObject has to be set before the form loads, because Load fills the grids from m_Router.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' The wizard's state lives in the m_ fields below. The background configuration run and the UI
''' thread share m_Settings, m_ResultItems, the progress counters and the stop and refresh flags, so
''' those should only change while m_Working shows who owns them.
''' </summary>
Friend Class frmRouterWizard
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

    ''' <summary>
    ''' Initial checkbox states applied by SetupDefaultOptions. WizardSettings' constructor uses
    ''' matching literal values, but VerifyOptions overwrites every one of them from the checkboxes
    ''' before a run, so the checkboxes decide.
    ''' </summary>
    Private Const DEFAULT_CLEAR_ROUTES As Boolean = False
    Private Const DEFAULT_CURRENT_ONLY As Boolean = False
    Private Const DEFAULT_ONE_WAY_ONLY As Boolean = False
    Private Const DEFAULT_MESH_ROUTES As Boolean = True
    Private Const DEFAULT_USE_LOCAL As Boolean = True

    ''' <summary>
    ''' Step order is relied on numerically: cmdBack and cmdNext add or subtract 1 from m_Step and
    ''' compare it against StandardAddr and Configure. A new step must go between them, and
    ''' Configure must stay last.
    ''' </summary>
    Private Enum WizardSteps
        StandardAddr
        ManualAddr
        Routers
        Options
        Configure
    End Enum

    ''' <summary>
    ''' Failed is listed first, so it is the default an unassigned result takes, and ResultItem's
    ''' constructor also sets it explicitly. AddResultItemToList turns each value into the text and
    ''' color shown in the results list.
    ''' </summary>
    Private Enum ItemResults
        Failed
        Created
        Existed
    End Enum

    ''' <summary>
    ''' Created in Load and applied only to the result-column subitem of each results row.
    ''' </summary>
    Private m_ResultFont As Font = Nothing

    ''' <summary>
    ''' True from BeginConfigure until SetupForComplete's Finally. While it is set, navigation, grid
    ''' edits and list buttons do nothing, the form refuses to close, and Cancel only requests a
    ''' stop.
    ''' </summary>
    Private m_Working As Boolean = False
    ''' <summary>
    ''' Number of device/address pairs processed so far. It is only incremented on the UI thread by
    ''' AdvanceProgressCount.
    ''' </summary>
    Private m_ProgressCount As Integer = 0
    ''' <summary>
    ''' Expected number of ConfigureItemRoutes calls for the run, computed by GetProgressTotal when
    ''' the Configure step starts. When it is 0, the progress bar is hidden and never advanced.
    ''' </summary>
    Private m_ProgressTotal As Integer = 0

    ''' <summary>
    ''' The device the wizard configures from. It supplies default ports, local addresses, the
    ''' routable port types, the subnet test and the unicast destination limit.
    ''' </summary>
    Private m_Router As clsRouter = Nothing

    ''' <summary>
    ''' Set by Cancel during a run and polled by ConfigureRoutes only between devices and between
    ''' addresses. An address that is already being processed finishes before the stop takes effect.
    ''' </summary>
    Private m_StopPressed As Boolean = False
    ''' <summary>
    ''' Raised while code itself changes checkboxes or grid cells, so the CheckedChanged and
    ''' CellValueChanged handlers do not re-run their validation or visibility logic on those
    ''' programmatic changes.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False

    ''' <summary>
    ''' Set by the worker whenever a per-route commit or a route clear succeeds. It only becomes
    ''' m_MainNeedsRefresh if the outer multi-transaction also ends successfully.
    ''' </summary>
    Private m_TempNeedsRefresh As Boolean = False
    ''' <summary>
    ''' When set, FormClosing asks the main form to refresh so it reflects the committed routes.
    ''' </summary>
    Private m_MainNeedsRefresh As Boolean = False

    ''' <summary>
    ''' Snapshot of the user's choices, built step by step by the Verify functions. ConfigureRoutes
    ''' and its helpers read only this object, not the controls, which keeps the background run off
    ''' the UI controls apart from the marshalled progress and completion calls.
    ''' </summary>
    Private m_Settings As WizardSettings = Nothing

    ''' <summary>
    ''' Column-click sorter for the results list. AddResultItemToList detaches any active sort
    ''' before adding rows.
    ''' </summary>
    Private m_ResultsSorter As clsListViewSorter = Nothing

    Private m_Step As WizardSteps = WizardSteps.StandardAddr

    ''' <summary>
    ''' Recreated at the start of every run. The worker thread appends to it, and it is read on the
    ''' UI thread only after SetupForComplete, so the two never touch it at the same time.
    ''' </summary>
    Private m_ResultItems As List(Of ResultItem) = Nothing

#End Region

#Region "Private Classes"

    ''' <summary>
    ''' One address to route: a multicast address and port, plus the router port that unicast
    ''' traffic from other devices arrives on. Standard rows carry their NetPortTypes value in
    ''' AddrType, and manual rows are given 0.
    ''' </summary>
    Private Class AddressItem
        Implements ICloneable

        Public Sub New()
            AddrType = 0
            MultiAddr = ""
            MultiPort = 0
            RouterPort = 0
        End Sub

        Public Property AddrType As NetPortTypes
        Public Property MultiAddr As String
        Public Property MultiPort As Integer
        Public Property RouterPort As Integer

        ''' <summary>
        ''' Explicit ICloneable implementation that forwards to the typed Clone, so callers get an
        ''' AddressItem without a cast.
        ''' </summary>
        Private Function CloneObject() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public Function Clone() As AddressItem
            Try
                ' A shallow copy is enough because every member is a value type or an immutable
                ' String. ConfigureItemRoutes relies on this to overwrite the copy's address and
                ' port without altering the item shared by every device.
                Return CType(Me.MemberwiseClone(), AddressItem)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' A device that takes part in the run. IsCurrent is set only on the entry VerifyRouters builds
    ''' for m_Router, which it puts first in RouterItems. Checked list entries get False.
    ''' </summary>
    Private Class DeviceItem
        Public Sub New()
            MacNum = ""
            IPAddr = ""
            Description = ""
            IsCurrent = False
        End Sub

        Public Property MacNum As String
        Public Property IPAddr As String
        Public Property Description As String
        Public Property IsCurrent As Boolean
    End Class

    ''' <summary>
    ''' One row of the results list: the device the records were written on, the source and
    ''' destination as "address : port" text, the outcome, and a short error label when it failed.
    ''' </summary>
    Private Class ResultItem
        Public Sub New()
            Device = ""
            Source = ""
            Destination = ""
            Result = ItemResults.Failed
            FailError = ""
        End Sub

        Public Property Device As String
        Public Property Source As String
        Public Property Destination As String
        Public Property Result As ItemResults
        Public Property FailError As String
    End Class

    ''' <summary>
    ''' Holds everything the Configure step needs. The address and device lists stay Nothing until
    ''' their Verify function first runs, so callers go through the Has... checks instead of
    ''' touching the lists directly.
    ''' </summary>
    Private Class WizardSettings
        Public Sub New()
            StandardAddresses = Nothing
            ManualAddresses = Nothing
            RouterItems = Nothing
            TTL = 64
            ClearRoutes = False
            CurrentOnly = False
            OneWayOnly = False
            MeshRoutes = True
            UseLocal = True
        End Sub

        Public Property StandardAddresses As List(Of AddressItem)
        Public Property ManualAddresses As List(Of AddressItem)
        Public Property RouterItems As List(Of DeviceItem)
        Public Property TTL As Integer
        Public Property ClearRoutes As Boolean
        Public Property CurrentOnly As Boolean
        Public Property OneWayOnly As Boolean
        Public Property MeshRoutes As Boolean
        Public Property UseLocal As Boolean

        ''' <summary>
        ''' Collects every port used by the standard selections, both multicast and router ports, in
        ''' one flat list. Example: two items (5000, 6000) and (5001, 6001) give [5000, 6000, 5001,
        ''' 6001]. A new list is returned each time, so callers may append manual ports to it
        ''' without affecting the settings.
        ''' </summary>
        Public Function GetStandardPorts() As List(Of Integer)
            Try
                Dim Counter As Integer
                Dim PortList As New List(Of Integer)

                If HasStandardItems() Then
                    ' Reads the auto-property backing field _StandardAddresses directly, which
                    ' points to the same list as the StandardAddresses property.
                    For Counter = 0 To _StandardAddresses.Count - 1
                        PortList.Add(_StandardAddresses(Counter).MultiPort)
                        PortList.Add(_StandardAddresses(Counter).RouterPort)
                    Next
                End If

                Return PortList
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return New List(Of Integer)
            End Try
        End Function

        ''' <summary>
        ''' Same flattening as GetStandardPorts, applied to the manual address list.
        ''' </summary>
        Public Function GetManualPorts() As List(Of Integer)
            Try
                Dim Counter As Integer
                Dim PortList As New List(Of Integer)

                If HasManualItems() Then
                    For Counter = 0 To _ManualAddresses.Count - 1
                        PortList.Add(_ManualAddresses(Counter).MultiPort)
                        PortList.Add(_ManualAddresses(Counter).RouterPort)
                    Next
                End If

                Return PortList
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return New List(Of Integer)
            End Try
        End Function

        ''' <summary>
        ''' False when the list was never created (Nothing) or is empty. This lets callers skip an
        ''' address phase without null checks.
        ''' </summary>
        Public Function HasStandardItems() As Boolean
            Try
                Dim Result As Boolean = False
                If _StandardAddresses IsNot Nothing AndAlso _StandardAddresses.Count > 0 Then
                    Result = True
                End If
                Return Result
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        Public Function HasManualItems() As Boolean
            Try
                Dim Result As Boolean = False
                If _ManualAddresses IsNot Nothing AndAlso _ManualAddresses.Count > 0 Then
                    Result = True
                End If
                Return Result
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True only after VerifyRouters has added at least one device. GetProgressTotal uses it to
        ''' avoid counting devices from an unset list.
        ''' </summary>
        Public Function HasRouterItems() As Boolean
            Try
                Dim Result As Boolean = False
                If _RouterItems IsNot Nothing AndAlso _RouterItems.Count > 0 Then
                    Result = True
                End If
                Return Result
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function
    End Class

#End Region

#Region "GUI Stuff"

    ''' <summary>
    ''' Base scaling does not resize ListView column widths, so after the form rescales for DPI or
    ''' font, both list views' columns are scaled by the same factor.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            VIP102BTool.GuiScaler.ScaleListViewColumns(lvResults, factor)
            VIP102BTool.GuiScaler.ScaleListViewColumns(lvRouters, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the settings object and sorter, fills the grids and device list from m_Router, and
    ''' applies option defaults. m_IgnoreClicks is held for the whole setup so that setting the
    ''' default checkboxes does not fire SetupForOptionChecks early.
    ''' </summary>
    Private Sub frmRouterWizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True

            Me.Icon = My.Resources.BoxGray
            m_Settings = New WizardSettings
            m_ResultsSorter = New clsListViewSorter

            lblMessage.ForeColor = WORK_COLOR

            SetupDataGrids()
            SetupToolTips()
            SetupDefaultOptions()
            SetupStandardAddresses()
            SetupRouterDevices()

            ' Bold font used only for the result column, so the outcome text stands out from the
            ' device and address columns.
            m_ResultFont = New Font("Tahoma", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

            PanelMessage.SendToBack()
            PanelButtons.SendToBack()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even if setup threw, so the wizard always opens on the first panel with every
            ' run flag reset and click handling re-enabled.
            m_Step = WizardSteps.StandardAddr
            SetupForStep()

            m_Working = False
            m_StopPressed = False
            m_TempNeedsRefresh = False
            m_MainNeedsRefresh = False

            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Closing is cancelled while the background run is active, because the run still writes to
    ''' this form's fields and controls. After a run, if committed changes reached the database, the
    ''' main form is refreshed before this one closes.
    ''' </summary>
    Private Sub frmRouterWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If m_Working = True Then
                e.Cancel = True
            Else
                If m_MainNeedsRefresh = True Then
                    Try
                        Me.Cursor = Cursors.WaitCursor
                        ' Wait cursor around the refresh because the main form reloads its display
                        ' synchronously here.
                        frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property RouterObject() As clsRouter
        Get
            Return m_Router
        End Get
        Set(ByVal Value As clsRouter)
            m_Router = Value
        End Set
    End Property

    ''' <summary>
    ''' The same button stops a running configuration or closes the wizard. A stop only sets the
    ''' flag; the form stays open until the run ends and m_Working drops.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If m_Working = True Then
                m_StopPressed = True
            Else
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Try
            If m_Working = False Then
                ' Back is allowed from any step after the first, including the finished Configure
                ' step, although SetupForConfigureStep disables the button there. Stepping back
                ' does not undo anything already written to m_Settings.
                If m_Step > WizardSteps.StandardAddr And m_Step <= WizardSteps.Configure Then
                    m_Step = m_Step - 1
                    SetupForStep()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Try
            If m_Working = False Then
                ' Next advances only when the current step's Verify function accepts the input.
                ' Moving from Options to Configure calls SetupForConfigureStep, which starts the
                ' database run at once.
                If m_Step >= WizardSteps.StandardAddr And m_Step < WizardSteps.Configure Then
                    If VerifyAndContinue() = True Then
                        m_Step = m_Step + 1
                        SetupForStep()
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the manual address dialog and passes it every port already in use, so the dialog can
    ''' reject a duplicate.
    ''' </summary>
    Private Sub cmdManualAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManualAdd.Click
        Dim CurrRow As DataGridViewRow
        Dim NewRow As DataGridViewRow
        Dim frmEdit As frmRouterManual
        Dim PortList As List(Of Integer)
        Dim PortValue As Integer

        Try
            If m_Working = False Then
                ' Standard ports come from the last successful VerifyStandard, which is the state
                ' when the user left the first step, not the grid as it is now.
                PortList = m_Settings.GetStandardPorts()

                'Also get any port numbers that have already been entered on this step.
                For Each CurrRow In dgManual.Rows
                    ' Manual rows are only filled from the dialog, so these cells hold port
                    ' numbers. A blank or non-numeric cell would throw here, and the Catch would
                    ' then skip opening the dialog.
                    PortValue = CInt(Trim(CStr(CurrRow.Cells(colManualPort.Index).Value)))
                    PortList.Add(PortValue)
                    PortValue = CInt(Trim(CStr(CurrRow.Cells(colManualRouterPort.Index).Value)))
                    PortList.Add(PortValue)
                Next

                frmEdit = New frmRouterManual
                frmEdit.ActivePorts = PortList

                If frmEdit.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    NewRow = New DataGridViewRow
                    NewRow.CreateCells(dgManual)
                    NewRow.Cells(colManualAddr.Index).Value = frmEdit.MultiAddress
                    NewRow.Cells(colManualPort.Index).Value = frmEdit.MultiPort
                    NewRow.Cells(colManualRouterPort.Index).Value = frmEdit.RouterPort
                    dgManual.Rows.Add(NewRow)
                    ' Selecting the new row lets Edit and Delete act on it straight away, since
                    ' both work on SelectedRows.
                    NewRow.Selected = True
                End If

                ' A form shown with ShowDialog is hidden rather than disposed when it closes, so
                ' it is disposed here explicitly.
                frmEdit.Dispose()
                frmEdit = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdManualDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManualDelete.Click
        Try
            DeleteManualRows()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdManualEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManualEdit.Click
        Try
            EditManualRow()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRoutersAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRoutersAll.Click
        Dim CurrItem As ListViewItem

        Try
            If m_Working = False Then
                ' Checking every row only marks devices for VerifyRouters. Nothing is stored until
                ' Next is pressed.
                For Each CurrItem In lvRouters.Items
                    CurrItem.Checked = True
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRoutersNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRoutersNone.Click
        Dim CurrItem As ListViewItem

        Try
            If m_Working = False Then
                For Each CurrItem In lvRouters.Items
                    If CurrItem.Checked = True Then
                        CurrItem.Checked = False
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdStandardAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStandardAll.Click
        Dim CurrRow As DataGridViewRow

        Try
            If m_Working = False Then
                For Each CurrRow In dgStandard.Rows
                    ' Setting the check cell raises CellValueChanged, but that handler only
                    ' rewrites the router port column, so the checkbox value passes through
                    ' unchanged.
                    CurrRow.Cells(colStndCheck.Index).Value = True
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdStandardNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStandardNone.Click
        Dim CurrRow As DataGridViewRow

        Try
            If m_Working = False Then
                For Each CurrRow In dgStandard.Rows
                    CurrRow.Cells(colStndCheck.Index).Value = False
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resets every row's router port to m_Router's default for that row's port type, read from the
    ''' enum value stored in the row Tag. Rows whose default is 0 or negative keep their current
    ''' value.
    ''' </summary>
    Private Sub cmdStandardDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStandardDefault.Click
        Dim DevTypeNum As Integer
        Dim RowType As NetPortTypes
        Dim DefPort As Integer
        Dim CurrRow As DataGridViewRow

        If m_Working = False Then
            Try
                ' Suppresses CellValueChanged while the defaults are written, since they are
                ' already valid and need no normalising.
                m_IgnoreClicks = True

                For Each CurrRow In dgStandard.Rows
                    DevTypeNum = CInt(CurrRow.Tag)
                    RowType = CType(DevTypeNum, NetPortTypes)
                    DefPort = m_Router.GetDefaultRouterPort(RowType)
                    If DefPort > 0 Then
                        CurrRow.Cells(colStndRouterPort.Index).Value = DefPort
                    End If
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                m_IgnoreClicks = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Both checkboxes affect which other options make sense, so either change re-runs the
    ''' visibility rules. The rules do not run while Load is setting defaults.
    ''' </summary>
    Private Sub OptionChecks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCurrentOnly.CheckedChanged, chkOneWay.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                SetupForOptionChecks()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the results list from m_ResultItems, either in full or only the failures. The
    ''' checkbox is only enabled after a run completes.
    ''' </summary>
    Private Sub chkFailsOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFailsOnly.CheckedChanged
        Try
            If m_Working = False And m_IgnoreClicks = False Then
                BuildResultsList(chkFailsOnly.Checked)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dgManual_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgManual.DoubleClick
        Try
            EditManualRow()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The Delete key removes all selected manual rows, the same as the Delete button. Both paths
    ''' are blocked while a run is active.
    ''' </summary>
    Private Sub dgManual_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgManual.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                DeleteManualRows()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Normalises a router port cell after an edit. A blank, non-digit, or out-of-range value
    ''' (below 1 or above PORT_MAX) is replaced by the row type's default router port, and a valid
    ''' value loses its leading zeros, so "0080" becomes "80". Other columns fall through unchanged.
    ''' </summary>
    Private Sub dgStandard_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgStandard.CellValueChanged
        Dim RowType As NetPortTypes
        Dim DevTypeNum As Integer
        Dim CheckVal As String = ""
        Dim RtrDefault As Integer
        Dim TempVal As Integer

        Dim OldVal As String = ""

        Try
            If m_IgnoreClicks = False Then
                ' Header cells report index -1 and are ignored.
                If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
                    Dim CurrRow As DataGridViewRow = dgStandard.Rows(e.RowIndex)

                    DevTypeNum = CInt(CurrRow.Tag)
                    RowType = CType(DevTypeNum, NetPortTypes)
                    RtrDefault = m_Router.GetDefaultRouterPort(RowType)

                    ' CStr of an empty cell yields Nothing, which is treated as an empty string so
                    ' the length and compare checks below work.
                    OldVal = CStr(CurrRow.Cells(e.ColumnIndex).Value)
                    If OldVal Is Nothing Then OldVal = ""

                    CheckVal = Trim(OldVal)

                    Select Case e.ColumnIndex
                        Case colStndRouterPort.Index
                            If Len(CheckVal) = 0 Then
                                CheckVal = CStr(RtrDefault)
                            ElseIf Not AllDigits(CheckVal) Then
                                CheckVal = CStr(RtrDefault)
                            Else
                                ' Val is compared before CInt is applied, so a very long digit
                                ' string is replaced by the default instead of overflowing
                                ' Integer.
                                If Val(CheckVal) < 1 Or Val(CheckVal) > PORT_MAX Then
                                    CheckVal = CStr(RtrDefault)
                                Else
                                    TempVal = CInt(Val(CheckVal))
                                    CheckVal = CStr(TempVal)
                                End If
                            End If
                    End Select

                    ' The normalised text is compared with the untrimmed original using a binary
                    ' compare, so even a whitespace-only change such as " 80" to "80" is written
                    ' back.
                    If StrComp(CheckVal, OldVal, CompareMethod.Binary) <> 0 Then 'changed
                        Try
                            ' Writing the cell raises CellValueChanged again, and the flag stops
                            ' that second event from re-running this validation.
                            m_IgnoreClicks = True
                            CurrRow.Cells(e.ColumnIndex).Value = CheckVal
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            m_IgnoreClicks = False
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The grid reuses one editing control across cells and columns. The key filter is always
    ''' removed first and then re-added only for the router port column. Without the removal,
    ''' handlers would stack up on each edit and other columns would inherit the digit-only filter.
    ''' </summary>
    Private Sub dgStandard_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgStandard.EditingControlShowing
        Try
            RemoveHandler e.Control.KeyPress, AddressOf NumericCellKeyPress
            If dgStandard.CurrentCell.ColumnIndex = colStndRouterPort.Index Then
                AddHandler e.Control.KeyPress, AddressOf NumericCellKeyPress
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Lets through digits and control characters such as Backspace, and blocks everything else.
    ''' During a run every key is swallowed so no cell can change.
    ''' </summary>
    Private Sub NumericCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            If m_Working = True Then
                e.Handled = True
            Else
                If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvResults_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvResults.ColumnClick
        Try
            If m_Working = False Then
                ' Sorting is disabled during a run because rows are only built after completion.
                m_ResultsSorter.SortOnColumnClick(lvResults, e.Column)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Filters TTL keystrokes through the shared helper. The code treats a zero left in KeyAscii as
    ''' a rejected key. If anything throws, the key is swallowed rather than allowed through.
    ''' </summary>
    Private Sub txtTTL_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTTL.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

#End Region

#Region "List Functions"

    ''' <summary>
    ''' Records a generic failure row for a device when an exception left no specific result. Source
    ''' and destination are blank because the failing address is not known at that point.
    ''' </summary>
    Private Sub AddBasicFailure(ByVal CurrDevice As DeviceItem)
        Try
            If CurrDevice IsNot Nothing Then
                Dim NewItem As ResultItem = New ResultItem

                NewItem.Device = CurrDevice.Description
                NewItem.Source = ""
                NewItem.Destination = ""
                NewItem.Result = ItemResults.Failed
                NewItem.FailError = "Unknown Error"

                m_ResultItems.Add(NewItem)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns one ResultItem into a results row. Subitems are added in column order (device, source,
    ''' destination, result), so colResultValue has to be the fourth column for the color and font
    ''' to land on the result text.
    ''' </summary>
    Private Sub AddResultItemToList(ByVal Item As ResultItem)
        Try
            If Item IsNot Nothing Then
                ' Clearing the sorter stops the list from re-sorting on every insert. Rows keep
                ' the m_ResultItems order until a header is clicked.
                lvResults.ListViewItemSorter = Nothing

                Dim NewItem As New ListViewItem(Item.Device)
                ' Without this the per-subitem color and font would be ignored in favour of the
                ' item's own style.
                NewItem.UseItemStyleForSubItems = False
                NewItem.SubItems.Add(Item.Source)
                NewItem.SubItems.Add(Item.Destination)

                Select Case Item.Result
                    Case ItemResults.Created
                        NewItem.SubItems.Add("Created")
                        NewItem.SubItems(colResultValue.Index).ForeColor = GOOD_COLOR
                    Case ItemResults.Existed
                        NewItem.SubItems.Add("Exists")
                        NewItem.SubItems(colResultValue.Index).ForeColor = WORK_COLOR
                    Case ItemResults.Failed
                        Dim Resultstr As String = "Failed"
                        ' A failure with a label reads as, for example, "Failed : Clear Error".
                        ' One without a label shows just "Failed".
                        If Item.FailError.Length > 0 Then
                            Resultstr = Resultstr & " : " & Item.FailError
                        End If
                        NewItem.SubItems.Add(Resultstr)
                        NewItem.SubItems(colResultValue.Index).ForeColor = FAIL_COLOR
                End Select

                NewItem.SubItems(colResultValue.Index).Font = m_ResultFont

                lvResults.Items.Add(NewItem)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Progress Functions"

    Private Delegate Sub AdvanceProgressCountDelegate()
    ''' <summary>
    ''' Called from the worker thread. If called off the UI thread, it reposts itself with
    ''' BeginInvoke and returns, so the increment and the bar update both happen on the UI thread.
    ''' The count never passes the total, which keeps the bar within range.
    ''' </summary>
    Private Sub AdvanceProgressCount()
        Try
            If m_ProgressTotal > 0 And m_ProgressCount < m_ProgressTotal Then
                If ProgressBar1.InvokeRequired Then
                    ProgressBar1.BeginInvoke(New AdvanceProgressCountDelegate(AddressOf AdvanceProgressCount))
                Else
                    m_ProgressCount = m_ProgressCount + 1
                    ' Percent of the maximum, floored. Example: with a total of 3 and a count of
                    ' 1, Int(1 / 3 * 100) gives 33.
                    Dim ProgressValue As Integer = CInt(Int(m_ProgressCount / m_ProgressTotal * ProgressBar1.Maximum))
                    If ProgressValue >= ProgressBar1.Minimum And ProgressValue <= ProgressBar1.Maximum Then
                        ProgressBar1.Value = ProgressValue
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Configure Functions"

    ''' <summary>
    ''' Starts ConfigureRoutes asynchronously through a delegate's BeginInvoke, with
    ''' ConfigureComplete as the callback, and returns at once. m_Working stays True until
    ''' SetupForComplete runs. If starting the call throws, the Finally reports a failed run
    ''' straight away so the form does not stay locked.
    ''' </summary>
    Private Function BeginConfigure() As Boolean
        Dim Result As Boolean = False

        Try
            Result = False
            m_Working = True
            m_StopPressed = False
            m_TempNeedsRefresh = False

            ' A fresh list per run means the results and the Fails Only filter show only this run.
            m_ResultItems = New List(Of ResultItem)

            Dim tmpDelegate As New ConfigureRoutesDelegate(AddressOf ConfigureRoutes)
            tmpDelegate.BeginInvoke(AddressOf ConfigureComplete, Nothing)

            Result = True
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Result = False Then
                SetupForComplete(False)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Formats an endpoint for the results list, for example "Any Address : 6000".
    ''' </summary>
    Private Function BuildAddrString(ByVal Addr As String, ByVal Port As Integer) As String
        Return Addr & " : " & CStr(Port)
    End Function

    ''' <summary>
    ''' Rebuilds the results list from m_ResultItems, optionally keeping only failures. The last
    ''' column is sized with -2, which makes it fill the remaining width. BeginUpdate and EndUpdate
    ''' avoid a repaint per row.
    ''' </summary>
    Private Sub BuildResultsList(ByVal FailsOnly As Boolean)
        Try
            Me.Cursor = Cursors.WaitCursor

            lvResults.BeginUpdate()
            lvResults.Items.Clear()

            For Each CurrItem As ResultItem In m_ResultItems
                If FailsOnly = False Or (FailsOnly = True And CurrItem.Result = ItemResults.Failed) Then
                    AddResultItemToList(CurrItem)
                End If
            Next

            lvResults.Columns(lvResults.Columns.Count - 1).Width = -2
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            lvResults.EndUpdate()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Delegate Function ConfigureRoutesDelegate() As Boolean
    ''' <summary>
    ''' Runs as the async callback, off the UI thread. The ConfigureRoutes delegate is recovered
    ''' from the AsyncResult, and EndInvoke returns its Boolean or rethrows its exception. The
    ''' Finally calls SetupForComplete either way, so the form is always unlocked.
    ''' </summary>
    Private Sub ConfigureComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean = False
        Try
            Result = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ConfigureRoutesDelegate).EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SetupForComplete(Result)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole configuration inside one multi-transaction. For each device it skips devices
    ''' as the options require, stops if requested, loads local settings, optionally clears old
    ''' routes, and then configures every standard and then every manual address. It returns False
    ''' if anything failed or was aborted. Per-route outcomes are added by the helpers; this
    ''' function only adds a row for device-level aborts or errors.
    ''' </summary>
    Private Function ConfigureRoutes() As Boolean
        Dim Result As Boolean
        Dim tmpResult As Boolean
        Dim ItemResult As Boolean

        Dim Step1 As Boolean

        Dim RestoreFlag As Boolean

        Dim FailItem As ResultItem = Nothing
        Dim NetRec As dbNetwork = Nothing

        Try
            Result = True
            m_TempNeedsRefresh = False

            ' To insure that transaction commit will properly set the update flag,  
            ' reset it here.                                
            dbAccess.Transaction_Flush()

            ' MultiBegin and MultiEnd bracket the per-route Transaction_Begin and Commit calls
            ' made by the helpers. If MultiEnd fails, the routes reported as Created are
            ' relabelled as failures below.
            tmpResult = dbAccess.Transaction_MultiBegin()
            If tmpResult = False Then
                Result = False
            Else
                Try
                    ' RouterItems starts with the current device, followed by the checked devices.
                    ' Each device is configured in turn and also serves as a destination for the
                    ' others.
                    For Each CurrRouter As DeviceItem In m_Settings.RouterItems
                        Try
                            Step1 = True
                            ItemResult = False
                            RestoreFlag = False
                            NetRec = Nothing

                            ' The device-level failure row is prepared up front but only added
                            ' when ItemResult is set, that is, for an abort or a device-level
                            ' error.
                            FailItem = New ResultItem
                            FailItem.Device = CurrRouter.Description
                            FailItem.Source = ""
                            FailItem.Destination = ""
                            FailItem.Result = ItemResults.Failed

                            ' With CurrentOnly, every other device is skipped without any result
                            ' row. GetProgressTotal counts one device in that mode to match.
                            If m_Settings.CurrentOnly = True And CurrRouter.IsCurrent = False Then
                                Step1 = False
                            End If

                            If Step1 = True Then
                                ' Once stop is pressed, every remaining device that is not skipped
                                ' gets its own Aborted row, because the flag stays set for the
                                ' rest of the loop.
                                If m_StopPressed = True Then
                                    Result = False
                                    Step1 = False
                                    ItemResult = True
                                    FailItem.FailError = "Aborted"
                                Else
                                    ' The device's network record is only read when standard items
                                    ' exist and local settings are on. Otherwise NetRec stays
                                    ' Nothing and is passed along as is.
                                    If Step1 = True AndAlso m_Settings.HasStandardItems() = True AndAlso m_Settings.UseLocal = True Then
                                        'If the local settings will be used to override the values from the 
                                        'current device, then the addresses need to be retrieved from the 
                                        'database before the local address for every device is used.

                                        If dbAccess.Network_GetItem(NetRec, CurrRouter.MacNum) = False Then
                                            Result = False
                                            Step1 = False
                                            ItemResult = True
                                            FailItem.FailError = "Local Settings Error"
                                        End If
                                    End If

                                    ' When clearing succeeds, DeleteAllRoutes has already set the
                                    ' device's update-required flag. RestoreFlag records that, and
                                    ' it is passed ByRef as UpdateFlagSet to every address call
                                    ' for this device, so the flag is written at most once per
                                    ' device.
                                    If Step1 = True AndAlso m_Settings.ClearRoutes = True Then
                                        If DeleteAllRoutes(CurrRouter.MacNum) = False Then
                                            Result = False
                                            Step1 = False
                                            ItemResult = True
                                            FailItem.FailError = "Clear Error"
                                        Else
                                            RestoreFlag = True
                                        End If
                                    End If

                                    If Step1 = True AndAlso m_Settings.HasStandardItems = True Then
                                        For Each CurrStndItem As AddressItem In m_Settings.StandardAddresses
                                            ' Stop is checked before each address. The remaining
                                            ' addresses for this device are dropped and one
                                            ' Aborted row covers them.
                                            If m_StopPressed = True Then
                                                Result = False
                                                Step1 = False
                                                ItemResult = True
                                                FailItem.FailError = "Aborted"
                                                Exit For
                                            Else
                                                ' A failed address marks the run as failed but does
                                                ' not stop the device's other addresses.
                                                If ConfigureItemRoutes(CurrRouter, CurrStndItem, NetRec, RestoreFlag) = False Then
                                                    Result = False
                                                End If
                                            End If
                                        Next
                                    End If

                                    If Step1 = True AndAlso m_Settings.HasManualItems = True Then
                                        For Each CurrManItem As AddressItem In m_Settings.ManualAddresses
                                            If m_StopPressed = True Then
                                                Result = False
                                                Step1 = False
                                                ItemResult = True
                                                FailItem.FailError = "Aborted"
                                                Exit For
                                            Else
                                                If ConfigureItemRoutes(CurrRouter, CurrManItem, NetRec, RestoreFlag) = False Then
                                                    Result = False
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Result = False
                            Trace.WriteLine(ex.ToString)
                            ' Only adds the generic failure when no device-level row is already
                            ' pending, so a device never gets both.
                            If ItemResult = False Then
                                AddBasicFailure(CurrRouter)
                            End If
                        Finally
                            If ItemResult = True Then
                                m_ResultItems.Add(FailItem)
                            End If
                        End Try
                    Next
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' A successful MultiEnd is the only path that promotes the temporary refresh
                    ' flag to the one FormClosing checks.
                    If dbAccess.Transaction_MultiEnd() = True Then
                        If m_TempNeedsRefresh = True Then
                            m_MainNeedsRefresh = True
                        End If
                    Else
                        Result = False

                        ' Routes reported as Created are relabelled as failures, because the
                        ' enclosing multi-transaction did not end successfully.
                        For Each CurrItem As ResultItem In m_ResultItems
                            If CurrItem.Result = ItemResults.Created Then
                                CurrItem.Result = ItemResults.Failed
                                CurrItem.FailError = "Commit Error"
                            End If
                        Next
                    End If
                End Try
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Configures one address on one device. The address is cloned and resolved to its effective
    ''' multicast address and port, and then the multicast and/or unicast side is built. With
    ''' OneWayOnly, the current device gets only the multicast side and other devices only the
    ''' unicast side; otherwise both are built. The Finally advances progress once per call,
    ''' matching GetProgressTotal's devices × addresses count.
    ''' </summary>
    Private Function ConfigureItemRoutes(ByVal CurrDevice As DeviceItem, ByVal CurrAddress As AddressItem, ByVal NetRec As dbNetwork, ByRef UpdateFlagSet As Boolean) As Boolean
        Dim Result As Boolean
        Dim ErrStr As String = ""
        Dim ErrNum As Integer = 0

        Dim StepMcast As Boolean
        Dim StepUcast As Boolean

        Dim StepItem As AddressItem

        Dim FailItem As ResultItem = Nothing

        Try
            Result = True
            ' Working on a copy lets the address be overridden with this device's local values
            ' without changing the shared item the next device will use.
            StepItem = CurrAddress.Clone()

            If m_Settings.OneWayOnly = True Then
                StepMcast = CurrDevice.IsCurrent
                StepUcast = Not CurrDevice.IsCurrent
            Else
                StepMcast = True
                StepUcast = True
            End If

            ' The two ByRef arguments receive the resolved multicast address and port, which
            ' replace the copy's values for the route builders.
            If GetMultiAddrPort(CurrDevice, StepItem, NetRec, m_Settings.UseLocal, ErrStr, ErrNum) = True Then
                StepItem.MultiAddr = ErrStr
                StepItem.MultiPort = ErrNum

                If StepMcast = True Then
                    If ConfigureMulticastRoutes(CurrDevice, StepItem, UpdateFlagSet) = False Then
                        Result = False
                    End If
                End If

                If StepUcast = True Then
                    If ConfigureUnicastRoutes(CurrDevice, StepItem, UpdateFlagSet) = False Then
                        Result = False
                    End If
                End If
            Else
                Result = False

                ' When the address cannot be resolved, one failure row is recorded per direction
                ' that would have been built. Source or destination shows the port type
                ' description, or "address : port" when the description is empty (manual rows).
                If StepMcast = True Then
                    FailItem = New ResultItem
                    FailItem.Device = CurrDevice.Description
                    FailItem.Source = DeviceInfo.GetNetPortDesc(StepItem.AddrType)
                    FailItem.Destination = BuildAddrString("Any Address", StepItem.RouterPort)
                    FailItem.Result = ItemResults.Failed
                    FailItem.FailError = "Multicast Error"

                    If FailItem.Source.Length = 0 Then
                        FailItem.Source = BuildAddrString(StepItem.MultiAddr, StepItem.MultiPort)
                    End If

                    m_ResultItems.Add(FailItem)
                End If

                If StepUcast = True Then
                    FailItem = New ResultItem
                    FailItem.Device = CurrDevice.Description
                    FailItem.Source = BuildAddrString("Any Address", StepItem.RouterPort)
                    FailItem.Destination = DeviceInfo.GetNetPortDesc(StepItem.AddrType)
                    FailItem.Result = ItemResults.Failed
                    FailItem.FailError = "Multicast Error"

                    If FailItem.Destination.Length = 0 Then
                        FailItem.Destination = BuildAddrString(StepItem.MultiAddr, StepItem.MultiPort)
                    End If

                    m_ResultItems.Add(FailItem)
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            AddBasicFailure(CurrDevice)
            Return False
        Finally
            AdvanceProgressCount()
        End Try
    End Function

    ''' <summary>
    ''' Builds the multicast side on CurrDevice. First it makes sure one multicast input exists on
    ''' the multicast port for this address, and it finds the output list that input feeds. Then,
    ''' for each other device chosen by the routing rules, it ensures an output in that list
    ''' pointing at the device's IP and router port. Each destination is written in its own
    ''' transaction. Returns False if any step failed.
    ''' </summary>
    Private Function ConfigureMulticastRoutes(ByVal CurrDevice As DeviceItem, ByVal CurrAddress As AddressItem, ByRef UpdateFlagSet As Boolean) As Boolean
        Dim Result As Boolean
        Dim MacNum As String
        Dim ErrInfo As String

        Dim FoundList As Integer

        Dim StepMcast As Boolean
        Dim TransID As String = ""
        Dim CanAdd As Boolean
        Dim NeedRtrIn As Boolean
        Dim NeedRtrOut As Boolean

        Dim FailItem As ResultItem = Nothing
        Dim RtrNewInput As dbRouterInput = Nothing
        Dim RtrOutInput As dbRouterOutput = Nothing
        Dim RtrTmpInput As dbRouterInput = Nothing
        Dim RtrInputAry As List(Of dbRouterInput) = Nothing

        Try
            'Since this is a multicast transmit, the current 
            'device needs the new input and singular output.

            Result = True
            NeedRtrIn = False
            NeedRtrOut = False
            ErrInfo = ""
            MacNum = CurrDevice.MacNum
            FoundList = -1

            'Verify that the data does not already exist and also obtain the 
            'required output list for any new link.
            If Result = True Then
                ' All existing inputs on the multicast port are fetched. An empty result means a
                ' new input and a new output list are needed.
                If dbAccess.RouterInputs_GetAllForPort(MacNum, CurrAddress.MultiPort, RtrInputAry) = False Then
                    Result = False
                    ErrInfo = "Source Verify Error"
                ElseIf RtrInputAry.Count = 0 Then
                    NeedRtrIn = True
                    RtrNewInput = New dbRouterInput
                    RtrNewInput.MacNum = MacNum
                    RtrNewInput.InputID = dbAccess.RouterInputs_GetNextID(MacNum)
                    RtrNewInput.MCast = True
                    RtrNewInput.Addr = CurrAddress.MultiAddr
                    RtrNewInput.Port = CurrAddress.MultiPort
                    ' -1 is the value this code treats as "no list". The output list is filled in
                    ' below once a free list ID is found.
                    RtrNewInput.WhiteList = -1
                    RtrNewInput.OutputList = -1
                    RtrNewInput.MCastTTL = m_Settings.TTL

                    ' An input ID of 0 means no free ID was available.
                    If RtrNewInput.InputID = 0 Then
                        Result = False
                        ErrInfo = "Source ID Unavailable"
                    Else
                        FoundList = dbAccess.RouterOutputs_GetNextListID(MacNum)
                        If FoundList = -1 Then
                            Result = False
                            ErrInfo = "Link ID Unavailable"
                        Else
                            RtrNewInput.OutputList = FoundList
                        End If
                    End If
                Else
                    'Only one input should be present since it is a multicast.
                    For Each RtrTmpInput In RtrInputAry
                        ' An existing input is only reused if it is multicast and listens on this
                        ' exact address. Any other input already using the port counts as a
                        ' conflict.
                        If RtrTmpInput.MCast = True AndAlso RtrTmpInput.Addr = CurrAddress.MultiAddr Then
                            RtrNewInput = RtrTmpInput
                            Exit For
                        End If
                    Next

                    If RtrNewInput Is Nothing Then
                        Result = False
                        ErrInfo = "Source Port Conflict"
                    Else
                        'Verify that the output list is valid.
                        FoundList = RtrNewInput.OutputList
                        ' A reused input whose output list is -1 cannot receive new outputs.
                        If FoundList = -1 Then
                            Result = False
                            ErrInfo = "Existing Route Corrupt"
                        End If
                    End If
                End If

                ' A failure in this first phase produces a single row for the whole address, with
                ' "Any Address" as the destination, and no destinations are attempted.
                If Result = False Then
                    FailItem = New ResultItem
                    FailItem.Device = CurrDevice.Description
                    FailItem.Source = BuildAddrString(CurrAddress.MultiAddr, CurrAddress.MultiPort)
                    FailItem.Destination = BuildAddrString("Any Address", CurrAddress.RouterPort)
                    FailItem.Result = ItemResults.Failed
                    FailItem.FailError = ErrInfo
                    m_ResultItems.Add(FailItem)
                End If
            End If

            If Result = True Then
                ' The destination loop covers every device in the run, including CurrDevice
                ' itself, which the MacNum test below filters out.
                For Each CurrRouter As DeviceItem In m_Settings.RouterItems
                    Try
                        'Each call to ConfigureMCastRoute is done independently, but transactions are 
                        'used within this function to make things consistent on an individual basis.
                        '
                        'To verify that only one output exists for each of the output devices,
                        'the desired output lists are verified in this step.

                        TransID = ""
                        CanAdd = True
                        StepMcast = False
                        NeedRtrOut = False

                        'The new route should not go directly back from the current device to the current device.
                        'This condition is true for Mesh Select, One Way, or when a device is selected but the
                        'primary is not.
                        '
                        'The new route should go back to the current device from all other devices in mesh select mode.
                        '
                        'The new route should go back to a device from the current device in one way or when that
                        'device was explicitly selected.

                        If CurrRouter.MacNum <> MacNum Then
                            ' Example with A current and B, C selected, mesh off: on A, routes go
                            ' to B and C; on B and on C, routes go only to A. With mesh on, B also
                            ' routes to C and C to B.
                            If CurrDevice.IsCurrent = True Then                 'going from Router to another device
                                StepMcast = True
                            ElseIf m_Settings.MeshRoutes = True Then            'mesh all
                                StepMcast = True
                            ElseIf CurrRouter.IsCurrent = True Then                 'going from other device to the current device
                                StepMcast = True
                            End If
                        End If

                        If StepMcast = True Then
                            FailItem = New ResultItem
                            FailItem.Device = CurrDevice.Description
                            FailItem.Source = BuildAddrString(CurrAddress.MultiAddr, CurrAddress.MultiPort)
                            FailItem.Destination = BuildAddrString(CurrRouter.IPAddr, CurrAddress.RouterPort)
                            FailItem.Result = ItemResults.Failed
                            FailItem.FailError = "Unknown Error"

                            ' A destination sharing the source device's IP cannot be used, so it
                            ' is reported instead of written.
                            If CanAdd = True AndAlso CurrRouter.IPAddr = CurrDevice.IPAddr Then
                                CanAdd = False
                                FailItem.FailError = "IP Address Conflict"
                            End If

                            ' The output is only added if this destination and port is not already
                            ' in the list. NeedRtrOut is reset for each destination.
                            If CanAdd = True AndAlso dbAccess.RouterOutputs_Exists(MacNum, FoundList, CurrRouter.IPAddr, CurrAddress.RouterPort) = False Then
                                NeedRtrOut = True
                                RtrOutInput = New dbRouterOutput
                                RtrOutInput.MacNum = MacNum
                                RtrOutInput.OutputList = FoundList
                                RtrOutInput.OutputID = dbAccess.RouterOutputs_GetNextOutputID(MacNum, FoundList)
                                RtrOutInput.Addr = CurrRouter.IPAddr
                                RtrOutInput.Port = CurrAddress.RouterPort
                                If RtrOutInput.OutputID = 0 Then
                                    CanAdd = False
                                    FailItem.FailError = "Destination ID Error"
                                End If
                            End If

                            If CanAdd = True Then
                                ' Nothing new for this destination means the route already
                                ' existed. After the first commit, NeedRtrIn is cleared, so the
                                ' shared input is written once and later destinations only add
                                ' their output.
                                If (NeedRtrIn = False) And (NeedRtrOut = False) Then
                                    FailItem.Result = ItemResults.Existed
                                    FailItem.FailError = ""
                                Else
                                    'Since both databases should be updated together,
                                    'the best way to handle database access is through
                                    'transactions.
                                    If dbAccess.Transaction_Begin(TransID) = False Then
                                        CanAdd = False
                                        FailItem.FailError = "Transaction Error"
                                    Else
                                        If CanAdd = True AndAlso NeedRtrIn = True Then
                                            If dbAccess.RouterInputs_Add(RtrNewInput) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Add Source Error"
                                            End If
                                        End If

                                        If CanAdd = True AndAlso NeedRtrOut = True Then
                                            If dbAccess.RouterOutputs_Add(RtrOutInput) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Add Destination Error"
                                            End If
                                        End If

                                        ' The update-required flag is written only if nothing
                                        ' earlier for this device has set it. UpdateFlagSet is
                                        ' ByRef and shared across the device's addresses.
                                        If CanAdd = True AndAlso UpdateFlagSet = False Then
                                            ' If more than one new address is created
                                            ' during a mesh configuration, then only change the 
                                            ' update flag once in the loop

                                            If dbAccess.Boxes_SetUpdateRequired(True, MacNum) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Status Update Error"
                                            End If
                                        End If

                                        If CanAdd = False Then
                                            dbAccess.Transaction_Rollback()
                                        ElseIf dbAccess.Transaction_Commit() = False Then
                                            CanAdd = False
                                        Else
                                            'TransID is reset so that if a cancel
                                            'is requested at this point, the rollback 
                                            'code knows that the transaction was 
                                            'already committed.
                                            TransID = ""
                                            NeedRtrIn = False
                                            NeedRtrOut = False
                                            UpdateFlagSet = True

                                            ' This temp flag will be used at the end of the delete routines.
                                            ' It will determine if the calling form's parent should be updated.

                                            m_TempNeedsRefresh = True
                                            FailItem.Result = ItemResults.Created
                                            FailItem.FailError = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Result = False
                        dbAccess.Transaction_Rollback(TransID)
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' Any destination that could not be added marks the whole address as
                        ' failed. A row is recorded only for destinations the routing rules
                        ' selected.
                        If CanAdd = False Then
                            Result = False
                        End If
                        If StepMcast = True Then
                            m_ResultItems.Add(FailItem)
                        End If
                    End Try
                Next
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            AddBasicFailure(CurrDevice)
            Return False
        End Try
    End Function

    Private Function ConfigureUnicastRoutes(ByVal CurrDevice As DeviceItem, ByVal CurrAddress As AddressItem, ByRef UpdateFlagSet As Boolean) As Boolean
        Dim Result As Boolean
        Dim MacNum As String
        Dim ErrInfo As String

        Dim FoundList As Integer
        Dim FoundSingle As Integer

        Dim StepUcast As Boolean
        Dim TransID As String = ""
        Dim CanAdd As Boolean
        Dim NeedRtrIn As Boolean
        Dim NeedRtrOut As Boolean

        Dim NewAnyIn As Boolean
        Dim SeenAnyIn As Boolean

        Dim FailItem As ResultItem = Nothing
        Dim RtrNewInput As dbRouterInput = Nothing
        Dim RtrOutInput As dbRouterOutput = Nothing
        Dim RtrInputAry As List(Of dbRouterInput) = Nothing

        Try
            Result = True
            NeedRtrIn = False
            NeedRtrOut = False
            NewAnyIn = False
            SeenAnyIn = False
            ErrInfo = ""
            MacNum = CurrDevice.MacNum
            FoundList = -1

            'Verify that the data does not already exist and also obtain the 
            'required output list for any new link.
            If Result = True Then
                ' Inputs are looked up on the router port, not the multicast port, because this
                ' side listens where the other devices send.
                If dbAccess.RouterInputs_GetAllForPort(MacNum, CurrAddress.RouterPort, RtrInputAry) = False Then
                    Result = False
                    ErrInfo = "Source Verify Error"
                ElseIf RtrInputAry.Count = 0 Then
                    NeedRtrIn = True
                    NewAnyIn = True
                    RtrNewInput = New dbRouterInput
                    RtrNewInput.MacNum = MacNum
                    RtrNewInput.InputID = dbAccess.RouterInputs_GetNextID(MacNum)
                    RtrNewInput.MCast = False
                    RtrNewInput.Addr = "0.0.0.0"
                    RtrNewInput.Port = CurrAddress.RouterPort
                    RtrNewInput.WhiteList = -1
                    RtrNewInput.OutputList = -1
                    RtrNewInput.MCastTTL = m_Settings.TTL


                    If RtrNewInput.InputID = 0 Then
                        Result = False
                        ErrInfo = "Source ID Unavailable"
                    Else
                        'There may have already been any new routing set up
                        'on this port which can be used for combining both
                        'transmit and receive outputs the same output list.
                        FoundSingle = dbAccess.RouterOutputs_GetSingleList(MacNum, CurrAddress.MultiAddr, CurrAddress.MultiPort)
                        If FoundSingle = -1 Then
                            FoundList = dbAccess.RouterOutputs_GetNextListID(MacNum)
                            If FoundList = -1 Then
                                Result = False
                                ErrInfo = "Link ID Unavailable"
                            Else
                                NeedRtrOut = True
                                RtrNewInput.OutputList = FoundList
                            End If
                        Else
                            FoundList = FoundSingle
                            RtrNewInput.OutputList = FoundList
                        End If
                    End If
                ElseIf RtrInputAry.Count > 1 Then
                    ' More than one input on the router port is ambiguous, so the address is
                    ' reported as a conflict.
                    Result = False
                    ErrInfo = "Source Port Conflict"
                Else
                    RtrNewInput = RtrInputAry.Item(0)
                    FoundList = RtrNewInput.OutputList

                    If RtrNewInput.Addr = "0.0.0.0" Then
                        NewAnyIn = True
                    End If

                    ' A multicast input already on the router port cannot double as the unicast
                    ' receiver.
                    If RtrNewInput.MCast = True Then
                        Result = False
                        ErrInfo = "Source Port Conflict"
                    ElseIf FoundList = -1 Then
                        Result = False
                        ErrInfo = "Existing Route Corrupt"
                    ElseIf dbAccess.RouterOutputs_Exists(MacNum, FoundList, CurrAddress.MultiAddr, CurrAddress.MultiPort) = False Then
                        NeedRtrOut = True
                    End If
                End If

                ' The output record is prepared once, before the destination loop, because every
                ' source device shares the same single output.
                If Result = True Then
                    If NeedRtrOut = True Then
                        RtrOutInput = New dbRouterOutput
                        RtrOutInput.MacNum = MacNum
                        RtrOutInput.OutputList = FoundList
                        RtrOutInput.OutputID = dbAccess.RouterOutputs_GetNextOutputID(MacNum, FoundList)
                        RtrOutInput.Addr = CurrAddress.MultiAddr
                        RtrOutInput.Port = CurrAddress.MultiPort
                        If RtrOutInput.OutputID = 0 Then
                            Result = False
                            ErrInfo = "Destination ID Error"
                        End If
                    End If
                End If

                If Result = False Then
                    FailItem = New ResultItem
                    FailItem.Device = CurrDevice.Description
                    FailItem.Source = BuildAddrString("Any Address", CurrAddress.RouterPort)
                    FailItem.Destination = BuildAddrString(CurrAddress.MultiAddr, CurrAddress.MultiPort)
                    FailItem.Result = ItemResults.Failed
                    FailItem.FailError = ErrInfo
                    m_ResultItems.Add(FailItem)
                End If
            End If

            If Result = True Then
                For Each CurrRouter As DeviceItem In m_Settings.RouterItems
                    Try
                        'Each call to ConfigureUnicastRoute is done independently, 
                        'but transactions are used within this function to make 
                        'things consistent on an individual basis.
                        '
                        'To verify that only one output exists for each of the output devices,
                        'the desired output lists are verified in this step.

                        TransID = ""
                        CanAdd = True
                        StepUcast = False

                        'The new route should not go directly back from the current device to the current device.
                        'This condition is true for Mesh Select, One Way, or when a device is selected but the
                        'primary is not.
                        '
                        'The new route should go back to the current device from all other devices in mesh select mode.
                        '
                        'The new route should go back to a device from the current device in one way or when that
                        'device was explicitly selected.

                        If CurrRouter.MacNum <> MacNum Then
                            ' With an "Any Address" input, only the first qualifying device
                            ' produces a row, since SeenAnyIn is set in the Finally below.
                            ' Example: A current with B and C selected and no input on the port;
                            ' one new input is written and reported against B, and C is skipped.
                            If NewAnyIn = True Then
                                If SeenAnyIn = False Then
                                    'If a new "Any Address" input was created, then add routes from
                                    'all the devices.
                                    StepUcast = True
                                End If
                            ElseIf CurrDevice.IsCurrent = True Then             'going from Router to another device
                                StepUcast = True
                            ElseIf m_Settings.MeshRoutes = True Then            'mesh all
                                StepUcast = True
                            ElseIf CurrRouter.IsCurrent = True Then             'going from other device to the current device
                                StepUcast = True
                            End If
                        End If

                        If StepUcast = True Then
                            FailItem = New ResultItem
                            FailItem.Device = CurrDevice.Description
                            If NewAnyIn = True Then
                                FailItem.Source = BuildAddrString("Any Address", CurrAddress.RouterPort)
                            Else
                                FailItem.Source = BuildAddrString(CurrRouter.IPAddr, CurrAddress.RouterPort)
                            End If
                            FailItem.Destination = BuildAddrString(CurrAddress.MultiAddr, CurrAddress.MultiPort)
                            FailItem.Result = ItemResults.Failed
                            FailItem.FailError = "Unknown Error"

                            ' An existing single-source input only matches the device whose IP it
                            ' names, so every other device is reported as a port conflict.
                            If CanAdd = True AndAlso NewAnyIn = False AndAlso RtrNewInput.Addr <> CurrRouter.IPAddr Then
                                CanAdd = False
                                FailItem.FailError = "Source Port Conflict"
                            End If

                            ' The IP check only applies to single-source inputs. With "Any
                            ' Address" the source is not tied to a device IP.
                            If CanAdd = True AndAlso NewAnyIn = False AndAlso CurrRouter.IPAddr = CurrDevice.IPAddr Then
                                CanAdd = False
                                FailItem.FailError = "IP Address Conflict"
                            End If

                            If CanAdd = True Then
                                ' The same write sequence as the multicast side: input if new,
                                ' output if needed, update flag once per device, all in one
                                ' transaction. A success clears the Need flags so later iterations
                                ' report Existed.
                                If (NeedRtrIn = False) And (NeedRtrOut = False) Then
                                    FailItem.Result = ItemResults.Existed
                                    FailItem.FailError = ""
                                Else
                                    'Since both databases should be updated together,
                                    'the best way to handle database access is through
                                    'transactions.
                                    If dbAccess.Transaction_Begin(TransID) = False Then
                                        CanAdd = False
                                        FailItem.FailError = "Transaction Error"
                                    Else
                                        If CanAdd = True AndAlso NeedRtrIn = True Then
                                            If dbAccess.RouterInputs_Add(RtrNewInput) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Add Source Error"
                                            End If
                                        End If

                                        If CanAdd = True AndAlso NeedRtrOut = True Then
                                            If dbAccess.RouterOutputs_Add(RtrOutInput) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Add Destination Error"
                                            End If
                                        End If

                                        If CanAdd = True AndAlso UpdateFlagSet = False Then
                                            ' If a multiple new addresses are creatded
                                            ' during a mesh configuration, then only change the
                                            ' update flag once in the loop

                                            If dbAccess.Boxes_SetUpdateRequired(True, MacNum) = False Then
                                                CanAdd = False
                                                FailItem.FailError = "Status Update Error"
                                            End If
                                        End If

                                        If CanAdd = False Then
                                            dbAccess.Transaction_Rollback()
                                        ElseIf dbAccess.Transaction_Commit() = False Then
                                            CanAdd = False
                                        Else
                                            'TransID is reset so that if a cancel
                                            'is requested at this point, the rollback 
                                            'code knows that the transaction was 
                                            'already committed.
                                            TransID = ""
                                            NeedRtrIn = False
                                            NeedRtrOut = False
                                            UpdateFlagSet = True

                                            ' This temp flag will be used at the end of the delete routines.
                                            ' It will determine if the calling form's parent should be updated.

                                            m_TempNeedsRefresh = True
                                            FailItem.Result = ItemResults.Created
                                            FailItem.FailError = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        Result = False
                        dbAccess.Transaction_Rollback(TransID)
                        Trace.WriteLine(ex.ToString)
                    Finally
                        If CanAdd = False Then
                            Result = False
                        End If
                        ' SeenAnyIn is set only after a device was actually selected, so the
                        ' single "Any Address" row goes to the first qualifying device.
                        If StepUcast = True Then
                            If NewAnyIn = True Then
                                'Do not allow more than one input with the "Any Address" since
                                'the other devices need unique routes.
                                SeenAnyIn = True
                            End If

                            m_ResultItems.Add(FailItem)
                        End If
                    End Try
                Next
            End If


            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            AddBasicFailure(CurrDevice)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every router input and output on the device and marks it for update, all in one
    ''' transaction. A failed step rolls back; otherwise the result is whether the commit succeeded.
    ''' A successful clear sets the temporary refresh flag.
    ''' </summary>
    Private Function DeleteAllRoutes(ByVal MacNum As String) As Boolean
        Dim Result As Boolean
        Dim TransID As String = ""

        Try
            Result = True

            If dbAccess.Transaction_Begin(TransID) = False Then
                Result = False
            Else
                If Result = True AndAlso dbAccess.RouterInputs_DeleteAll(MacNum) = False Then
                    Result = False
                End If

                If Result = True AndAlso dbAccess.RouterOutputs_DeleteAll(MacNum) = False Then
                    Result = False
                End If

                If Result = True AndAlso dbAccess.Boxes_SetUpdateRequired(True, MacNum) = False Then
                    Result = False
                End If

                If Result = False Then
                    dbAccess.Transaction_Rollback()
                Else
                    Result = dbAccess.Transaction_Commit()
                    If Result = True Then
                        'A temp flag will be used at the end of the delete routines.
                        'It will determine if the calling form's parent should be updated.
                        m_TempNeedsRefresh = True
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Result = False
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every selected manual row without confirmation. Nothing reaches m_Settings until
    ''' VerifyManual runs on the next Next press.
    ''' </summary>
    Private Sub DeleteManualRows()
        Dim CurrRow As DataGridViewRow

        Try
            If m_Working = False Then
                If dgManual.SelectedRows.Count > 0 Then
                    For Each CurrRow In dgManual.SelectedRows
                        dgManual.Rows.Remove(CurrRow)
                    Next
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Edits the first selected manual row through the same dialog as Add. The row being edited is
    ''' left out of the in-use port list, so keeping its own ports is not treated as a duplicate.
    ''' </summary>
    Private Sub EditManualRow()
        Dim CurrRow As DataGridViewRow
        Dim EditRow As DataGridViewRow
        Dim frmEdit As frmRouterManual
        Dim PortList As List(Of Integer)
        Dim PortValue As Integer

        Try
            If m_Working = False Then
                If dgManual.SelectedRows.Count > 0 Then
                    EditRow = dgManual.SelectedRows(0)

                    PortList = m_Settings.GetStandardPorts()

                    'Also get any port numbers that have already been entered on this step.
                    For Each CurrRow In dgManual.Rows
                        If CurrRow IsNot EditRow Then
                            PortValue = CInt(Trim(CStr(CurrRow.Cells(colManualPort.Index).Value)))
                            PortList.Add(PortValue)
                            PortValue = CInt(Trim(CStr(CurrRow.Cells(colManualRouterPort.Index).Value)))
                            PortList.Add(PortValue)
                        End If
                    Next

                    frmEdit = New frmRouterManual
                    frmEdit.ActivePorts = PortList

                    frmEdit.MultiAddress = CStr(EditRow.Cells(colManualAddr.Index).Value)
                    frmEdit.MultiPort = CInt(EditRow.Cells(colManualPort.Index).Value)
                    frmEdit.RouterPort = CInt(EditRow.Cells(colManualRouterPort.Index).Value)

                    If frmEdit.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        EditRow.Cells(colManualAddr.Index).Value = frmEdit.MultiAddress
                        EditRow.Cells(colManualPort.Index).Value = frmEdit.MultiPort
                        EditRow.Cells(colManualRouterPort.Index).Value = frmEdit.RouterPort
                    End If

                    frmEdit.Dispose()
                    frmEdit = Nothing
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the item's own address and port. For a device other than the current one, with
    ''' local settings on and a known port type, those are replaced by the address and port in that
    ''' device's network record for the same type, so each device routes with its own configured
    ''' values. Fails when the result has an empty address or a port of 0 or less.
    ''' </summary>
    Private Function GetMultiAddrPort(ByVal CurrDevice As DeviceItem, ByVal CurrAddress As AddressItem, _
                                      ByVal NetRec As dbNetwork, ByVal UseLocal As Boolean, _
                                      ByRef MultiAddr As String, ByRef MultiPort As Integer) As Boolean
        Try
            MultiAddr = CurrAddress.MultiAddr
            MultiPort = CurrAddress.MultiPort

            'Only override the current settings if the local settings could be obtained and
            'the current item is not the current device.

            If UseLocal = True AndAlso CurrDevice.IsCurrent = False Then
                Dim StdType As NetPortTypes = CurrAddress.AddrType

                If StdType <> NetPortTypes.Unknown Then
                    MultiAddr = NetRec.GetAddress(StdType)
                    MultiPort = NetRec.GetPort(StdType)
                End If
            End If

            If MultiAddr.Length > 0 And MultiPort > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' On an exception the ByRef outputs are blanked, so a caller cannot use a
            ' half-resolved value.
            MultiAddr = ""
            MultiPort = 0
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Number of ConfigureItemRoutes calls the run should make: all selected addresses times the
    ''' devices processed. Example: 2 standard + 1 manual address with 3 devices gives 9; with
    ''' CurrentOnly, 3. An exception yields 0, which hides the progress bar.
    ''' </summary>
    Private Function GetProgressTotal() As Integer
        Dim AddrTotal As Integer
        Dim RtrTotal As Integer

        Try
            AddrTotal = 0
            RtrTotal = 0

            If m_Settings.HasStandardItems = True Then
                AddrTotal = AddrTotal + m_Settings.StandardAddresses.Count
            End If

            If m_Settings.HasManualItems = True Then
                AddrTotal = AddrTotal + m_Settings.ManualAddresses.Count
            End If

            If m_Settings.HasRouterItems = True Then
                If m_Settings.CurrentOnly = True Then
                    RtrTotal = 1
                Else
                    RtrTotal = RtrTotal + m_Settings.RouterItems.Count
                End If
            End If

            Return AddrTotal * RtrTotal
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

#Region "Setup Functions"

    Private Function SetupDefaultOptions() As Boolean
        Try
            ' Three characters are enough for the largest allowed TTL of 255.
            txtTTL.MaxLength = 3
            txtTTL.Text = CStr(DEF_ROUTER_INPUT_TTL)

            chkClearRoutes.Checked = DEFAULT_CLEAR_ROUTES
            chkCurrentOnly.Checked = DEFAULT_CURRENT_ONLY
            chkOneWay.Checked = DEFAULT_ONE_WAY_ONLY
            chkMesh.Checked = DEFAULT_MESH_ROUTES
            chkUseLocal.Checked = DEFAULT_USE_LOCAL

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hides options that VerifyOptions will override anyway. CurrentOnly forces mesh off and local
    ''' settings on; OneWay forces mesh off. Hiding them keeps what the user sees matching what will
    ''' be applied.
    ''' </summary>
    Private Function SetupForOptionChecks() As Boolean
        Try
            If chkCurrentOnly.Checked = True Then
                chkMesh.Visible = False
                chkUseLocal.Visible = False
            Else
                chkMesh.Visible = Not chkOneWay.Checked
                chkUseLocal.Visible = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the panel and button states for m_Step. The Configure case also starts the run.
    ''' </summary>
    Private Sub SetupForStep()
        Try
            Select Case m_Step
                Case WizardSteps.StandardAddr
                    SetupForStandardStep()
                Case WizardSteps.ManualAddr
                    SetupForManualStep()
                Case WizardSteps.Routers
                    SetupForRoutersStep()
                Case WizardSteps.Options
                    SetupForOptionsStep()
                Case WizardSteps.Configure
                    SetupForConfigureStep()
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' First panel: Back is disabled because there is no earlier step.
    ''' </summary>
    Private Sub SetupForStandardStep()
        Try
            cmdBack.Enabled = False
            cmdNext.Enabled = True
            cmdCancel.Enabled = True

            cmdNext.Text = "Next >"

            PanelStandard.Visible = True
            PanelManual.Visible = False
            PanelRouters.Visible = False
            PanelOptions.Visible = False
            PanelConfigure.Visible = False

            lblMessage.Text = "Select all of the standard multicast addresses that routes should be created for." & vbNewLine & _
                              "Router Port values may be changed as necessary, but should be unique."

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupForManualStep()
        Try
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdCancel.Enabled = True

            cmdNext.Text = "Next >"

            PanelStandard.Visible = False
            PanelManual.Visible = True
            PanelRouters.Visible = False
            PanelOptions.Visible = False
            PanelConfigure.Visible = False

            lblMessage.Text = "Enter any additional multicast addresses that routes should be created for."
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupForRoutersStep()
        Dim MsgStr As String

        Try
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdCancel.Enabled = True

            cmdNext.Text = "Next >"

            PanelStandard.Visible = False
            PanelManual.Visible = False
            PanelRouters.Visible = True
            PanelOptions.Visible = False
            PanelConfigure.Visible = False

            MsgStr = "Select all other devices that the new routes will be established with."
            ' The destination limit note only appears when the device reports a positive maximum.
            ' VerifyRouters enforces the same limit with a prompt.
            If m_Router.MaxUnicastRoutes > 0 Then
                MsgStr = MsgStr & vbNewLine & vbNewLine & "Note : This device supports a maximum of " & m_Router.MaxUnicastRoutes & " unique unicast destinations."
            End If

            lblMessage.Text = MsgStr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupForOptionsStep()
        Try
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdCancel.Enabled = True

            ' The button reads Finish because the next Next press verifies the options and starts
            ' the configuration.
            cmdNext.Text = "Finish"

            PanelStandard.Visible = False
            PanelManual.Visible = False
            PanelRouters.Visible = False
            PanelOptions.Visible = True
            PanelConfigure.Visible = False

            lblMessage.Text = "Enter values for other settings that will be used during the route configuration."

            ' Re-applies the visibility rules in case the checkboxes changed since the panel was
            ' last shown.
            SetupForOptionChecks()

            If Len(Trim(txtTTL.Text)) = 0 Then
                txtTTL.Text = CStr(DEF_ROUTER_INPUT_TTL)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Locks every navigation control except Cancel, which now means stop. The bar is set up as 0
    ''' to 100 percent and hidden when there is nothing to count, then the background run starts.
    ''' Fails Only stays disabled until results exist.
    ''' </summary>
    Private Sub SetupForConfigureStep()
        Try
            chkFailsOnly.Enabled = False
            cmdBack.Enabled = False
            cmdNext.Enabled = False
            cmdCancel.Enabled = True

            cmdNext.Text = "Finish"

            PanelStandard.Visible = False
            PanelManual.Visible = False
            PanelRouters.Visible = False
            PanelOptions.Visible = False
            PanelConfigure.Visible = True

            lblMessage.Text = "Please wait while routes are configured on all selected devices."

            m_ProgressCount = 0
            m_ProgressTotal = GetProgressTotal()

            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 100
            ProgressBar1.Value = 0

            If m_ProgressTotal > 0 Then
                ProgressBar1.Visible = True
            Else
                ProgressBar1.Visible = False
            End If

            BeginConfigure()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub SetupForCompleteDelegate(ByVal Result As Boolean)
    ''' <summary>
    ''' Called from ConfigureComplete on the worker thread, or from BeginConfigure on the UI thread
    ''' when starting fails. Invoke marshals the call synchronously onto the UI thread. It then
    ''' builds the full results list, turns Cancel into Close, shows success or failure colors, and
    ''' clears m_Working in the Finally so the form can close and the list can be filtered.
    ''' </summary>
    Private Sub SetupForComplete(ByVal Result As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetupForCompleteDelegate(AddressOf SetupForComplete), New Object() {Result})
            Else
                Try
                    BuildResultsList(False)

                    cmdCancel.Text = "Close"
                    chkFailsOnly.Enabled = True

                    If Result = True Then
                        PanelMessage.BackColor = Color.FromArgb(204, 255, 204)
                        lblMessage.Text = "All required routes have been properly configured."
                        lblMessage.ForeColor = GOOD_COLOR
                    Else
                        PanelMessage.BackColor = Color.FromArgb(255, 204, 204)
                        lblMessage.Text = "All required routes have not been properly configured."
                        lblMessage.ForeColor = FAIL_COLOR
                    End If

                    ' The bar is filled to the end even after an abort or early failure, because
                    ' the count may stop short of the total.
                    ProgressBar1.Value = ProgressBar1.Maximum
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    m_Working = False
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the grid headers the same colors when selected as when not, so they do not highlight.
    ''' The standard grid selects single cells so the checkbox and router port can be edited one at
    ''' a time; the manual grid selects whole rows because Edit and Delete act on rows.
    ''' </summary>
    Private Function SetupDataGrids() As Boolean
        Try
            dgStandard.EnableHeadersVisualStyles = False
            dgStandard.ColumnHeadersDefaultCellStyle.SelectionBackColor = dgStandard.ColumnHeadersDefaultCellStyle.BackColor
            dgStandard.ColumnHeadersDefaultCellStyle.SelectionForeColor = dgStandard.ColumnHeadersDefaultCellStyle.ForeColor
            dgStandard.ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 1, 0, 1)
            dgStandard.SelectionMode = DataGridViewSelectionMode.CellSelect

            dgManual.EnableHeadersVisualStyles = False
            dgManual.ColumnHeadersDefaultCellStyle.SelectionBackColor = dgManual.ColumnHeadersDefaultCellStyle.BackColor
            dgManual.ColumnHeadersDefaultCellStyle.SelectionForeColor = dgManual.ColumnHeadersDefaultCellStyle.ForeColor
            dgManual.ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 1, 0, 1)
            dgManual.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the devices that can take part: the current device, types without routing, devices
    ''' without a defined IP, and devices in m_Router's local subnet are all excluded. Each item's
    ''' Name is the MacNum and its subitems follow the column order, because VerifyRouters reads the
    ''' MAC from Name and the IP and description by column index.
    ''' </summary>
    Private Function SetupRouterDevices() As Boolean
        Dim Result As Boolean
        Dim CurrItem As dbBoxBasic
        Dim NewItem As ListViewItem
        Dim BoxAry As List(Of dbBoxBasic) = Nothing

        Try
            Result = True

            lvRouters.BeginUpdate()
            lvRouters.Items.Clear()

            ' If the query fails, the list stays empty and False is returned. Load ignores the
            ' return value, so the wizard still opens with no devices.
            If dbAccess.Boxes_GetLoadedIPRecs(False, DevConditionTypes.RouterVals, BoxAry) = False Then
                Result = False
            Else
                If BoxAry IsNot Nothing Then
                    For Each CurrItem In BoxAry
                        ' The empty branches are deliberate exclusions; only devices reaching the
                        ' Else are shown.
                        If CurrItem.MacNum = m_Router.MacNum Then
                            'it is the same device
                        ElseIf DEVINFO.Item(CurrItem.DevType).RouterVals = False Then
                            'it does not support routing
                        ElseIf VoipDeviceInfo.DeviceSupport.IsDefinedAddress(CurrItem.IPAddr) = False Then
                            'it does not have a valid IP Address
                        ElseIf m_Router.IsLocalAddress(CurrItem.IPAddr) = True Then
                            'it is in the same subnet
                        Else
                            NewItem = New ListViewItem(CurrItem.ToString)
                            NewItem.Name = CurrItem.MacNum          'just in case they change the name later

                            NewItem.SubItems.Add(CurrItem.MacNum)
                            NewItem.SubItems.Add(CurrItem.IPAddr)

                            lvRouters.Items.Add(NewItem)
                        End If
                    Next
                End If
            End If

            lvRouters.Columns(lvRouters.Columns.Count - 1).Width = -2

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lvRouters.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Adds one row for each NetPortTypes value that m_Router can route and for which it has a
    ''' non-empty address, a positive port and a positive default router port. Rows start unchecked.
    ''' The enum value is kept in the row Tag because the Default button, the cell validator and
    ''' VerifyStandard all read the port type from there.
    ''' </summary>
    Private Function SetupStandardAddresses() As Boolean
        Try
            Dim Result As Boolean = True
            Dim AddrTypesAry As System.Array
            Dim Counter As Integer
            Dim AddrTypeVal As Integer
            Dim AddrDesc As String
            Dim Addr As String
            Dim Port As Integer
            Dim RtrPort As Integer

            dgStandard.Rows.Clear()

            'Create a list of available port types.  Verify that each peripheral exists on the current 
            'device and also get the related port number to go with the address.

            AddrTypesAry = System.Enum.GetValues(GetType(NetPortTypes))
            If AddrTypesAry.Length > 0 Then
                Dim NewLine As DataGridViewRow
                For Counter = 0 To AddrTypesAry.Length - 1
                    AddrTypeVal = CInt(AddrTypesAry(Counter))
                    AddrDesc = ""
                    Addr = ""
                    Port = 0
                    RtrPort = 0

                    If m_Router.CanRoutePortType(CType(AddrTypeVal, NetPortTypes)) = True Then
                        AddrDesc = DeviceInfo.GetNetPortDesc(CType(AddrTypeVal, NetPortTypes))
                        Addr = m_Router.GetLocalAddress(CType(AddrTypeVal, NetPortTypes))
                        Port = m_Router.GetLocalPort(CType(AddrTypeVal, NetPortTypes))
                        RtrPort = m_Router.GetDefaultRouterPort(CType(AddrTypeVal, NetPortTypes))

                        If Addr.Length > 0 And Port > 0 And RtrPort > 0 Then
                            NewLine = New DataGridViewRow
                            NewLine.Tag = AddrTypeVal
                            NewLine.CreateCells(dgStandard)
                            NewLine.Cells(colStndCheck.Index).Value = False
                            NewLine.Cells(colStndDesc.Index).Value = AddrDesc
                            NewLine.Cells(colStndAddr.Index).Value = Addr
                            NewLine.Cells(colStndPort.Index).Value = Port
                            NewLine.Cells(colStndRouterPort.Index).Value = RtrPort
                            ' Only the editable router port cell gets the highlight colors, so a
                            ' selected row shows which value can be changed.
                            NewLine.Cells(colStndRouterPort.Index).Style.SelectionBackColor = SystemColors.Highlight
                            NewLine.Cells(colStndRouterPort.Index).Style.SelectionForeColor = SystemColors.HighlightText


                            dgStandard.Rows.Add(NewLine)
                        End If
                    End If
                Next
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetupToolTips() As Boolean
        Try
            Dim ToolStr As String

            ' Thirty seconds, so the longer multi-line tips stay up long enough to read.
            ToolTip1.AutoPopDelay = 30000

            ToolStr = "When checked, existing routes will be removed on applicable devices before creating new routes."
            ToolTip1.SetToolTip(chkClearRoutes, ToolStr)

            ToolStr = "When checked, routes will only be configured on the current device and other devices will remain unchanged."
            ToolTip1.SetToolTip(chkCurrentOnly, ToolStr)

            ToolStr = "When checked, only one-way routes from this device will be created." & vbNewLine & _
                      "Reverse routes back to this device will be omitted."
            ToolTip1.SetToolTip(chkOneWay, ToolStr)

            ToolStr = "When checked, this option will cause routes to be created between all selected devices." & vbNewLine & _
                      "When not checked, routes will only be created between the current device and the" & vbNewLine & _
                      "selected devices, and not between the selected devices themselves."
            ToolTip1.SetToolTip(chkMesh, ToolStr)

            ToolStr = "When checked, if a selected device has different values for the standard addresses, " & vbNewLine & _
                      "such as the audio and control addresses, those values will be used instead of the" & vbNewLine & _
                      "values from the current device."
            ToolTip1.SetToolTip(chkUseLocal, ToolStr)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Movement Functions"

    ''' <summary>
    ''' Generic fallback used by the Verify functions' Finally blocks when they fail without having
    ''' shown a specific message, which in practice is the exception path.
    ''' </summary>
    Private Sub ShowWizardError()
        Try
            MsgBox("Errors occurred and the configuration wizard cannot continue.", MsgBoxStyle.Exclamation, "Wizard Error")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function VerifyAndContinue() As Boolean
        Try
            Dim Result As Boolean = False

            ' Configure has no verification; reaching it means the run has already started, so
            ' Next is refused.
            Select Case m_Step
                Case WizardSteps.StandardAddr
                    Result = VerifyStandard()
                Case WizardSteps.ManualAddr
                    Result = VerifyManual()
                Case WizardSteps.Routers
                    Result = VerifyRouters()
                Case WizardSteps.Options
                    Result = VerifyOptions()
                Case WizardSteps.Configure
                    Result = False
            End Select

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the manual list from the grid. Both ports of each row must be unique against the
    ''' standard ports and every earlier manual port. Example: a standard item using 5000 and 6000
    ''' makes a manual row with port 5000 a duplicate. The first problem stops the loop, empties the
    ''' list and moves to the bad cell. At least one standard or manual address must exist overall.
    ''' </summary>
    Private Function VerifyManual() As Boolean
        Dim Result As Boolean
        Dim ErrStr As String = ""
        Dim TempVal As Integer

        Try
            Result = True

            Dim CurrRow As DataGridViewRow
            Dim NewAddress As AddressItem
            Dim PortList As List(Of Integer) = m_Settings.GetStandardPorts()

            ' The list is cleared rather than appended to, so moving Back and Next again reflects
            ' the grid exactly.
            If m_Settings.ManualAddresses Is Nothing Then
                m_Settings.ManualAddresses = New List(Of AddressItem)
            Else
                m_Settings.ManualAddresses.Clear()
            End If

            For Each CurrRow In dgManual.Rows
                NewAddress = New AddressItem
                NewAddress.AddrType = 0
                ' Addresses are not re-validated here; they come from the edit dialog.
                NewAddress.MultiAddr = CStr(CurrRow.Cells(colManualAddr.Index).Value)

                If Result = True Then
                    TempVal = CInt(Trim(CStr(CurrRow.Cells(colManualPort.Index).Value)))
                    If PortList.Contains(TempVal) = True Then
                        Result = False
                        ErrStr = "Unique ports are required for all addresses."
                        MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Duplicate Ports")
                        dgManual.CurrentCell = CurrRow.Cells(colManualPort.Index)
                    Else
                        PortList.Add(TempVal)
                        NewAddress.MultiPort = TempVal
                    End If
                End If

                If Result = True Then
                    TempVal = CInt(Trim(CStr(CurrRow.Cells(colManualRouterPort.Index).Value)))
                    If PortList.Contains(TempVal) = True Then
                        Result = False
                        ErrStr = "Unique ports are required for all addresses."
                        MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Duplicate Ports")
                        dgManual.CurrentCell = CurrRow.Cells(colManualRouterPort.Index)
                    Else
                        PortList.Add(TempVal)
                        NewAddress.RouterPort = TempVal
                    End If
                End If

                If Result = True Then
                    m_Settings.ManualAddresses.Add(NewAddress)
                Else
                    m_Settings.ManualAddresses.Clear()
                    Exit For
                End If
            Next

            ' This is the first point where both address steps are known, so the requirement for
            ' at least one address is enforced here and not on the standard step.
            If Result = True AndAlso Not m_Settings.HasStandardItems() AndAlso Not m_Settings.HasManualItems() Then
                Result = False
                ErrStr = "Addresses must be entered manually or selected from the standard list on the previous screen before routes can be configured."
                MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Addresses Required")
            End If

            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' A specific message has already been shown when ErrStr is set. The generic error
            ' appears only for failures without one.
            If Not Result And ErrStr.Length = 0 Then
                ShowWizardError()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Validates the TTL and copies the options into m_Settings. The checks run in order: blank,
    ''' non-digit, then range, so CInt only sees digit strings. Example: "064" passes and is
    ''' rewritten as "64". CurrentOnly forces local settings on and mesh off, and OneWay forces mesh
    ''' off, whatever the hidden checkboxes say.
    ''' </summary>
    Private Function VerifyOptions() As Boolean
        Dim Result As Boolean
        Dim TempVal As String
        Dim ErrStr As String = ""
        Dim CtlFocus As Control = Nothing

        Try
            Result = True

            TempVal = Trim(txtTTL.Text)
            If Len(TempVal) = 0 Then
                ErrStr = "A valid Time To Live is required."
                CtlFocus = txtTTL
            ElseIf AllDigits(TempVal) = False Then
                ErrStr = "The Time To Live that was entered is invalid."
                CtlFocus = txtTTL
            ElseIf CInt(TempVal) < 1 Or CInt(TempVal) > 255 Then
                ErrStr = "The Time To Live must be between 1 and 255."
                CtlFocus = txtTTL
            Else
                txtTTL.Text = CStr(CInt(TempVal))
            End If

            If ErrStr.Length > 0 Then
                Result = False
                MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Invalid Data")
                If CtlFocus IsNot Nothing AndAlso CtlFocus.Enabled = True Then
                    CtlFocus.Focus()
                End If
            Else
                m_Settings.TTL = CInt(txtTTL.Text)
                m_Settings.ClearRoutes = chkClearRoutes.Checked
                m_Settings.CurrentOnly = chkCurrentOnly.Checked
                m_Settings.OneWayOnly = chkOneWay.Checked

                If m_Settings.CurrentOnly = True Then
                    m_Settings.UseLocal = True
                Else
                    m_Settings.UseLocal = chkUseLocal.Checked
                End If

                If m_Settings.CurrentOnly = True Or m_Settings.OneWayOnly = True Then
                    m_Settings.MeshRoutes = False
                Else
                    m_Settings.MeshRoutes = chkMesh.Checked
                End If
            End If

            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not Result And ErrStr.Length = 0 Then
                ShowWizardError()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the device list with the current device first, marked IsCurrent, using its local
    ''' network IP and its stored name or, if the name is empty, its MAC. The checked list devices
    ''' follow. At least one other device is required. When more destinations are selected than the
    ''' device's positive limit, the user must confirm with Yes to continue.
    ''' </summary>
    Private Function VerifyRouters() As Boolean
        Dim Result As Boolean
        Dim ErrStr As String = ""
        Dim NewRouter As DeviceItem
        Dim DeviceName As String = ""
        Dim TempVal As Integer

        Try
            Result = True

            If m_Settings.RouterItems Is Nothing Then
                m_Settings.RouterItems = New List(Of DeviceItem)
            Else
                m_Settings.RouterItems.Clear()
            End If

            If Result = True Then
                ' Without the device's local network settings there is no IP to use for it, so the
                ' step stops with a message.
                If m_Router.LocalNetwork Is Nothing Then
                    Result = False
                    ErrStr = "Required settings for the current device could not be obtained."
                    MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Data Error")
                Else
                    DeviceName = dbAccess.Boxes_GetName(m_Router.MacNum)

                    NewRouter = New DeviceItem
                    NewRouter.IsCurrent = True
                    NewRouter.MacNum = m_Router.MacNum
                    NewRouter.IPAddr = m_Router.LocalNetwork.EditIP
                    If DeviceName.Length = 0 Then
                        NewRouter.Description = m_Router.MacNum
                    Else
                        NewRouter.Description = DeviceName
                    End If

                    m_Settings.RouterItems.Add(NewRouter)
                End If
            End If

            If Result = True Then
                For Each CurrItem As ListViewItem In lvRouters.Items
                    If CurrItem.Checked = True Then
                        NewRouter = New DeviceItem
                        NewRouter.IsCurrent = False
                        NewRouter.MacNum = CurrItem.Name
                        NewRouter.IPAddr = CurrItem.SubItems(colRouterAddr.Index).Text
                        NewRouter.Description = CurrItem.SubItems(colRouterDevice.Index).Text

                        m_Settings.RouterItems.Add(NewRouter)
                    End If
                Next

                ' A count of 1 or less means only the current device is present.
                If m_Settings.RouterItems.Count <= 1 Then
                    Result = False
                    ErrStr = "Additional devices are required before routes can be configured."
                    MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Devices Required")
                ElseIf m_Router.MaxUnicastRoutes > 0 Then
                    ' Destinations exclude the current device. Example: a limit of 4 with 5
                    ' devices checked prompts the user.
                    TempVal = m_Settings.RouterItems.Count - 1
                    If TempVal > m_Router.MaxUnicastRoutes Then
                        ErrStr = "This device only supports a maximum of {0} unique unicast destinations, but {1} have been selected.  Some routes might not function properly.  Do you want to continue?"
                        ErrStr = String.Format(ErrStr, m_Router.MaxUnicastRoutes, TempVal)
                        If MsgBox(ErrStr, MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Max Destinations Exceeded") <> MsgBoxResult.Yes Then
                            Result = False
                        End If
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not Result And ErrStr.Length = 0 Then
                ShowWizardError()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns the checked standard rows into AddressItems. Each needs a valid multicast address and
    ''' valid ports, and every multicast and router port must be unique across the checked rows,
    ''' because both kinds share one list. Example: row 1 uses 5000 and 6000, so row 2 with
    ''' multicast port 6000 is rejected. The first problem stops the loop, empties the list and
    ''' moves to the cell. Selecting no rows is allowed here.
    ''' </summary>
    Private Function VerifyStandard() As Boolean
        Dim Result As Boolean
        Dim Check As String
        Dim TempVal As Integer
        Dim ErrStr As String = ""

        Try
            Result = True

            Dim CurrRow As DataGridViewRow
            Dim NewAddress As AddressItem
            Dim PortList As New List(Of Integer)

            If m_Settings.StandardAddresses Is Nothing Then
                m_Settings.StandardAddresses = New List(Of AddressItem)
            Else
                m_Settings.StandardAddresses.Clear()
            End If

            For Each CurrRow In dgStandard.Rows
                ' Unchecked cells hold False from setup, so the comparison is always made against
                ' a Boolean value.
                If CurrRow.Cells(colStndCheck.Index).Value = True Then
                    NewAddress = New AddressItem
                    ' The port type comes from the row Tag, which GetMultiAddrPort later uses to
                    ' look up each device's own address and port.
                    NewAddress.AddrType = CType(CInt(CurrRow.Tag), NetPortTypes)

                    If Result = True Then
                        Check = CStr(CurrRow.Cells(colStndAddr.Index).Value)
                        If ValidMulticast(Check, True) = True Then
                            NewAddress.MultiAddr = Check
                        Else
                            Result = False
                            ErrStr = "Some of the selected multicast addresses are invalid."
                            MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Invalid Addresses")
                            dgStandard.CurrentCell = CurrRow.Cells(colStndAddr.Index)
                        End If
                    End If

                    If Result = True Then
                        Check = Trim(CStr(CurrRow.Cells(colStndPort.Index).Value))
                        If ValidPort(Check, True) = False Then
                            Result = False
                            ErrStr = "Some of the selected multicast ports are invalid."
                            MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Invalid Ports")
                            dgStandard.CurrentCell = CurrRow.Cells(colStndPort.Index)
                        Else
                            TempVal = CInt(Check)
                            If PortList.Contains(TempVal) = True Then
                                Result = False
                                ErrStr = "Unique ports are required for all selected addresses."
                                MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Duplicate Ports")
                                dgStandard.CurrentCell = CurrRow.Cells(colStndPort.Index)
                            Else
                                PortList.Add(TempVal)
                                NewAddress.MultiPort = TempVal
                            End If
                        End If
                    End If

                    If Result = True Then
                        Check = Trim(CStr(CurrRow.Cells(colStndRouterPort.Index).Value))
                        If ValidPort(Check, True) = False Then
                            Result = False
                            ErrStr = "Some of the selected router ports are invalid."
                            MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Invalid Ports")
                            dgStandard.CurrentCell = CurrRow.Cells(colStndRouterPort.Index)
                        Else
                            TempVal = CInt(Check)
                            If PortList.Contains(TempVal) = True Then
                                Result = False
                                ErrStr = "Unique ports are required for all selected addresses."
                                MsgBox(ErrStr, MsgBoxStyle.Exclamation, "Duplicate Ports")
                                dgStandard.CurrentCell = CurrRow.Cells(colStndRouterPort.Index)
                            Else
                                PortList.Add(TempVal)
                                NewAddress.RouterPort = TempVal
                            End If
                        End If
                    End If

                    If Result = True Then
                        m_Settings.StandardAddresses.Add(NewAddress)
                    Else
                        m_Settings.StandardAddresses.Clear()
                        Exit For
                    End If
                End If
            Next

            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not Result And ErrStr.Length = 0 Then
                ShowWizardError()
            End If
        End Try
    End Function

#End Region

End Class
