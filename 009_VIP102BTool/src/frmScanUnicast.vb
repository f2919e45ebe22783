Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceInfo

Friend Class frmScanUnicast

    ' Private Constants
    Private Const MIN_PORT_WIDTH As Integer = 80

    ' Private Members
    Private m_IgnoreClicks As Boolean
    Private m_InfoChanged As Boolean
    Private m_AnyPrimary As Boolean
    Private m_AnyRouter As Boolean
    Private m_AnySecondary As Boolean

    ' Private Scale Members
    Private m_Scaler As New GuiScaler()

    ' Private ReadOnly Members
    Private ReadOnly DISABLED_FORECOLOR As System.Drawing.Color = System.Drawing.Color.DimGray
    Private ReadOnly DISABLED_BACKCOLOR As System.Drawing.Color = System.Drawing.Color.Gainsboro

    'Overridden so we can change the Current Scale Factor
    Protected Overloads Overrides Sub ScaleControl(ByVal factor As SizeF, _
                                                   ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)

            ' The recorded factor is what ScaleWidthByCurrent uses later.
            m_Scaler.AdjustCurrentFactor(factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The load runs with clicks ignored, so filling the grid and checkboxes doesn't count as an
    ''' edit or push states into rows.
    ''' </summary>
    Private Sub frmScanUnicast_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            m_IgnoreClicks = True

            Me.Icon = My.Resources.Network

            SetToolTips()
            InitializeColumns()
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean

        Try
            ' When the user declines in VerifySave, MsgShown is True. The dialog then stays open
            ' with no further message.
            If SaveData(MsgShown) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            ElseIf MsgShown = False Then
                ' A failure but the message was not already shown, so show a message
                MsgBox("The settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub AllCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllPrimary.CheckedChanged, chkAllRouter.CheckedChanged, chkAllSecondary.CheckedChanged
        Dim ColIndex As Integer
        Dim State As CheckState
        Dim chk As CheckBox
        Dim row As DataGridViewRow

        Try
            If m_IgnoreClicks = False Then
                If TypeOf (sender) Is CheckBox Then
                    chk = sender
                    If chk.Tag Is Nothing = False Then
                        ' The Tag is set in InitializeColumns. Until then it is Nothing and the
                        ' click does nothing.
                        ColIndex = CInt(chk.Tag) 'index is stored in Tag
                        State = chk.CheckState
                        ' This writes a plain Checked or Unchecked into every row and overwrites
                        ' Indeterminate cells. On save those rows take the uniform path, which
                        ' clears their range flags.
                        For Each row In dg1.Rows
                            If CInt(row.Cells(ColIndex).Value) <> State Then
                                row.Cells(ColIndex).Value = State
                                m_InfoChanged = True
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub MainCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrimary.CheckedChanged, chkRouter.CheckedChanged, chkSecondary.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                SetPortStates()
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellContentClick, dg1.CellContentDoubleClick
        Dim cell As DataGridViewCell
        Try
            If (e.RowIndex >= 0 And e.ColumnIndex >= 0) Then 'Not a header row
                If e.ColumnIndex = colPrimary.Index Or e.ColumnIndex = colRouter.Index Or e.ColumnIndex = colSecond.Index Then 'One of our columns
                    cell = dg1.Rows(e.RowIndex).Cells(e.ColumnIndex)
                    If TypeOf (cell) Is DataGridViewCheckBoxCell Then
                        'Allow toggle to Unchecked
                        If DirectCast(cell.EditedFormattedValue, CheckState) = CheckState.Indeterminate Then
                            ' A click that would leave the cell Indeterminate is turned into
                            ' Unchecked. Indeterminate therefore only comes from loaded range data
                            ' and can't be chosen again once it is cleared.
                            cell.Value = CheckState.Unchecked
                            dg1.RefreshEdit()
                            ' Marking the cell dirty makes dg1_CurrentCellDirtyStateChanged commit
                            ' the value and set m_InfoChanged.
                            dg1.NotifyCurrentCellDirty(True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If m_IgnoreClicks = False Then
                If dg1.IsCurrentCellDirty Then
                    'The commit tells our grid to update the checkstate immediately when the mouse is clicked
                    'or the spacebar is pressed instead of waiting until they focus leaves the cell.
                    'This mimics the "tri-state" checkboxes the user is used to seeing in Windows.
                    dg1.CommitEdit(DataGridViewDataErrorContexts.Commit)

                    m_InfoChanged = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dg1.KeyDown
        Try
            If e.Control AndAlso (e.KeyCode = Keys.D0 Or e.KeyCode = Keys.NumPad0) Then
                'Disable Select All
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Dim row1, row2 As DataGridViewRow
        Dim Index As Integer
        Dim SortSeq, Subnet1, Subnet2 As String
        Dim CIDR1, CIDR2 As Integer
        Dim ColumnIndex As Integer

        Try
            'Called by the system for sorting
            row1 = dg1.Rows(e.RowIndex1)
            row2 = dg1.Rows(e.RowIndex2)
            ColumnIndex = e.Column.Index

            ' Subnet sort order is SeqNum, then CIDR, then the trimmed Description. The displayed
            ' address text is never compared.
            If ColumnIndex = colSubnet.Index Then
                'Sort Subnet within same Sequence Number
                Subnet1 = CStr(row1.Cells(colSubnet.Index).Tag) 'SeqNum in tag
                Subnet2 = CStr(row2.Cells(colSubnet.Index).Tag)
                ' The SeqNum values are compared as strings through String.Compare.
                Index = String.Compare(Subnet1, Subnet2)
                If Index = 0 Then
                    'They matched so try the CIDR (Stored in the "cell.value" for colCIDR.Index)
                    CIDR1 = CInt(row1.Cells(colCIDR.Index).Value)
                    CIDR2 = CInt(row2.Cells(colCIDR.Index).Value)
                    Index = CIDR1.CompareTo(CIDR2)
                    If Index = 0 Then
                        'Try the Description
                        SortSeq = Trim$(CStr(row1.Cells(colDesc.Index).Tag)) 'Description in Tag
                        Subnet2 = Trim$(CStr(row2.Cells(colDesc.Index).Tag)) 'Reusing Subnet2
                        Index = String.Compare(SortSeq, Subnet2)
                    End If
                End If

                e.SortResult = Index
                ' Any other column, or an exception, leaves Handled False, and the grid compares
                ' the cell values itself.
                e.Handled = True
            ElseIf ColumnIndex = colDesc.Index Then
                'Sort by Description
                SortSeq = Trim$(CStr(row1.Cells(colDesc.Index).Tag)) 'Description in tag
                Subnet2 = Trim$(CStr(row2.Cells(colDesc.Index).Tag)) 'Reusing Subnet2
                Index = String.Compare(SortSeq, Subnet2)

                If Index = 0 Then
                    'Try the Subnet next
                    Subnet1 = CStr(row1.Cells(colSubnet.Index).Tag) 'SeqNum in tag
                    Subnet2 = CStr(row2.Cells(colSubnet.Index).Tag)
                    Index = String.Compare(Subnet1, Subnet2)
                    If Index = 0 Then
                        'They matched so try the CIDR (Stored in the "cell.value" for colCIDR.Index)
                        CIDR1 = CInt(row1.Cells(colCIDR.Index).Value)
                        CIDR2 = CInt(row2.Cells(colCIDR.Index).Value)
                        Index = CIDR1.CompareTo(CIDR2)
                    End If
                End If

                e.SortResult = Index
                e.Handled = True
            Else
                'Let the grid do it - don't set Handled=True
            End If
        Catch ex As Exception
            'Let the grid do it - don't set Handled=True
        End Try
    End Sub

    Private Function BoolToCheckState(value As Boolean) As CheckState
        If value Then
            BoolToCheckState = CheckState.Checked
        Else
            BoolToCheckState = CheckState.Unchecked
        End If
    End Function

    Private Function CheckStateToBool(State As CheckState) As Boolean
        ' Indeterminate maps to False, so callers must filter it out first when it has to be kept.
        If State = CheckState.Checked Then
            CheckStateToBool = True
        Else
            CheckStateToBool = False
        End If
    End Function

    Private Sub InitializeColumns()
        Dim MinColumnWidth As Integer

        Try
            ' The designer's MinimumWidth uses the unscaled constant. This applies the current
            ' scale factor instead.
            MinColumnWidth = m_Scaler.ScaleWidthByCurrent(MIN_PORT_WIDTH) 'Use this value to allow extra room for scaling

            'Primary Column
            With colPrimary
                .ThreeState = True
                ' These values make every cell Value a CheckState. The CInt comparisons in
                ' AllCheck_CheckedChanged and SaveData depend on that.
                .TrueValue = CheckState.Checked
                .FalseValue = CheckState.Unchecked
                .IndeterminateValue = CheckState.Indeterminate
                .ValueType = GetType(CheckState)
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .MinimumWidth = MinColumnWidth
            End With

            'Associate All Primary checkbox to this column
            chkAllPrimary.Tag = colPrimary.Index

            'Router Column
            With colRouter
                .ThreeState = True
                .TrueValue = CheckState.Checked
                .FalseValue = CheckState.Unchecked
                .IndeterminateValue = CheckState.Indeterminate
                .ValueType = GetType(CheckState)
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .MinimumWidth = MinColumnWidth
            End With

            'Associate All Routers checkbox to this column
            chkAllRouter.Tag = colRouter.Index

            'Secondary Column
            With colSecond
                .ThreeState = True
                .TrueValue = CheckState.Checked
                .FalseValue = CheckState.Unchecked
                .IndeterminateValue = CheckState.Indeterminate
                .ValueType = GetType(CheckState)
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .MinimumWidth = MinColumnWidth
            End With

            'Associate All Secondary checkbox to this column
            chkAllSecondary.Tag = colSecond.Index
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function LoadData() As Boolean
        ' This Function will open the database and load the Subnets

        Dim IsEnabled As Boolean
        Dim PrimaryActive As Boolean
        Dim RouterActive As Boolean
        Dim SecondaryActive As Boolean
        Dim SortOrder As SubnetSortTypes
        Dim IsOK As Boolean

        ' Used to load subnets
        Dim SubnetList As List(Of dbSubnet)
        Dim RangeList As List(Of dbIPRange)
        Dim RangeListDict As Dictionary(Of Integer, List(Of dbIPRange))

        'Returns True if success, False if not

        SubnetList = Nothing
        RangeList = Nothing
        RangeListDict = Nothing

        Try
            Const OK As Boolean = True
            Const NOT_OK As Boolean = False
            IsOK = OK
            ' Keep the caller's value, because Load has already set m_IgnoreClicks. Restoring it
            ' at the end stops LoadData from turning the click handlers back on too early.
            IsEnabled = m_IgnoreClicks
            m_IgnoreClicks = True

            m_AnyPrimary = False
            m_AnyRouter = False
            m_AnySecondary = False
            PrimaryActive = True
            RouterActive = True
            SecondaryActive = True

            dg1.SuspendLayout()
            dg1.Rows.Clear()

            'Fill data in Array
            SortOrder = Val(GetStringFromReg(REG_KEY_SUBNET_SORT, CStr(SubnetSortTypes.None)))
            'We only need general info at this time
            If dbAccess.Subnets_GetAll(SubnetList, False, SortOrder) = False Then
                IsOK = NOT_OK
                ' Exit Function returns the function value, which is still False, and skips Return
                ' IsOK. The Finally block below still runs.
                Exit Function
            End If

            If dbAccess.IPRanges_GetAllForOverride(RangeListDict) = False Then
                IsOK = NOT_OK
                Exit Function
            End If

            'Reusable HashSets
            Dim PrimaryStates As New HashSet(Of Boolean)()
            Dim RouterStates As New HashSet(Of Boolean)()
            Dim SecondaryStates As New HashSet(Of Boolean)()

            ' A failing subnet marks the load as not OK, but the remaining subnets are still
            ' loaded.
            For Each Subnet In SubnetList
                Try
                    'Reset
                    RangeList = Nothing

                    Dim SubnetID As Integer = Subnet.SubnetID

                    'Store just split states 
                    Dim PrimarySplit As CheckState = BoolToCheckState(Subnet.ScanPrimary)
                    Dim RouterSplit As CheckState = BoolToCheckState(Subnet.ScanRouter)
                    Dim SecondarySplit As CheckState = BoolToCheckState(Subnet.ScanSecondary)

                    'Check for port ranges
                    If Subnet.UseRangePorts AndAlso RangeListDict IsNot Nothing AndAlso RangeListDict.TryGetValue(SubnetID, RangeList) AndAlso RangeList IsNot Nothing Then
                        ' Get the IPRange states
                        Dim PrimarySplitFound As Boolean = False
                        Dim RouterSplitFound As Boolean = False
                        Dim SecondarySplitFound As Boolean = False

                        PrimaryStates.Clear()
                        RouterStates.Clear()
                        SecondaryStates.Clear()

                        ' Each range adds its flag to that port's set, but only while the subnet's
                        ' own flag is on. A subnet flag that is off ends that port's search at
                        ' once and leaves its set empty, which gives Unchecked. For example,
                        ' ScanPrimary True with ranges True, False, True makes the set {True,
                        ' False} after the second range, so Primary shows Indeterminate. Ranges
                        ' True, True give {True}, so Primary shows Checked.
                        For Each RangeItem In RangeList
                            'Once we know all three are mixed, there is no need to keep checking
                            'PrimaryStates only gets populated if base Subnet address is ON
                            'RouterStates only gets populated if base Subnet address is ON
                            'SecondaryStates only gets populated if base Subnet address is ON
                            If (Not PrimarySplitFound) Then
                                If Not Subnet.ScanPrimary Then
                                    PrimarySplitFound = True
                                ElseIf Not PrimaryStates.Contains(RangeItem.ScanPrimary) Then
                                    PrimaryStates.Add(RangeItem.ScanPrimary)
                                    If PrimaryStates.Count > 1 Then
                                        'Found a mix of true & false
                                        PrimarySplitFound = True
                                    End If
                                End If
                            End If

                            If (Not RouterSplitFound) Then
                                If Not Subnet.ScanRouter Then
                                    RouterSplitFound = True
                                ElseIf Not RouterStates.Contains(RangeItem.ScanRouter) Then
                                    RouterStates.Add(RangeItem.ScanRouter)
                                    If RouterStates.Count > 1 Then
                                        'Found a mix of true & false
                                        RouterSplitFound = True
                                    End If
                                End If
                            End If

                            If (Not SecondarySplitFound) Then
                                If Not Subnet.ScanSecondary Then
                                    SecondarySplitFound = True
                                ElseIf Not SecondaryStates.Contains(RangeItem.ScanSecondary) Then
                                    SecondaryStates.Add(RangeItem.ScanSecondary)
                                    If SecondaryStates.Count > 1 Then
                                        'Found a mix of true & false
                                        SecondarySplitFound = True
                                    End If
                                End If
                            End If

                            ' Stop early only when all three ports are settled. A port that is
                            ' still collecting needs every range it has not seen yet.
                            If PrimarySplitFound And RouterSplitFound And SecondarySplitFound Then
                                Exit For
                            End If
                        Next

                        'Update states
                        If PrimaryStates.Count > 1 Then
                            'Mix of true/false found 
                            PrimarySplit = CheckState.Indeterminate
                        ElseIf PrimaryStates.Contains(True) Then
                            ' An empty set gives Unchecked. That happens when the subnet flag is
                            ' off, and also when the subnet flag is on but RangeList holds no
                            ' items.
                            PrimarySplit = CheckState.Checked
                        Else
                            PrimarySplit = CheckState.Unchecked
                        End If

                        If RouterStates.Count > 1 Then
                            'Mix of true/false found 
                            RouterSplit = CheckState.Indeterminate
                        ElseIf RouterStates.Contains(True) Then
                            RouterSplit = CheckState.Checked
                        Else
                            RouterSplit = CheckState.Unchecked
                        End If

                        If SecondaryStates.Count > 1 Then
                            'Mix of true/false found 
                            SecondarySplit = CheckState.Indeterminate
                        ElseIf SecondaryStates.Contains(True) Then
                            SecondarySplit = CheckState.Checked
                        Else
                            SecondarySplit = CheckState.Unchecked
                        End If
                    End If

                    'Add Row
                    Dim row As New DataGridViewRow
                    row.CreateCells(dg1)
                    ' Row.Tag holds the SubnetID that SaveData writes back.
                    row.Tag = CInt(SubnetID)
                    row.Cells(colDesc.Index).Value = Subnet.NameString
                    ' The grid shows NameString, but the Description kept in the Tag is what
                    ' sorting uses.
                    row.Cells(colDesc.Index).Tag = Subnet.Description
                    row.Cells(colSubnet.Index).Value = Subnet.Subnet
                    ' The SeqNum is kept here, and the hidden CIDR column below is the second sort
                    ' key.
                    row.Cells(colSubnet.Index).Tag = Subnet.SeqNum
                    row.Cells(colPrimary.Index).Value = PrimarySplit
                    row.Cells(colRouter.Index).Value = RouterSplit
                    row.Cells(colSecond.Index).Value = SecondarySplit
                    row.Cells(colCIDR.Index).Value = Subnet.CIDR

                    'Override color if the subnet is not active
                    If Not Subnet.Active Then
                        ' The selection colours match the normal ones, so an inactive row looks
                        ' the same when selected. Inactive rows can still be edited and saved.
                        row.DefaultCellStyle.ForeColor = DISABLED_FORECOLOR
                        row.DefaultCellStyle.BackColor = DISABLED_BACKCOLOR
                        row.DefaultCellStyle.SelectionForeColor = DISABLED_FORECOLOR
                        row.DefaultCellStyle.SelectionBackColor = DISABLED_BACKCOLOR
                    End If

                    dg1.Rows.Add(row)

                    'Check for Disabled Columns
                    If PrimarySplit <> CheckState.Checked Then
                        PrimaryActive = False
                    End If

                    If RouterSplit <> CheckState.Checked Then
                        RouterActive = False
                    End If

                    If SecondarySplit <> CheckState.Checked Then
                        SecondaryActive = False
                    End If

                    'Check for Enabled Columns
                    If (PrimarySplit = CheckState.Checked) Or (PrimarySplit = CheckState.Indeterminate) Then
                        ' A port counts as used if any row has it Checked or Indeterminate.
                        ' VerifySave relies on this.
                        m_AnyPrimary = True
                    End If

                    If (RouterSplit = CheckState.Checked) Or (RouterSplit = CheckState.Indeterminate) Then
                        m_AnyRouter = True
                    End If

                    If (SecondarySplit = CheckState.Checked) Or (SecondarySplit = CheckState.Indeterminate) Then
                        m_AnySecondary = True
                    End If
                Catch ex As Exception
                    IsOK = NOT_OK
                    Trace.WriteLine(ex.ToString)
                End Try
            Next
        Catch ex As Exception
            IsOK = False
            Trace.WriteLine(ex.ToString)
        Finally
            SortGrid()

            dg1.ResumeLayout()

            'Setup ports for scanning
            chkPrimary.Checked = True
            chkRouter.Checked = m_AnyRouter
            chkSecondary.Checked = m_AnySecondary

            ' An All checkbox starts Checked only when every row in its column is Checked. Setting
            ' it here leaves the rows unchanged because clicks are still ignored.
            If dg1.Rows.Count > 0 Then
                'Set Status of the All Checkboxes for Disabled Subnets
                chkAllPrimary.Checked = PrimaryActive
                chkAllRouter.Checked = RouterActive
                chkAllSecondary.Checked = SecondaryActive
            Else
                chkAllPrimary.Checked = False
                chkAllRouter.Checked = False
                chkAllSecondary.Checked = False
            End If

            'This also sets the Column visibility
            SetPortStates()

            'All Checkboxes are visible and follow visibility of column behind them
            m_InfoChanged = False
            ' Changes made during the load are not user edits, so they must not count toward
            ' m_InfoChanged.
            m_IgnoreClicks = IsEnabled
        End Try

        Return IsOK
    End Function

    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' This Function will save the Subnets
        Dim IsOK As Boolean
        Dim Result As Boolean
        Dim SubnetID As Integer
        Dim EntireSubnet As Boolean
        Dim PrimaryEnabled As Boolean
        Dim RouterEnabled As Boolean
        Dim SecondaryEnabled As Boolean
        Dim PrimaryState As CheckState
        Dim RouterState As CheckState
        Dim SecondaryState As CheckState
        Dim EnableState As CheckState
        Dim PortType As SetupPortTypes
        Dim Ports() As Integer
        Dim Primary As Boolean
        Dim Router As Boolean
        Dim Secondary As Boolean
        Dim keyField As String = ""

        'Returns True if success, False if not
        Try
            SaveData = False
            IsOK = True

            ' Any return before the prompt leaves MsgShown False, so cmdOK_Click shows the generic
            ' error.
            MsgShown = False

            'See if there is anything to save
            If m_InfoChanged = False Then
                'Success since nothing to save
                SaveData = True
                ' With no edits nothing touches the database, and OK still closes the dialog.
                Exit Function
            End If

            ' This should never happen but it will verify that we want to
            ' remove Range Scan Flags if they have been cleared on a Subnet that had them
            If VerifySave(MsgShown) = False Then
                'User doesn't want to save or there was an issue/message already shown
                Exit Function
            End If

            Me.Cursor = Cursors.WaitCursor

            'Get the Ports
            Primary = chkPrimary.Checked
            Router = chkRouter.Checked
            Secondary = chkSecondary.Checked

            'Get list of Port types
            Ports = System.Enum.GetValues(GetType(SetupPortTypes))

            'Start the transaction since saving multiple records
            If dbAccess.Transaction_Begin(keyField) = False Then
                ' If the transaction can't start, nothing has been written. The Finally block
                ' still restores the cursor.
                IsOK = False
                Exit Function
            End If

            'Save each row
            For Each row As DataGridViewRow In dg1.Rows

                SubnetID = CInt(row.Tag)

                'Get Current State
                PrimaryState = CheckState.Unchecked
                RouterState = CheckState.Unchecked
                SecondaryState = CheckState.Unchecked
                ' When a port checkbox is off, every row saves that port as Unchecked, whatever
                ' its cell shows. VerifySave warns about this before the transaction starts.
                If Primary Then PrimaryState = CInt(row.Cells(colPrimary.Index).Value)
                If Router Then RouterState = CInt(row.Cells(colRouter.Index).Value)
                If Secondary Then SecondaryState = CInt(row.Cells(colSecond.Index).Value)

                ' A row with any Indeterminate port writes only its Checked or Unchecked ports to
                ' the subnet. The Indeterminate ports are skipped, so their per-range flags stay
                ' as they are.
                If PrimaryState = CheckState.Indeterminate Or RouterState = CheckState.Indeterminate Or SecondaryState = CheckState.Indeterminate Then
                    'The subnet has IPs with different parameters.
                    'Save on the subnet only those settings that are consistent,
                    '   and leave the other settings unmodified.

                    For Each PortType In Ports
                        If IsOK = False Then
                            Exit For
                        End If

                        Select Case PortType
                            Case SetupPortTypes.Primary
                                EnableState = PrimaryState
                            Case SetupPortTypes.Secondary
                                EnableState = SecondaryState
                            Case SetupPortTypes.Router
                                EnableState = RouterState
                            Case Else
                                ' Port types other than these three count as Indeterminate, so
                                ' they are never written.
                                EnableState = CheckState.Indeterminate
                        End Select

                        If EnableState <> CheckState.Indeterminate Then
                            'Get Entire Subnet flag
                            EntireSubnet = CheckStateToBool(EnableState)

                            'Update Subnets database
                            If dbAccess.Subnets_UpdateScanPort(SubnetID, PortType, EntireSubnet, True) = False Then
                                IsOK = False
                                Exit For
                            End If
                        End If
                    Next
                Else 'This subnet has all IPs with the same parameters scan
                    'Get Entire Subnet flag as a Boolean

                    PrimaryEnabled = CheckStateToBool(PrimaryState)
                    RouterEnabled = CheckStateToBool(RouterState)
                    SecondaryEnabled = CheckStateToBool(SecondaryState)

                    'Update all Subnet scan flags for this subnet param
                    If IsOK Then
                        ' The arguments go in the order Primary, Secondary, Router, not the order
                        ' of the local variables above.
                        If dbAccess.Subnets_UpdateScanPorts(SubnetID, PrimaryEnabled, SecondaryEnabled, RouterEnabled, False) = False Then
                            IsOK = False
                        End If
                    End If

                    'Need to clear the state of the IPRanges if they exist
                    If IsOK Then
                        ' A uniform row replaces its range flags with the subnet flags. Any row
                        ' the user made uniform, by clicking or with an All checkbox, loses its
                        ' per-range settings.
                        If dbAccess.IPRanges_ClearScanFlags(SubnetID) = False Then
                            IsOK = False
                        End If
                    End If
                End If

                If IsOK = False Then
                    Exit For
                End If
            Next

            ' Rows are written one after another in a single transaction. One failure rolls back
            ' every earlier row.
            If IsOK = False Then
                'Rollback the saved records
                dbAccess.Transaction_Rollback()
            Else
                Result = dbAccess.Transaction_Commit()
                If Result Then
                    ' If the commit fails, m_InfoChanged stays True, so pressing OK again retries
                    ' the whole save.
                    SaveData = True
                    m_InfoChanged = False
                End If
            End If
        Catch ex As Exception
            IsOK = False
            ' This rollback passes the key filled in by Transaction_Begin. The rollback above is
            ' called without it.
            dbAccess.Transaction_Rollback(keyField)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub SetAllCheckLocation(chk As CheckBox, col As DataGridViewColumn)
        Dim rf As System.Drawing.Rectangle

        Try
            'Checks to see if we have a Checkbox and Column
            If chk Is Nothing = False And col Is Nothing = False Then
                rf = dg1.GetCellDisplayRectangle(col.Index, -1, False)
                ' This centres the checkbox over the column header. For example, a header at X 200
                ' and width 100, a 14-wide checkbox and dg1.Left 15 give 15 + 200 + 86 \ 2 = 258.
                chk.Location = New Drawing.Point(dg1.Left + rf.Location.X + (rf.Width - chk.Width) \ 2, chk.Top)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function SetPortStates() As Boolean
        'Sets the port visible or invisible based on the check boxes
        Try
            SetPortStates = True

            colPrimary.Visible = chkPrimary.Checked
            chkAllPrimary.Visible = chkPrimary.Checked

            colRouter.Visible = chkRouter.Checked
            chkAllRouter.Visible = chkRouter.Checked

            colSecond.Visible = chkSecondary.Checked
            chkAllSecondary.Visible = chkSecondary.Checked

            ' Place the All checkboxes after visibility changes, because hiding a column moves the
            ' header cells after it.
            SetAllCheckLocation(chkAllPrimary, colPrimary)
            SetAllCheckLocation(chkAllRouter, colRouter)
            SetAllCheckLocation(chkAllSecondary, colSecond)
        Catch ex As Exception
            SetPortStates = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Sub SetToolTips()
        Dim str As String

        Try
            ToolTip1.AutoPopDelay = 1000 * 10

            str = "This option should only be enabled if there are problems" & vbCrLf & _
                  "detecting UTM Router devices using multicast."
            ToolTip1.SetToolTip(Me.chkRouter, str)

            str = "This option should only be enabled if there are problems" & vbCrLf & _
                  "detecting PC based devices using multicast."
            ToolTip1.SetToolTip(Me.chkSecondary, str)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub SortGrid()
        Try
            ' An existing sort column and direction are kept when the grid is reloaded.
            If dg1.SortedColumn Is Nothing Then
                'Get default from Reg
                Dim stype As SubnetSortTypes = Val(GetStringFromReg(REG_KEY_SUBNET_SORT, CStr(SubnetSortTypes.None)))
                ' Only Description sorts by description. Every other registry value,
                ' including one that Val can't parse, sorts by subnet.
                If stype = SubnetSortTypes.Description Then
                    dg1.Sort(colDesc, System.ComponentModel.ListSortDirection.Ascending)
                Else
                    'Default to Subnet
                    dg1.Sort(colSubnet, System.ComponentModel.ListSortDirection.Ascending)
                End If
            ElseIf dg1.SortOrder = SortOrder.Descending Then
                dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
            Else
                dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function VerifySave(ByRef MsgShown As Boolean) As Boolean
        ' This Function will verify the Subnets are to be modified
        'Returns True if success, False if not
        Dim i As Integer
        Dim EnabledList As List(Of String)
        Dim Msg As Text.StringBuilder

        Try
            VerifySave = False

            MsgShown = False

            EnabledList = New List(Of String)
            ' A warning is needed only for a port that some subnet used and whose checkbox is now
            ' off. Saving will set that port to Unchecked on every subnet.
            If m_AnyPrimary And chkPrimary.Checked = False Then
                EnabledList.Add(chkPrimary.Text)
            End If
            If m_AnyRouter And chkRouter.Checked = False Then
                EnabledList.Add(chkRouter.Text)
            End If
            If m_AnySecondary And chkSecondary.Checked = False Then
                EnabledList.Add(chkSecondary.Text)
            End If

            If EnabledList.Count = 0 Then
                'Success
                VerifySave = True

            Else
                'Show Message
                Msg = New Text.StringBuilder(200)
                Msg.Append("All Unicast Scanning will be permanently removed from the ")
                ' The list is joined like this: two names give "Primary and Secondary", three give
                ' "Primary, UTM Router, and Secondary".
                For i = 0 To EnabledList.Count - 1
                    If i > 0 Then
                        If EnabledList.Count > 2 Then
                            Msg.Append(",")
                        End If
                        If i = EnabledList.Count - 1 Then
                            'Last one
                            Msg.Append(" and")
                        End If
                        Msg.Append(" ")
                    End If
                    Msg.Append(EnabledList.Item(i))
                Next
                If EnabledList.Count > 1 Then
                    Msg.Append(" ports.")
                Else
                    Msg.Append(" port.")
                End If
                Msg.Append("  Do you want to continue?")

                ' DefaultButton2 makes No the default, so pressing Enter does not remove scanning.
                If MsgBox(Msg.ToString, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Critical, "Remove Unicast Scanning") = MsgBoxResult.Yes Then
                    'Success
                    VerifySave = True
                Else
                    'User canceled
                    MsgShown = True
                End If
            End If
        Catch ex As Exception
            ' An exception returns False with MsgShown False, and the caller shows its own error.
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
End Class
