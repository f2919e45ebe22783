Imports System.Net
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Dialog that edits one subnet. Set SubnetID (0 for a new subnet) and LockActive before showing
''' it. Read ResultObj, IdentityChanged and AnyDeviceModified afterwards.
''' </summary>
Friend Class frmSubnet

    'Constants -----------------------------------------------------------------
    Private Const ADDRESS_WARN_COUNT As Long = 2046&


    'Member variables ----------------------------------------------------------
    Private m_FirstLoad As Boolean
    ''' <summary>
    ''' m_InfoChanged marks any unsaved edit. m_RangeChanged marks edits that require the ranges to
    ''' be rewritten on save.
    ''' </summary>
    Private m_InfoChanged As Boolean
    Private m_RangeChanged As Boolean
    ''' <summary>
    ''' Set while controls are filled in code, so the change events do not mark the form dirty.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set only while InitializeComponent runs, so designer setup does not trigger the change
    ''' handlers.
    ''' </summary>
    Private m_Initializing As Boolean
    Private m_AnyLoadedBoxes As Boolean
    ''' <summary>
    ''' Address total from the first load. It decides whether the large-range warning applies.
    ''' </summary>
    Private m_OrigAddrCount As Long

    Private m_Scaler As New GuiScaler

    Private m_NetData As NetworkData
    ''' <summary>
    ''' Address text captured when txtAddress gained focus, compared again on LostFocus.
    ''' </summary>
    Private m_CurrAddrString As String = String.Empty

    ''' <summary>
    ''' Red-text copy of the grid's default style, used for out-of-range cells.
    ''' </summary>
    Private m_ErrorCellStyle As DataGridViewCellStyle

    Private m_SubnetID As Integer = 0


    'Auto-implemented properties -----------------------------------------------
    Public Property ResultObj As dbSubnet = Nothing
    ''' <summary>
    ''' Read in FillBoxes during Load, so it must be set before the form is shown.
    ''' </summary>
    Public Property LockActive As Boolean = False
    ''' <summary>
    ''' True after a save that changed the address, mask, active state or ranges, or after legacy
    ''' data was removed.
    ''' </summary>
    Public Property IdentityChanged As Boolean = False
    ''' <summary>
    ''' True when at least one device record was changed by OK + Modify Devices.
    ''' </summary>
    Public Property AnyDeviceModified As Boolean = False


    '==========================================================================
    '= Constructors / Destructors
    '==========================================================================
    Public Sub New()
        MyBase.New()

        m_Initializing = True
        Me.InitializeComponent()
        m_Initializing = False

    End Sub


    '==========================================================================
    '= Overridden form methods
    '==========================================================================
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' Runs when the form is auto-scaled. The scaler's factor drives the column minimum
            ' widths and the choice between large and small images.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            Me.SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '==========================================================================
    '= Form events
    '==========================================================================
    Private Sub frmSubnet_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Dim ShowError As Boolean

        Try
            ShowError = False
            ' m_FirstLoad makes ValidateRangeList record the loaded address total.
            m_FirstLoad = True
            ' Load fills every control in code, and ignoring clicks keeps those assignments from
            ' marking the form changed.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.Network
            Me.IdentityChanged = False
            Me.AnyDeviceModified = False
            Me.ResultObj = Nothing

            'Create the readonly error cell style by changing the foreground color.
            m_ErrorCellStyle = New DataGridViewCellStyle(dg1.DefaultCellStyle)
            m_ErrorCellStyle.ForeColor = Color.Red

            'Load the control data.
            Me.FillMaskList()
            ' The mask list and grid columns are set up before FillBoxes selects the stored mask
            ' and adds rows.
            Me.InitRangeList()

            ' setup popups for validation problems
            Me.SetToolTips()

            'Remember if any boxes are loaded for the modify devices option.
            If dbAccess.Boxes_GetNumState(ScanStates.StateLoaded) > 0 Then
                m_AnyLoadedBoxes = True
            Else
                m_AnyLoadedBoxes = False
            End If

            'Load the form data into the controls.
            If Not Me.FillBoxes() Then ShowError = True

        Catch ex As Exception
            ShowError = True
            Trace.WriteLine(ex.ToString)

        Finally
            ' Clears any change flags set during loading, so the form starts unmodified.
            Me.SetChangedState(False)
            m_IgnoreClicks = False
            m_FirstLoad = False

            If ShowError Then
                MsgBox("Errors occurred and all subnet data may not be available.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        End Try
    End Sub

    '==========================================================================
    '= Public methods
    '==========================================================================
    Public Property SubnetID() As Integer
        Get
            Return m_SubnetID
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative means a new subnet.
            If Value > 0 Then
                m_SubnetID = Value
            Else
                m_SubnetID = 0
            End If
        End Set
    End Property

    '==========================================================================
    '= Button events
    '==========================================================================
    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
        Try
            Me.SetChangedState(False)
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        Try
            ' SaveData returns True when there is nothing to save, so an unchanged form closes
            ' too.
            If Me.PrepareToSave AndAlso Me.SaveData Then
                Me.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOKModify_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOKModify.Click
        Dim Confirm As Boolean
        Dim SearchSubnetID As Integer

        Try
            If Me.PrepareToSave Then
                ' Nothing changed on a new subnet, so there is nothing to save or push.
                If (Not m_InfoChanged) And (m_SubnetID = 0) Then
                    Me.Close()
                Else
                    'Get confirmation from the user that they want to 
                    'post the changes to all devices on the subnet.
                    Confirm = False

                    If m_SubnetID = 0 Then
                        'For a new subnet, we must have a valid address before we can 
                        'allow any updating of device settings to occur.
                        If Not String.IsNullOrWhiteSpace(Me.txtAddress.Text) Then
                            Confirm = True
                        End If
                    Else
                        Confirm = True
                    End If

                    If Not Confirm Then
                        Me.SetChangedState(False)
                        Me.Close()
                    Else
                        If MsgBox("Accept changes and modify all static devices on this subnet to match the entered settings?" & vbNewLine & vbNewLine & _
                                            "Note:  Settings will not be applied until the modified devices are updated and reset.", _
                                            MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Modify Device Settings") = MsgBoxResult.Yes Then

                            ' For an existing subnet, devices are updated from the stored record
                            ' even when nothing on the form changed.
                            If Me.SaveData Then
                                'Modify the settings on applicable existing devices.  We only 
                                '  do this if the user accepts the changes.
                                If m_SubnetID > 0 Then
                                    ' A new subnet's ID is known only from ResultObj, which
                                    ' SaveData sets after a commit. When ResultObj is Nothing the
                                    ' ID stays 0 and the device update does nothing.
                                    SearchSubnetID = m_SubnetID
                                ElseIf Me.ResultObj IsNot Nothing Then
                                    SearchSubnetID = Me.ResultObj.SubnetID
                                End If

                                Me.UpdateSettingsInDevices(SearchSubnetID)
                                Me.Close()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the range typed in the input fields and merges it with every existing row it overlaps.
    ''' Each failed check restores the cursor before its message, so the box does not show a wait
    ''' cursor, and then moves focus to the field at fault.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdAdd.Click
        Dim OK As Boolean
        Dim Addr As String
        Dim RowMin As UInt32
        Dim RowMax As UInt32
        Dim PriFound As Boolean
        Dim RtrFound As Boolean
        Dim SecFound As Boolean
        Dim LowAddress As IPAddress
        Dim HighAddress As IPAddress
        Dim NewRange As dbIPRange
        Dim HitList As List(Of DataGridViewRow)

        Try
            OK = True
            Me.Cursor = Cursors.WaitCursor
            NewRange = Nothing
            LowAddress = Nothing
            HighAddress = Nothing

            'Update the displayed network address if needed.
            If m_NetData IsNot Nothing Then
                Me.txtAddress.Text = m_NetData.BaseAddr.ToString
            Else
                OK = False
                Me.Cursor = Cursors.Default
                MsgBox("The entered Network Address and Mask are invalid.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Network Settings")
                Me.txtAddress.Focus()
            End If

            'Validate the lower address.
            If OK Then
                Addr = Trim(Me.txtLower.Text)

                If String.IsNullOrWhiteSpace(Addr) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("Please enter a value for the Lower Address.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtLower.Focus()
                Else
                    LowAddress = Me.ComputeRangeValue(Addr, m_NetData.BaseAddr)

                    If LowAddress Is Nothing Then
                        OK = False
                        Me.Cursor = Cursors.Default
                        MsgBox("The Lower Address is invalid.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                        Me.txtLower.Focus()
                    End If
                End If
            End If

            'Validate the upper address.
            If OK Then
                Addr = Trim(Me.txtUpper.Text)

                ' A blank upper field repeats the lower one, which adds a single address.
                If String.IsNullOrWhiteSpace(Addr) Then
                    Addr = Trim(Me.txtLower.Text)
                End If

                HighAddress = Me.ComputeRangeValue(Addr, m_NetData.BaseAddr)

                If HighAddress Is Nothing Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The Upper Address is invalid.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtUpper.Focus()
                End If
            End If

            'Validate the range by itself.
            If OK Then
                NewRange = New dbIPRange
                NewRange.MinAddress = Nortavio.Common.IPSupport.IPAddressToUInt32(LowAddress)
                NewRange.MaxAddress = Nortavio.Common.IPSupport.IPAddressToUInt32(HighAddress)
                NewRange.ScanPrimary = True
                NewRange.ScanRouter = True
                NewRange.ScanSecondary = True

                ' The ends are checked one at a time before their order, so the message can name
                ' the end that lies outside the subnet.
                If Not m_NetData.ValueInRange(NewRange.MinAddress) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The Lower Address is outside the valid range.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtLower.Focus()
                ElseIf Not m_NetData.ValueInRange(NewRange.MaxAddress) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The Upper Address is outside the valid range.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtUpper.Focus()
                ElseIf NewRange.MinAddress > NewRange.MaxAddress Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The Upper Address must come after the Lower Address.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtUpper.Focus()
                ElseIf Not m_NetData.RangeIsValid(NewRange) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The defined range is not valid for this subnet.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtLower.Focus()
                End If
            End If

            'Get all existing rows that can be combined with this one.
            If OK Then
                HitList = New List(Of DataGridViewRow)

                If dg1.RowCount > 0 Then
                    For Each CurrRow As DataGridViewRow In dg1.Rows
                        'Get the tags and flags for the current row.
                        RowMin = CType(CurrRow.Cells(Me.colLower.Index).Tag, UInt32)
                        RowMax = CType(CurrRow.Cells(Me.colUpper.Index).Tag, UInt32)

                        'See if we want to combine the rows.
                        If RowMin > 0 And RowMax > 0 Then
                            ' Only reached for rows with both ends nonzero. Rows with a zero end
                            ' are left for Repair rather than merged.
                            If Me.RangesOverlap(NewRange.MinAddress, NewRange.MaxAddress, RowMin, RowMax) Then
                                'Adjust the new range values to include the values in the 
                                '  existing range.
                                NewRange.MinAddress = Math.Min(NewRange.MinAddress, RowMin)
                                ' The new range grows to cover the row, so rows checked later are
                                ' compared with the enlarged range. Adding .15–.30 over a row
                                ' .10–.20 gives .10–.30.
                                NewRange.MaxAddress = Math.Max(NewRange.MaxAddress, RowMax)

                                'Add this row to our hit list.
                                HitList.Add(CurrRow)

                                'Update the combined ports state values.
                                If Not PriFound Then
                                    If CBool(CurrRow.Cells(Me.colPrimary.Index).Value) Then PriFound = True
                                End If

                                If Not RtrFound Then
                                    If CBool(CurrRow.Cells(Me.colRouter.Index).Value) Then RtrFound = True
                                End If

                                If Not SecFound Then
                                    If CBool(CurrRow.Cells(Me.colSecond.Index).Value) Then SecFound = True
                                End If
                            End If
                        End If
                    Next
                End If

                ' Merged rows can reach outside the subnet, for example rows loaded before the
                ' mask changed. The combined range is therefore checked again before anything is
                ' removed.
                If Not m_NetData.RangeIsValid(NewRange) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    MsgBox("The calculated range is not valid for this subnet.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Range")
                    Me.txtLower.Focus()
                End If
            End If

            'Add the new range and remove all others that match.
            If OK Then
                Try
                    dg1.SuspendLayout()

                    'If we are setting the ports on the new combined row, 
                    '  we must make sure that ports still in use in the 
                    '  role combined rows are enabled.
                    If HitList.Count > 0 Then
                        ' After a merge, a scan flag stays on only if at least one merged row had
                        ' it on. Merging with a row that had only Primary checked gives a row with
                        ' Primary on and Router and Secondary off. With no merge, all three stay
                        ' on.
                        If Not PriFound Then
                            NewRange.ScanPrimary = False
                        End If

                        If Not RtrFound Then
                            NewRange.ScanRouter = False
                        End If

                        If Not SecFound Then
                            NewRange.ScanSecondary = False
                        End If
                    End If

                    'Remove all rows that match.
                    For Each CurrRow As DataGridViewRow In HitList
                        ' Rows are removed by walking the separate hit list, not by enumerating
                        ' dg1.Rows, which would change the collection under the loop.
                        dg1.Rows.Remove(CurrRow)
                        Me.SetChangedState(True, True)
                    Next

                    'Add the new range.
                    If Me.AddRangeItem(NewRange) Then
                        Me.SetChangedState(True, True)
                        ' Keeps rows ordered by lower address. SaveData numbers RangeID in this
                        ' order.
                        Me.SortRangeList()

                        'Clear the text fields.
                        txtLower.Text = ""
                        txtUpper.Text = ""
                        txtLower.Focus()
                    Else
                        OK = False
                    End If
                Catch ex As Exception
                    OK = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    dg1.ResumeLayout()

                    'Set the current cell to update the selected states.
                    dg1.CurrentCell = Nothing

                    ' Recolors rows, recounts addresses, and shows or hides Repair after every
                    ' change to the rows.
                    Me.ValidateRangeList()

                    If Not OK Then
                        Me.Cursor = Cursors.Default
                        MsgBox("Errors occurred while adjusting the range values.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every row with one range covering all usable host addresses of the subnet, with all
    ''' scan flags on.
    ''' </summary>
    Private Sub cmdAddMax_Click(sender As Object, e As EventArgs) Handles cmdAddMax.Click
        Dim OK As Boolean
        Dim NewRange As dbIPRange

        Try
            OK = True

            If m_NetData Is Nothing Then
                OK = False

            ElseIf m_NetData.MinRangeValue > m_NetData.MaxRangeValue Then
                OK = False

            ElseIf MsgBox("Add the max range of addresses to this subnet?", MsgBoxStyle.Exclamation Or _
                                                                            MsgBoxStyle.YesNo Or _
                                                                            MsgBoxStyle.Question, "Add Max Range") = MsgBoxResult.Yes Then

                'Update the textbox controls for display.
                Me.txtLower.Text = ""
                Me.txtUpper.Text = ""
                Me.txtAddress.Text = m_NetData.BaseAddr.ToString

                'Create the new range object.
                NewRange = New dbIPRange
                NewRange.MinAddress = m_NetData.MinRangeValue
                NewRange.MaxAddress = m_NetData.MaxRangeValue
                NewRange.ScanPrimary = True
                NewRange.ScanRouter = True
                NewRange.ScanSecondary = True

                'Add the range to the list.
                Try
                    dg1.SuspendLayout()

                    If dg1.RowCount > 0 Then
                        ' Clearing the rows counts as a range change even if the add that follows
                        ' fails.
                        dg1.Rows.Clear()
                        Me.SetChangedState(True, True)
                    End If

                    If Me.AddRangeItem(NewRange) Then
                        Me.SetChangedState(True, True)
                    Else
                        OK = False
                    End If
                Catch ex As Exception
                    OK = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    dg1.ResumeLayout()

                    'Set the current cell to update the selected states.
                    dg1.CurrentCell = Nothing

                    Me.ValidateRangeList()
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not OK Then
                MsgBox("Errors occurred while adding the range values.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdDelete.Click
        Try
            Me.RemoveSelectedRows()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDeleteAll_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdDeleteAll.Click
        Try
            If dg1.RowCount > 0 Then
                dg1.Rows.Clear()
                Me.SetChangedState(True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.ValidateRangeList()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the full usable range into the input fields so the user can trim it before adding.
    ''' </summary>
    Private Sub cmdEditMax_Click(sender As Object, e As EventArgs) Handles cmdEditMax.Click
        Dim MinAddr As String
        Dim MaxAddr As String

        Try
            'Start by clearing out the input fields.
            Me.txtLower.Text = ""
            Me.txtUpper.Text = ""

            'If we have a valid network range, put the values in the input fields.
            If m_NetData IsNot Nothing Then
                If m_NetData.MinRangeValue <= m_NetData.MaxRangeValue Then
                    MinAddr = Nortavio.Common.IPSupport.UInt32ToIPString(m_NetData.MinRangeValue)
                    MaxAddr = Nortavio.Common.IPSupport.UInt32ToIPString(m_NetData.MaxRangeValue)
                    Me.txtLower.Text = MinAddr
                    Me.txtUpper.Text = MaxAddr
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdLegacy_Click(sender As Object, e As EventArgs) Handles cmdLegacy.Click
        Try
            If m_SubnetID > 0 Then
                'Ask the user if they really want to remove the columns.
                If 6 = MsgBox("Removing legacy settings from an older version of the tool " & _
                              "for this subnet might change the grouping or sort order of " & _
                              "devices.  Do you want to continue?", _
                              MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or _
                              MsgBoxStyle.DefaultButton2, _
                              "Remove Legacy Settings") Then

                    ' Reached only on Yes; No is the default button. On success, the legacy suffix
                    ' that FillBoxes added is removed from the frame title.
                    If dbAccess.Subnets_RemoveLegacyData(m_SubnetID) Then
                        Me.IdentityChanged = True
                        Me.cmdLegacy.Visible = False
                        Me.Frame1.Text = "Subnet Information"
                        frmMaine.DefInstance.ClearSubnetLookup()
                    Else
                        MsgBox("The legacy settings could not be removed at this time.", _
                                            MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRepair_Click(sender As Object, e As EventArgs) Handles cmdRepair.Click
        Dim i As Integer
        Dim CurrMin As UInt32
        Dim CurrMax As UInt32
        Dim SubMin As UInt32
        Dim SubMax As UInt32
        Dim ChangeMade As Boolean
        Dim RangeChanged As Boolean
        Dim RepairNeeded As Boolean
        Dim TestSub As Boolean
        Dim SetValue As String

        Try
            ' 6 is the Yes result of MsgBox.
            If 6 = MsgBox("Repair or remove Address Ranges that are invalid?", _
                          MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                          "Repair Ranges") Then

                'Get the current subnet min/max values.
                If m_NetData IsNot Nothing Then
                    SubMin = m_NetData.MinRangeValue
                    SubMax = m_NetData.MaxRangeValue

                    If SubMin <= SubMax Then
                        'We have useable network data.
                        TestSub = True

                        'Update the textbox controls for display.
                        Me.txtLower.Text = ""
                        Me.txtUpper.Text = ""
                        Me.txtAddress.Text = m_NetData.BaseAddr.ToString
                    End If
                End If

                dg1.SuspendLayout()
                ' Records that SuspendLayout ran. The Finally block then pairs it with
                ' ResumeLayout, so revalidation happens only after a confirmed repair.
                RepairNeeded = True

                'Set the current cell to update the selected states.
                dg1.CurrentCell = Nothing

                'Remove the rows or adjust the values for the rows that need repair.
                If dg1.RowCount > 0 Then
                    ' Walks backward so that removing a row does not shift the rows still to be
                    ' visited.
                    For i = dg1.RowCount - 1 To 0 Step -1
                        Try
                            ChangeMade = False
                            Dim CurrRow As DataGridViewRow = dg1.Rows(i)
                            CurrMin = CType(CurrRow.Cells(Me.colLower.Index).Tag, UInt32)
                            CurrMax = CType(CurrRow.Cells(Me.colUpper.Index).Tag, UInt32)

                            'Remove the row if it is obviously invalid.
                            If CurrMin = 0 Or CurrMax = 0 Or CurrMin > CurrMax Then
                                dg1.Rows.Remove(CurrRow)
                                ChangeMade = True
                            ElseIf TestSub Then
                                'Remove the row if it is not in the subnet range.
                                If CurrMin < SubMin And CurrMax < SubMin Then
                                    'Out of range below the pool.
                                    dg1.Rows.Remove(CurrRow)
                                    ChangeMade = True
                                ElseIf CurrMin > SubMax And CurrMax > SubMax Then
                                    'Out of range above the pool.
                                    dg1.Rows.Remove(CurrRow)
                                    ChangeMade = True
                                Else
                                    'Fix the min/max row values if needed.
                                    If CurrMin < SubMin Then
                                        CurrMin = SubMin
                                        SetValue = Nortavio.Common.IPSupport.UInt32ToIPString(CurrMin)
                                        CurrRow.Cells(Me.colLower.Index).Value = SetValue
                                        ' The Tag must change along with the text, because
                                        ' sorting, validation and saving all read the Tag.
                                        CurrRow.Cells(Me.colLower.Index).Tag = CurrMin
                                        ChangeMade = True
                                    End If

                                    If CurrMax > SubMax Then
                                        CurrMax = SubMax
                                        SetValue = Nortavio.Common.IPSupport.UInt32ToIPString(CurrMax)
                                        CurrRow.Cells(Me.colUpper.Index).Value = SetValue
                                        CurrRow.Cells(Me.colUpper.Index).Tag = CurrMax
                                        ChangeMade = True
                                    End If

                                    'If both ends now match, then clear the end
                                    '  value for the row.
                                    If ChangeMade AndAlso CurrMin = CurrMax Then
                                        CurrRow.Cells(Me.colUpper.Index).Value = String.Empty
                                    End If

                                End If  'If CurrMin < SubMin And CurrMax < SubMin ...
                            End If  '(No change made to the row.)
                        Catch ex As Exception
                            'The methods used in this sub do not add or change
                            '  rows in the collection.  Any errors should only
                            '  allow focus on the current row being processed
                            '  and subsequent row processing can continue.
                            Trace.WriteLine(ex.ToString)
                        Finally
                            If ChangeMade Then
                                RangeChanged = True
                            End If
                        End Try
                    Next
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            If RepairNeeded Then
                Try
                    dg1.ResumeLayout()

                    'Set the current cell to update the selected states.
                    dg1.CurrentCell = Nothing

                    Me.ValidateRangeList()

                    If RangeChanged Then
                        Me.SetChangedState(True, True)
                    End If

                    '  Put focus on the lower address field for an auto repair.
                    If Not Me.cmdRepair.Visible Then
                        txtLower.Focus()
                    End If
                Catch ex As Exception
                    'Change is not expected to fail, but if it does, we don't want
                    '  the sub to generate an error when coming out.
                End Try
            End If
        End Try
    End Sub

    Private Sub chkActive_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkActive.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                Me.SetChangedState(True)
                Me.SetActiveProperties()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Port checkboxes count as range changes because they decide which per-range flags SaveData
    ''' stores.
    ''' </summary>
    Private Sub ScanCheck_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrimary.CheckedChanged, chkRouter.CheckedChanged, chkSecondary.CheckedChanged, chkUseRangePorts.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                Me.SetChangedState(True, True)
                Me.SetPortStates()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '==========================================================================
    '= Grid events
    '==========================================================================
    Private Sub dg1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        ' Fires on the first click of a port checkbox cell, before the value is committed, so a
        ' toggle marks the ranges changed at once.
        Try
            If Not m_IgnoreClicks Then
                Me.SetChangedState(True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dg1.KeyDown
        Try
            ' The grid's own row deletion is turned off, so the Delete key goes through
            ' RemoveSelectedRows instead.
            If e.KeyCode = Keys.Delete Then
                Me.RemoveSelectedRows()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_MouseUp(sender As Object, e As MouseEventArgs) Handles dg1.MouseUp
        Try
            If e.Button = MouseButtons.Left Then
                ' If the mouse is not over a cell, clear all the highlights.
                If dg1.HitTest(e.X, e.Y).Type = DataGridViewHitTestType.None Then
                    dg1.CurrentCell = Nothing
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_SortCompare(ByVal sender As Object, ByVal e As DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Dim MinA As UInt32
        Dim MinB As UInt32
        Dim Index As Integer

        Try
            Index = e.Column.Index

            Select Case Index
                Case colLower.Index, colUpper.Index
                    'For either column, compare the UInt32 values.
                    MinA = CType(dg1.Rows(e.RowIndex1).Cells(Index).Tag, UInt32)
                    MinB = CType(dg1.Rows(e.RowIndex2).Cells(Index).Tag, UInt32)
                    e.SortResult = MinA.CompareTo(MinB)
                    e.Handled = True
            End Select

        Catch ex As Exception
            'Exceptions due to sort errors can be ignored.
        End Try
    End Sub

    '==========================================================================
    '= Label events
    '==========================================================================
    Private Sub pbDNSInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbDNSInfo.Click
        Dim ToolString As String
        Try
            ' Shows the DNS warning text on click as well as on hover.
            ToolString = Me.ToolTip1.GetToolTip(Me.pbDNSInfo)

            If Not String.IsNullOrWhiteSpace(ToolString) Then
                Me.ToolTip1.Show(ToolString, Me.pbDNSInfo)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '==========================================================================
    '= Text Box events
    '==========================================================================
    Private Sub txtDesc_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDesc.KeyPress
        'The description is used in POST XML and PING request, so only characters allowed in that
        'are allowed in the tool (all data bytes)
        Try
            ' A keyAscii of 0 after the call means the character was refused, and the keystroke is
            ' discarded. An exception discards it as well.
            Dim keyAscii As Integer = AscW(e.KeyChar)
            Allow_ToolString_Only(keyAscii)
            If keyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub AddressField_KeyPress(ByVal eventSender As Object, ByVal e As KeyPressEventArgs) Handles txtAddress.KeyPress, txtAltDNS.KeyPress, txtGateway.KeyPress, txtLower.KeyPress, txtPreDNS.KeyPress, txtUpper.KeyPress
        'All the address fields can only contain valid characters.
        Try
            ' Same rule for the characters allowed in address fields.
            Dim keyAscii As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(keyAscii)
            If keyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub cboNetMask_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboNetMask.SelectedIndexChanged
        Try
            ' m_Initializing covers designer setup, and m_IgnoreClicks covers Load, where
            ' FillMaskList and FillBoxes select items in code.
            If Not m_Initializing And Not m_IgnoreClicks Then
                Me.SetChangedState(True, True)
                ' A new mask changes the usable range, so the range input fields are cleared and
                ' every row is rechecked.
                Me.UpdateNetworkData()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub RangeField_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtLower.GotFocus, txtUpper.GotFocus
        Try
            ' deselect any highlights for selected range rows that appear when the mouse is not over the grid.
            dg1.CurrentCell = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub RangeField_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtLower.KeyDown, txtUpper.KeyDown
        Try
            ' Enter adds the range only when Add is enabled, the subnet has a usable range, and at
            ' least one field has text.
            If e.KeyCode = Keys.Enter AndAlso Me.cmdAdd.Enabled AndAlso _
                m_NetData IsNot Nothing AndAlso _
                (m_NetData.MinRangeValue > 0 And m_NetData.MaxRangeValue > 0) AndAlso _
                m_NetData.MinRangeValue <= m_NetData.MaxRangeValue AndAlso _
                (Not String.IsNullOrWhiteSpace(Me.txtLower.Text) Or _
                    Not String.IsNullOrWhiteSpace(Me.txtUpper.Text)) Then
                ' At least one of the range fields contains content, the range is valid,
                ' and we don't have a max add state.  Simulate an Add button click
                cmdAdd_Click(sender, New EventArgs)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub TextBox_TextChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtDesc.TextChanged, txtGateway.TextChanged
        Try
            ' Description and gateway do not affect ranges, so m_RangeChanged is left as it is.
            If Not m_Initializing And Not m_IgnoreClicks Then
                Me.SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub DNS_TextChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtAltDNS.TextChanged, txtPreDNS.TextChanged
        Try
            If Not m_Initializing And Not m_IgnoreClicks Then
                Me.SetChangedState(True)
                Me.SetDNSMessageState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtAddress_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtAddress.GotFocus
        Try
            m_CurrAddrString = Me.txtAddress.Text

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtAddress_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtAddress.LostFocus
        Try
            If Not m_Initializing And Not m_IgnoreClicks Then
                ' Network data is rebuilt only when the text differs from the value at focus,
                ' because rebuilding clears the range input fields. Tabbing through without
                ' editing keeps them.
                If StrComp(m_CurrAddrString, Me.txtAddress.Text, CompareMethod.Binary) <> 0 Then
                    'The entry in the address field changed.  Clear out the last string.
                    m_CurrAddrString = String.Empty
                    Me.UpdateNetworkData()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtAddress_TextChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtAddress.TextChanged
        Try
            If Not m_Initializing And Not m_IgnoreClicks Then
                ' Marked as a range change because a new address can put existing rows outside the
                ' subnet. The network data itself is rebuilt on LostFocus, not on every keystroke.
                Me.SetChangedState(True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '==========================================================================
    '= Private methods
    '==========================================================================
    Private Function AddRangeItem(ByVal Rec As dbIPRange) As Boolean
        Dim retVal As Boolean

        Try
            retVal = True

            If Rec Is Nothing Then
                retVal = False
            Else
                Dim tRow As New DataGridViewRow
                ' Create empty cells in the row, based on the existing grid
                With tRow
                    .CreateCells(dg1)
                    .Cells(Me.colLower.Index).Value = Nortavio.Common.IPSupport.UInt32ToIPString(Rec.MinAddress)
                    ' The Tag holds the UInt32 value that sorting, merging, validation and saving
                    ' read. The cell text is for display only.
                    .Cells(Me.colLower.Index).Tag = Rec.MinAddress
                    ' A single-address range shows an empty upper cell, while its Tag still holds
                    ' the address.
                    If Rec.MinAddress = Rec.MaxAddress Then
                        .Cells(Me.colUpper.Index).Value = String.Empty
                    Else
                        .Cells(Me.colUpper.Index).Value = Nortavio.Common.IPSupport.UInt32ToIPString(Rec.MaxAddress)
                    End If
                    .Cells(Me.colUpper.Index).Tag = Rec.MaxAddress
                    .Cells(Me.colPrimary.Index).Value = Rec.ScanPrimary
                    .Cells(Me.colRouter.Index).Value = Rec.ScanRouter
                    .Cells(Me.colSecond.Index).Value = Rec.ScanSecondary
                End With

                ' Add the row to the grid.
                dg1.Rows.Add(tRow)
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return retVal
    End Function

    Private Function ComputeRangeValue(ByVal rangeString As String, ByVal netAddress As IPAddress) As IPAddress
        Dim i As Integer
        Dim index As Integer
        Dim curByte As Byte
        Dim badByte As Boolean
        Dim retResult As IPAddress = Nothing

        Try
            ' Validate the parameters
            If netAddress IsNot Nothing And Not String.IsNullOrWhiteSpace(rangeString) Then
                ' Convert the network address to a byte array that we can manipulate
                Dim value As Byte() = netAddress.GetAddressBytes

                If value.Length = 4 Then
                    ' All the network addresses we care about are IPv4.
                    ' Divide the input string into its parts so that we can construct
                    '  the network ID portion of the range.  The network ID portion is
                    '  defined by the number of groups of address bytes in the string.
                    Dim separators() As Char = {"."c}
                    Dim parts() As String = rangeString.Split(separators)
                    i = parts.Length

                    If i > 0 And i <= 4 Then
                        'Compute the address from the parts
                        Do While i > 0
                            If Byte.TryParse(parts(index), curByte) Then
                                ' Parts fill the rightmost octets. With two parts, the first lands
                                ' in octet index 2 and the second in index 3.
                                value(4 - i) = curByte
                                i = i - 1
                                index = index + 1
                            Else
                                badByte = True
                                Exit Do
                            End If
                        Loop

                        ' Set the results if we didn't get any bad bytes.
                        If Not badByte Then retResult = New IPAddress(value)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return retResult
    End Function

    ''' <summary>
    ''' Resets every field, then loads the stored subnet when SubnetID is set; a new subnet starts
    ''' active with no ranges. Returns False when the record, mask or ranges could not be loaded,
    ''' and the controls keep whatever was filled.
    ''' </summary>
    Private Function FillBoxes() As Boolean
        Dim legacyPresent As Boolean
        Dim retVal As Boolean
        Dim Rec As dbSubnet = Nothing

        Try
            retVal = True
            Me.txtDesc.Text = ""
            Me.txtAddress.Text = ""
            txtGateway.Text = ""
            Me.txtPreDNS.Text = ""
            Me.txtAltDNS.Text = ""
            txtLower.Text = ""
            txtUpper.Text = ""
            Me.chkPrimary.Checked = False
            Me.chkRouter.Checked = False
            Me.chkSecondary.Checked = False
            Me.chkUseRangePorts.Checked = False
            Me.chkActive.Checked = True

            If Me.LockActive Then
                Me.chkActive.Enabled = False
            Else
                Me.chkActive.Enabled = True
            End If

            If m_SubnetID > 0 Then
                If Not dbAccess.Subnets_GetItem(Rec, m_SubnetID) Then
                    retVal = False
                Else
                    'Set the basic info
                    Me.chkActive.Checked = Rec.Active
                    Me.txtDesc.Text = Rec.Description
                    Me.txtAddress.Text = Rec.Subnet
                    chkPrimary.Checked = Rec.ScanPrimary
                    chkRouter.Checked = Rec.ScanRouter
                    chkSecondary.Checked = Rec.ScanSecondary
                    ' The range-port override is loaded only when the subnet scans at least one
                    ' port, matching how SaveData stores it.
                    If Rec.AnyPortScans Then
                        chkUseRangePorts.Checked = Rec.UseRangePorts
                    End If
                    If Not SelectStrComboByValue(cboNetMask, Rec.NetMask) Then
                        retVal = False

                        'The selected index may be left set from a previous
                        '  clear, so we must set it to -1.
                        Me.cboNetMask.SelectedIndex = -1
                    End If

                    'Show the default gateway address if defined.
                    If DeviceSupport.IsDefinedAddress(Rec.Gateway) Then
                        txtGateway.Text = Rec.Gateway
                    End If   '(If IsDefinedAddress(Rec.Gateway) Then)

                    'Set the default DNS address(es) if defined.
                    If DeviceSupport.IsDefinedAddress(Rec.DNS1) Then
                        Me.txtPreDNS.Text = Rec.DNS1
                    End If   '(If IsDefinedAddress(Rec.DNS1) Then)

                    If DeviceSupport.IsDefinedAddress(Rec.DNS2) Then
                        Me.txtAltDNS.Text = Rec.DNS2
                    End If   '(If IsDefinedAddress(Rec.DNS2) Then)

                    'Set the controls if the user is still using legacy data
                    If Not String.IsNullOrWhiteSpace(Rec.LegacySubnet) Then
                        legacyPresent = True
                        Me.Frame1.Text = String.Format("{0} : ( Legacy {1} )", Me.Frame1.Text, Rec.LegacySubnet)
                    ElseIf Not String.IsNullOrWhiteSpace(Rec.LegacySeqNum) Then
                        ' A legacy sequence number alone shows the Legacy button but adds no
                        ' suffix to the title.
                        legacyPresent = True
                    End If

                    'Now fill the ranges.
                    If Not FillRangeList() Then
                        retVal = False
                    End If

                End If
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.SetDNSMessageState()
            Me.SetPortStates()
            Me.SetActiveProperties()
            ' Runs after the ranges are loaded, so ValidateRangeList, still under m_FirstLoad,
            ' records their address total. It also clears the range input fields.
            Me.UpdateNetworkData()

            'Show the 'Legacy' button if any legacy data is present
            cmdLegacy.Visible = legacyPresent
        End Try

        Return retVal
    End Function

    Private Function FillMaskList() As Boolean
        Dim Index As Integer
        Dim DefHold As NetMaskDef
        Dim retVal As Boolean

        Try
            retVal = True
            Me.cboNetMask.BeginUpdate()
            Me.cboNetMask.Items.Clear()

            For Each DefHold In Nortavio.Common.IPSupport.GetAllNetMasks()
                ' Each item keeps the mask string as ItemVal and the prefix length as ItemTag.
                ' GetNetworkData reads both.
                Index = Me.cboNetMask.Items.Add(New clsItemForStrList(DefHold.NetMask, DefHold.ToString, DefHold.CIDR))

                'Select the default mask for VoIP devices.
                If DefHold.CIDR = 24 Then
                    ' /24 is preselected for a new subnet. FillBoxes replaces it for a stored one.
                    Me.cboNetMask.SelectedIndex = Index
                End If
            Next DefHold

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.cboNetMask.EndUpdate()
        End Try

        Return retVal
    End Function

    Private Function FillRangeList() As Boolean
        Dim retVal As Boolean
        Dim Ports As PortFlags
        Dim RangeList As List(Of dbIPRange) = Nothing

        Try
            retVal = True

            dg1.SuspendLayout()

            'Clear out the old values.
            dg1.Rows.Clear()
            Ports = Me.GetAvailRangePorts

            If m_SubnetID > 0 Then
                'Get the list of ranges each time.  Doing a lookup and cache for 
                ' a new subnet causes an error when it exists in the table.
                If Not dbAccess.IPRanges_GetAll(m_SubnetID, RangeList) Then
                    retVal = False
                Else
                    For Each Rec As dbIPRange In RangeList
                        'Check the ports.  Since we have row info, non-active
                        '  scan settings can be changed to active if that flag
                        '  is available.
                        If Not Ports.Primary Then
                            Rec.ScanPrimary = True
                        End If

                        If Not Ports.Router Then
                            Rec.ScanRouter = True
                        End If

                        If Not Ports.Secondary Then
                            Rec.ScanSecondary = True
                        End If

                        If Not Me.AddRangeItem(Rec) Then retVal = False
                    Next
                End If
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Sorting in Finally keeps the grid in address order even after a partial load.
            Me.SortRangeList()
            dg1.ResumeLayout()

            'Set the current cell to update the selected states.
            dg1.CurrentCell = Nothing
        End Try

        Return retVal
    End Function

    Private Function GetNetworkData() As NetworkData
        Dim CIDR As Integer
        Dim maskStr As String = String.Empty
        Dim baseStr As String = String.Empty
        Dim baseAddr As IPAddress
        Dim maskAddr As IPAddress
        Dim broadAddr As IPAddress
        Dim tData As NetworkData = Nothing
        Dim retVal As NetworkData = Nothing

        Try
            If Me.cboNetMask.SelectedItem IsNot Nothing Then
                'Get the user entered network ID address and check it's format.
                baseStr = Trim(txtAddress.Text)

                If Nortavio.Common.IPSupport.ValidIPFormat(baseStr) Then
                    'Get the ID for the subnet mask
                    CIDR = CType(Me.cboNetMask.SelectedItem, clsItemForStrList).ItemTag
                    maskStr = CType(Me.cboNetMask.SelectedItem, clsItemForStrList).ItemVal

                    'Check the subnet mask
                    If ValidSubnetMask(maskStr) Then
                        'Since we have digits, make sure the address has 
                        '  four sets of up to 3 digits.
                        baseStr = FixIP(baseStr)

                        'Parse the strings into address objects.
                        baseAddr = IPAddress.Parse(baseStr)
                        maskAddr = IPAddress.Parse(maskStr)

                        'Compute the base address, and use if if valid.
                        baseAddr = Nortavio.Common.IPSupport.GetNetworkAddress(baseAddr, maskAddr)

                        If baseAddr IsNot Nothing Then
                            baseStr = baseAddr.ToString

                            If ValidSubnet(baseStr) Then
                                'Compute the broadcast address.
                                broadAddr = Nortavio.Common.IPSupport.GetBroadcastAddress(baseAddr, maskAddr)

                                If broadAddr IsNot Nothing Then
                                    'Assemble and check the boundaries for this network.
                                    '  We use UInt32 values for IPv4 without a lot of
                                    '  extra checking for the encoding values, but we do
                                    '  check for the boundary 'subnet addresses' to
                                    '  ensure that we aren't flagging address values that
                                    '  would roll over without an overflow.
                                    tData = New NetworkData
                                    tData.BaseAddr = baseAddr
                                    tData.MaskAddr = maskAddr
                                    tData.BroadAddr = broadAddr
                                    tData.CIDR = CIDR
                                    tData.BaseValue = Nortavio.Common.IPSupport.IPAddressToUInt32(baseAddr)
                                    tData.BroadValue = Nortavio.Common.IPSupport.IPAddressToUInt32(broadAddr)

                                    ' Verify that the broadcast address is greater than the base address. 
                                    '  This should always happen with proper math for the functions 
                                    '  we're using, but we haven't really checked the results above.
                                    If tData.BaseValue > 0 And tData.BroadValue > 0 AndAlso tData.BaseValue < tData.BroadValue Then
                                        'The min value will be one up from the network value, but we
                                        '  verified that the base is not the max value of the range.
                                        If tData.BaseValue < UInt32.MaxValue Then tData.MinRangeValue = CType(tData.BaseValue + 1, UInt32)

                                        'The max value will be one down from the broadcast value, 
                                        '  but we verified that broadcast is not the minimum value.
                                        If tData.BroadValue > 0 Then tData.MaxRangeValue = CType(tData.BroadValue - 1, UInt32)

                                        'If the min and max range values are nonzero, 
                                        '  and min is not greater than max, we have a range 
                                        '  of usable device values.
                                        If tData.MinRangeValue > 0 And tData.MaxRangeValue > 0 Then
                                            If tData.MinRangeValue <= tData.MaxRangeValue Then
                                                retVal = tData
                                            End If ' (Min less than max check)
                                        End If   '.(Min and max nonzero check)
                                    End If   '(Broadcast greater than base check)
                                End If   '(Broadcast address check)
                            End If   '(Base address check)
                        End If   '(Base address computation check)
                    End If   '(Mask check)
                End If   '(Network ID format check)
            End If   '(SelectedItem not Nothing check)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' All flags are False unless the range-port override is checked. When it is, they follow the
    ''' subnet's port checkboxes.
    ''' </summary>
    Private Function GetAvailRangePorts() As PortFlags
        Dim Ports As New PortFlags

        If chkUseRangePorts.Checked Then
            Ports.Primary = chkPrimary.Checked
            Ports.Router = chkRouter.Checked
            Ports.Secondary = chkSecondary.Checked
        End If
        Return Ports
    End Function

    Private Sub InitRangeList()
        Try
            'Setup the column text alignment
            colPrimary.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            colRouter.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            colSecond.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            'Scale the minimum column widths.
            colLower.MinimumWidth = m_Scaler.ScaleWidthByCurrent(110)
            colUpper.MinimumWidth = m_Scaler.ScaleWidthByCurrent(110)
            colPrimary.MinimumWidth = m_Scaler.ScaleWidthByCurrent(80)
            colRouter.MinimumWidth = m_Scaler.ScaleWidthByCurrent(80)
            colSecond.MinimumWidth = m_Scaler.ScaleWidthByCurrent(80)

            'Modifying theme styles on the grid header row - force only one color
            'used for all header cells when selected, and pad the header text.
            dg1.EnableHeadersVisualStyles = False
            dg1.ColumnHeadersDefaultCellStyle.SelectionBackColor = dg1.ColumnHeadersDefaultCellStyle.BackColor
            dg1.ColumnHeadersDefaultCellStyle.SelectionForeColor = dg1.ColumnHeadersDefaultCellStyle.ForeColor
            dg1.ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 1, 0, 1)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False to keep the form open. When the lower field holds text, the user is asked
    ''' whether to add it. On Yes, Add runs, and if the lower field still holds text afterwards, Add
    ''' failed and this is treated as Cancel. Text only in the upper field is not asked about.
    ''' </summary>
    Private Function PrepareToSave() As Boolean
        Dim retVal As Boolean
        Dim response As Integer

        Try
            retVal = True

            'Return true if the data is ok to save.  False if errors occur or
            '  if the user wants an opportunity to make additional changes.
            'Check if user has an unapplied range in the fields,
            '  and if so, ask if they want to add it.
            If Not String.IsNullOrWhiteSpace(Me.txtLower.Text) Then
                response = MsgBox("Add IP Address Range before accepting changes?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Add Range")
            Else
                response = MsgBoxResult.No
            End If

            If response = MsgBoxResult.Yes Then
                ' User wants to add the range.  Click the add button.
                cmdAdd_Click(cmdAdd, New System.EventArgs)

                'We only want to force a stay on the current form if the
                '  add range did not clear out the fields.
                If Not String.IsNullOrWhiteSpace(Me.txtLower.Text) Then response = MsgBoxResult.Cancel
            End If

            If response = MsgBoxResult.Cancel Then
                ' User cancelled or the add failed.
                ' Stay on the form.
                retVal = False
            End If
            
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' True when the two inclusive ranges share at least one address. .10–.20 and .20–.30 overlap,
    ''' but .10–.20 and .21–.30 do not, so adjacent ranges stay as separate rows. Returns False when
    ''' either range is reversed.
    ''' </summary>
    Private Function RangesOverlap(ByVal Min1 As UInt32, ByVal Max1 As UInt32, ByVal Min2 As UInt32, ByVal Max2 As UInt32) As Boolean
        Dim retVal As Boolean

        Try
            If Min1 <= Max1 And Min2 <= Max2 Then
                If Min1 >= Min2 And Min1 <= Max2 Then
                    retVal = True
                ElseIf Max1 >= Min2 And Max1 <= Max2 Then
                    retVal = True
                ElseIf Min2 >= Min1 And Min2 <= Max1 Then
                    retVal = True
                ElseIf Max2 >= Min1 And Max2 <= Max1 Then
                    retVal = True
                Else
                    retVal = False
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' The ranges are marked changed and revalidated only when a row was actually removed.
    ''' </summary>
    Private Function RemoveSelectedRows() As Boolean
        Dim someRemove As Boolean
        Dim retVal As Boolean

        Try
            retVal = True

            dg1.SuspendLayout()

            If dg1.SelectedRows.Count > 0 Then
                For Each CurrRow As DataGridViewRow In dg1.SelectedRows
                    dg1.Rows.Remove(CurrRow)
                    someRemove = True
                Next
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            dg1.ResumeLayout()

            If someRemove Then
                Me.SetChangedState(True, True)
                Me.ValidateRangeList()
            End If
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Validates the form, then writes the subnet in one transaction; its ranges are included only
    ''' if they changed. Returns True when the data was saved or nothing needed saving. errMsg also
    ''' acts as a flag: the Finally block shows a generic error only when no message has already
    ''' been shown.
    ''' </summary>
    Private Function SaveData() As Boolean
        Dim errMsg As String = ""
        Dim IdentChanged As Boolean
        Dim UUChanged As Boolean
        Dim OK As Boolean
        Dim i As Integer
        Dim tempStr As String = ""
        Dim tempUInt32 As UInt32
        Dim tempLong As Long
        Dim TransID As String = ""
        Dim CheckPorts As PortFlags
        Dim RangeRec As dbIPRange
        Dim baseRec As dbSubnet
        Dim netData As NetworkData = Nothing
        Dim origSubRec As dbSubnet = Nothing
        Dim ranges As List(Of dbIPRange)

        'Returns true if save is completed or saving was not needed.
        Try
            If Not m_InfoChanged Then
                'Data was already saved; nothing to save.
                Return True
            End If

            'Below this point, OK becomes the return value.
            'Initialize OK to add protection to the database update code
            'against changes to the program.
            OK = True
            ' SaveData holds the result read by the Finally block. It becomes True only on a
            ' successful commit.
            SaveData = False

            Me.Cursor = Cursors.WaitCursor

            'Instantiate a new subseciton object.
            baseRec = New dbSubnet

            'Instantiate the new list of ranges to post to the database.
            ranges = New List(Of dbIPRange)

            'Check the data in the edit controls, and determine what modifications
            '  need to be made to the database.
            If m_SubnetID <= 0 AndAlso _
                String.IsNullOrWhiteSpace(Me.txtAddress.Text) AndAlso _
                Me.dg1.RowCount = 0 Then
                'Special case that allows a blank subnet to be closed 
                '  without having to remove all the fields from the add screen.
                Return True
            End If

            'Get all the checkbox values.
            baseRec.Active = chkActive.Checked
            baseRec.ScanPrimary = chkPrimary.Checked
            baseRec.ScanRouter = chkRouter.Checked
            baseRec.ScanSecondary = chkSecondary.Checked
            If baseRec.AnyPortScans Then
                baseRec.UseRangePorts = chkUseRangePorts.Checked
            Else
                ' If we aren't scanning, don't set the flag
                baseRec.UseRangePorts = False
            End If

            netData = Me.GetNetworkData

            'Set the network settings if we have 
            '  a valid subnet address mask.
            If netData IsNot Nothing Then
                baseRec.CIDR = netData.CIDR
                baseRec.NetMask = netData.MaskAddr.ToString
                baseRec.Subnet = netData.BaseAddr.ToString
                baseRec.SeqNum = DeviceSupport.BuildIPSeq(baseRec.Subnet)
                ' Writing the normalized address back fires TextChanged and marks the form changed
                ' again. The success path clears that afterwards.
                Me.txtAddress.Text = baseRec.Subnet
            Else
                OK = False
                Me.Cursor = Cursors.Default
                errMsg = "The entered Network Address and Mask are invalid."
                MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Network Settings")
                Me.txtAddress.Focus()
            End If

            'Set the gateway address if it is valid and on the subnet.
            If OK Then
                tempStr = Trim(txtGateway.Text)

                If Not String.IsNullOrWhiteSpace(tempStr) Then
                    If Not ValidIPString(tempStr) Then
                        OK = False
                        Me.Cursor = Cursors.Default
                        errMsg = "The Gateway IP Address that was entered is invalid."
                        MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Gateway")
                        txtGateway.Focus()
                    Else
                        tempStr = FixIP(tempStr)
                        txtGateway.Text = tempStr
                        baseRec.Gateway = tempStr
                        tempUInt32 = Nortavio.Common.IPSupport.IPStringToUInt32(tempStr)

                        ' The gateway must be a usable host, so the network and broadcast values
                        ' are rejected. netData cannot be Nothing here, because OK would already
                        ' be False.
                        If Not netData.ValueInRange(tempUInt32) Then
                            OK = False
                            Me.Cursor = Cursors.Default
                            errMsg = "The Gateway must be a valid address within the subnet."
                            MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Gateway")
                            txtGateway.Focus()
                        End If
                    End If
                End If
            End If

            If OK Then
                'Get the preferred DNS value
                tempStr = Trim(txtPreDNS.Text)

                ' DNS servers may lie anywhere. Only the format is checked, not membership in the
                ' subnet.
                If Not String.IsNullOrWhiteSpace(tempStr) Then
                    If ValidIPString(tempStr) Then
                        tempStr = FixIP(tempStr)
                        txtPreDNS.Text = tempStr
                        baseRec.DNS1 = tempStr
                    Else
                        OK = False
                        Me.Cursor = Cursors.Default
                        errMsg = "The Preferred DNS Server must be a valid IP Address or left blank."
                        MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Preferred DNS")
                        txtPreDNS.Focus()
                    End If
                End If
            End If

            If OK Then
                'Get the alternate DNS value
                tempStr = Trim(txtAltDNS.Text)

                If Not String.IsNullOrWhiteSpace(tempStr) Then
                    If ValidIPString(tempStr) Then
                        tempStr = FixIP(tempStr)
                        txtAltDNS.Text = tempStr
                        baseRec.DNS2 = tempStr
                    Else
                        OK = False
                        Me.Cursor = Cursors.Default
                        errMsg = "The Alternate DNS Server must be a valid IP Address or left blank."
                        MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Alternate DNS")
                        txtAltDNS.Focus()
                    End If
                End If
            End If

            'Set the description after one more pass with the fix function.
            If OK Then
                tempStr = FixStringForTool(txtDesc.Text)
                txtDesc.Text = tempStr

                ' A blank description skips the uniqueness check and is not assigned to the
                ' record.
                If Not String.IsNullOrWhiteSpace(tempStr) Then
                    ' The current ID is passed so that this subnet's own description is not
                    ' counted as a duplicate. For a new subnet the ID is 0.
                    If dbAccess.Subnets_DescUnique(tempStr, m_SubnetID) Then
                        baseRec.Description = tempStr
                    Else
                        OK = False
                        Me.Cursor = Cursors.Default
                        errMsg = "This description is already in use by another subnet."
                        MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Duplicate Description")
                        txtDesc.Focus()
                    End If
                End If
            End If

            If OK Then
                'Set the subnet ID and add the subnet if needed.
                If m_SubnetID > 0 Then
                    ' If a valid ID is present, one is already assigned
                    baseRec.SubnetID = m_SubnetID
                Else
                    ' A new subnet gets its ID here, before the ranges are built, because each
                    ' range record carries it.
                    baseRec.SubnetID = dbAccess.Subnets_GetNextID
                    If baseRec.SubnetID <= 0 Then
                        OK = False
                        Me.Cursor = Cursors.Default
                        errMsg = "Failed to obtain an ID for this subnet."
                        MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If
            End If

            ' When ranges did not change, the ranges list stays empty and the stored ranges are
            ' left untouched by the transaction below.
            If OK And m_RangeChanged Then
                'At this point we have a valid and available subnet object.
                'If ranges are present, we must update them with the ID.
                If dg1.RowCount > 0 Then
                    'Get the range parts.
                    i = 1
                    CheckPorts = Me.GetAvailRangePorts

                    'Get all existing IP ranges for the subnet.
                    For Each CurrRow As DataGridViewRow In dg1.Rows
                        RangeRec = New dbIPRange
                        RangeRec.SubnetID = baseRec.SubnetID
                        ' RangeIDs run 1, 2, 3 in grid order, which is sorted by lower address.
                        RangeRec.RangeID = i

                        'Get the Min and Max values.
                        RangeRec.MinAddress = CType(CurrRow.Cells(Me.colLower.Index).Tag, UInt32)
                        ' Flags for port columns that are not available are not read from the grid
                        ' and are left unassigned on the record.
                        RangeRec.MaxAddress = CType(CurrRow.Cells(Me.colUpper.Index).Tag, UInt32)

                        'Only save values for ports that can be checked.
                        If CheckPorts.Primary Then
                            RangeRec.ScanPrimary = CBool(CurrRow.Cells(Me.colPrimary.Index).Value)
                        End If

                        If CheckPorts.Router Then
                            RangeRec.ScanRouter = CBool(CurrRow.Cells(Me.colRouter.Index).Value)
                        End If

                        If CheckPorts.Secondary Then
                            RangeRec.ScanSecondary = CBool(CurrRow.Cells(Me.colSecond.Index).Value)
                        End If

                        ' One invalid row stops the whole save. The user must repair or delete it
                        ' first.
                        If netData.RangeIsValid(RangeRec) Then
                            ranges.Add(RangeRec)
                            i = i + 1
                        Else
                            OK = False
                            Me.Cursor = Cursors.Default
                            errMsg = "IP Ranges exist that are invalid for this subnet."
                            MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid IP Ranges")
                            Exit For
                        End If
                    Next
                End If
            End If

            If OK Then
                'Check if any items are modified in the current subnet record.
                '  If so, we need to check for a subnet match and
                '  flag the active flag change for the deviceList update.  
                If m_SubnetID = 0 Then
                    ' A new subnet always counts as both an identity change and an update-required
                    ' change.
                    IdentChanged = True
                    UUChanged = True
                ElseIf Not dbAccess.Subnets_GetItem(origSubRec, m_SubnetID) Then
                    OK = False
                    Me.Cursor = Cursors.Default
                    errMsg = "Failed to obtain current settings.  Data cannot be saved."
                    MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                Else
                    'Check the state of the update required and unique values.
                    If baseRec.Active <> origSubRec.Active Then UUChanged = True

                    'Check when the IP parameters are modified.
                    '  Double checking because IDs can match if changes are made
                    '  in the tool which are not visible and do not change the 
                    '  legacy keys.
                    If baseRec.Subnet <> origSubRec.Subnet Or baseRec.NetMask <> origSubRec.NetMask Then
                        ' Legacy values are copied to the new record only while the address and
                        ' mask are unchanged. Changing either leaves them off the saved record.
                        IdentChanged = True
                    ElseIf Not String.IsNullOrWhiteSpace(origSubRec.LegacySubnet) Then
                        'The original record has the legacy values set.  Make sure
                        '  we carry them over to the base subnet object.
                        baseRec.LegacySubnet = origSubRec.LegacySubnet
                        baseRec.LegacySeqNum = origSubRec.LegacySeqNum
                    End If   '(Check subnet/mask change)
                End If   '(Check for record found)
            End If

            If OK Then
                'We may need to warn the user if we are renameing an existing subnet
                '  to a name that exists, as that name is not unique
                ' and may have unintended consequences
                If IdentChanged AndAlso dbAccess.Subnets_Exists(m_SubnetID, baseRec.Subnet, baseRec.NetMask) Then
                    Dim response As MsgBoxResult
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    errMsg = "A subnet with this Network Address and Subnet Mask already exists.  Do you want to continue?"
                    response = MsgBox(errMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Duplicate Subnet")
                    If response = MsgBoxResult.Yes Then
                        'Ok
                        errMsg = String.Empty
                        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                    Else
                        'No, we don't want to save
                        OK = False
                        ' When the user declines, errMsg keeps the question text, so the Finally
                        ' block does not add a generic error.
                        txtAddress.Focus()
                    End If
                End If
            End If

            If OK AndAlso m_RangeChanged Then
                'A big address range is needed to increase the size of the 
                'update pool which has a large performance impact.  Warn
                'the user of that impact if they are adding a large range set
                'to the subnet.  If deleting, this won't matter as much.
                baseRec.DefinedRanges = ranges
                tempLong = baseRec.TotalDefinedAddresses
                ' Warns only when the total exceeds ADDRESS_WARN_COUNT and also exceeds the count
                ' loaded with the form, so shrinking or keeping a large set saves silently. With
                ' 254 addresses loaded, raising the total to 4094 asks first; cutting an existing
                ' 4094 down to 3000 does not.
                If tempLong > ADDRESS_WARN_COUNT And tempLong > m_OrigAddrCount Then
                    Dim response As MsgBoxResult
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    errMsg = "A large number of IP Addresses is defined for this subnet which might affect tool performance.  Do you want to continue?"
                    response = MsgBox(errMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Large Ranges Detected")
                    If response = MsgBoxResult.Yes Then
                        'Ok
                        errMsg = String.Empty
                        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                    Else
                        'No, we don't want to save
                        OK = False
                    End If
                End If
            End If

            'Update the database
            If OK Then
                ' The subnet row and its ranges are written together, and any failure rolls back
                ' both.
                If Not dbAccess.Transaction_Begin(TransID) Then
                    OK = False
                Else
                    If OK Then
                        'Update the subnet settings.
                        If Not dbAccess.Subnets_AddEdit(baseRec) Then OK = False
                    End If

                    If OK AndAlso m_RangeChanged Then
                        'Remove all previous range info if any exists and
                        '  a previous range exists.
                        If m_SubnetID > 0 Then
                            ' Ranges are replaced wholesale: the old rows are deleted and the full
                            ' grid is inserted. An emptied grid therefore leaves the subnet with
                            ' no ranges.
                            If Not dbAccess.IPRanges_DeleteAllForSubnet(m_SubnetID) Then
                                OK = False
                            End If
                        End If
                        If OK Then
                            'Add the current set of ranges to the database
                            If ranges.Count > 0 Then
                                If Not dbAccess.IPRanges_Add(ranges) Then
                                    OK = False
                                End If
                            End If
                        End If
                    End If

                    If Not OK Then
                        dbAccess.Transaction_Rollback()
                    Else
                        SaveData = dbAccess.Transaction_Commit()

                        If SaveData Then
                            ' The caller reads this through IdentityChanged. A range change alone
                            ' is enough to set it.
                            If IdentChanged Or UUChanged Or m_RangeChanged Then
                                Me.IdentityChanged = True
                            End If

                            Me.SetChangedState(False)
                            Me.ResultObj = baseRec
                        End If

                        ' The lookup is cleared after any commit attempt, including a failed one.
                        frmMaine.DefInstance.ClearSubnetLookup()
                    End If
                End If
            End If

        Catch ex As Exception
            ' Returning from Catch still runs the Finally block, which shows the generic error if
            ' no specific message was shown.
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
            Return SaveData
        Finally
            'Translate the save data state to a changed state state.
            '  If saved, no need for changes.
            '  If not saved and no error, show a generic error.
            '  If not saved and error, allow the error message to show.
            '  Reset the cursor.
            If SaveData Then
                Me.SetChangedState(False)
            ElseIf String.IsNullOrWhiteSpace(errMsg) Then
                Me.Cursor = Cursors.Default
                errMsg = "Errors occurred and the subnet data could not be saved at this time."
                MsgBox(errMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
            End If

            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' OK + Modify Devices needs an active subnet and at least one loaded box. An inactive subnet
    ''' is shown in red.
    ''' </summary>
    Private Sub SetActiveProperties()
        Try
            If Me.chkActive.Checked Then
                chkActive.ForeColor = SystemColors.ControlText
                cmdOKModify.Enabled = m_AnyLoadedBoxes

            Else
                chkActive.ForeColor = Color.Red
                cmdOKModify.Enabled = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetChangedState(ByVal NewState As Boolean)
        Me.SetChangedState(NewState, False)
    End Sub

    Private Sub SetChangedState(ByVal NewState As Boolean, ByVal ForRanges As Boolean)
        ' SaveData writes ranges only when m_RangeChanged is set, so every edit that can affect
        ' ranges must pass ForRanges True.
        m_InfoChanged = NewState

        If ForRanges Or Not NewState Then
            'The range state is only set for range changes, but is always cleared.
            m_RangeChanged = NewState
        End If
    End Sub

    ''' <summary>
    ''' The warning icon is shown whenever either DNS field has text, and its tooltip carries the
    ''' explanation.
    ''' </summary>
    Private Sub SetDNSMessageState()
        Dim HasDNSErr As Boolean = False

        Try
            If Not String.IsNullOrWhiteSpace(Me.txtPreDNS.Text) Then
                HasDNSErr = True
            ElseIf Not String.IsNullOrWhiteSpace(Me.txtAltDNS.Text) Then
                HasDNSErr = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.pbDNSInfo.Visible = HasDNSErr
        End Try
    End Sub

    ''' <summary>
    ''' Port columns appear only when the override is checked, and then only for ports checked on
    ''' the subnet. Fill weights are relative: with no port column the upper column gets 199 against
    ''' 100. Each visible port column takes 33 off, so with all three shown it is 100 against 100.
    ''' On error both return to 100.
    ''' </summary>
    Private Function SetPortStates() As Boolean
        Dim retVal As Boolean
        Dim LowFill As Integer = 100
        Dim HighFill As Integer = 199
        Dim Pri As Boolean, Rot As Boolean, Sec As Boolean
        Try
            retVal = True

            Pri = Me.chkPrimary.Checked
            Rot = Me.chkRouter.Checked
            Sec = Me.chkSecondary.Checked

            If Not Pri And Not Rot And Not Sec Then
                'No ports selected.  Hide the port setting flag.
                Me.chkUseRangePorts.Visible = False
                Me.colPrimary.Visible = False
                Me.colRouter.Visible = False
                Me.colSecond.Visible = False
            Else
                'Some ports are selected.  Make the option available
                '  to enable range settings on the ranges.
                Me.chkUseRangePorts.Visible = True

                If Not Me.chkUseRangePorts.Checked Then
                    Me.colPrimary.Visible = False
                    Me.colRouter.Visible = False
                    Me.colSecond.Visible = False
                Else
                    'If activated, show the columns.
                    Me.colPrimary.Visible = Pri
                    Me.colRouter.Visible = Rot
                    Me.colSecond.Visible = Sec

                    'Adjust the percentage for each visible column
                    If Pri Then HighFill -= 33

                    If Rot Then HighFill -= 33

                    If Sec Then HighFill -= 33
                End If
            End If

            'Update the column fill weight percentages
        Catch ex As Exception
            retVal = False
            LowFill = 100
            HighFill = 100
            Trace.WriteLine(ex.ToString)
        Finally
            Me.colLower.FillWeight = LowFill
            Me.colUpper.FillWeight = HighFill
        End Try
        Return retVal
    End Function

    Private Sub SetToolTips()
        Try
            ' Setup the DNS failover ToolTip
            ' The tool tip information for the warning is pulled from main to ensure
            '  that the text is always consistent
            ToolTip1.SetToolTip(Me.pbDNSInfo, GetDNSToolTip)
            ' 10000 ms keeps the longer tooltips on screen for ten seconds.
            ToolTip1.AutoPopDelay = 10000
            Dim MsgStr As String = "This option should only be enabled if there are problems" & vbCrLf & _
                "detecting UTM Router devices using multicast."
            ToolTip1.SetToolTip(Me.chkRouter, MsgStr)
            MsgStr = "This option should only be enabled if there are problems" & vbCrLf & _
                "detecting PC based devices using multicast."
            ToolTip1.SetToolTip(Me.chkSecondary, MsgStr)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdAddMax.Image = My.Resources.GreenPlusLarge
                cmdEditMax.Image = My.Resources.PencilLarge
                cmdRepair.Image = My.Resources.ErrorInfoLarge
                cmdLegacy.Image = My.Resources.RecycleLarge
                pbDNSInfo.Image = My.Resources.WarningLarge
            Else
                cmdAddMax.Image = My.Resources.GreenPlusSmall
                cmdEditMax.Image = My.Resources.PencilSmall
                cmdRepair.Image = My.Resources.ErrorInfoSmall
                cmdLegacy.Image = My.Resources.RecycleSmall
                pbDNSInfo.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SortRangeList()
        Try
            dg1.Sort(Me.colLower, System.ComponentModel.ListSortDirection.Ascending)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' m_NetData is rebuilt first because the range controls and row validation both read it.
    ''' Returns False when there is no usable network.
    ''' </summary>
    Private Function UpdateNetworkData() As Boolean
        Dim retVal As Boolean

        Try
            retVal = True
            m_NetData = Me.GetNetworkData()

            If m_NetData Is Nothing Then
                retVal = False
            End If

            If Not Me.UpdateRangeControls() Then
                retVal = False
            End If

            If Not ValidateRangeList() Then
                retVal = False
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return retVal
    End Function

    Private Function UpdateRangeControls() As Boolean
        Dim retVal As Boolean
        Dim msgStr As String = "Max Range : Unknown - ( 0 Addresses )"
        Dim MinAddr As String
        Dim MaxAddr As String
        Dim tempVal As Long

        Try
            retVal = True

            'Start by clearing out the input fields.
            Me.txtLower.Text = ""
            Me.txtUpper.Text = ""

            If m_NetData Is Nothing Then
                'No valid network base address, so disable the range add controls.
                retVal = False
            ElseIf m_NetData.MinRangeValue > m_NetData.MaxRangeValue Then
                'No valid network range, so disable the range add controls.
                retVal = False
            Else
                'If we have a valid network range, put the values in the input fields.
                MinAddr = Nortavio.Common.IPSupport.UInt32ToIPString(m_NetData.MinRangeValue)
                MaxAddr = Nortavio.Common.IPSupport.UInt32ToIPString(m_NetData.MaxRangeValue)
                'If we have a valid range, get the range of values.
                tempVal = CType(m_NetData.MaxRangeValue - m_NetData.MinRangeValue, Long)
                ' The inclusive +1 is added after the value is held as a Long.
                tempVal += 1
                msgStr = String.Format("Max Range : {0} - {1} - ( {2} Addresses )", MinAddr, MaxAddr, tempVal)
            End If

        Catch ex As Exception
            retVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.lblMaxRange.Text = msgStr
            Me.cmdAdd.Enabled = retVal
            Me.cmdAddMax.Enabled = retVal
            Me.cmdEditMax.Enabled = retVal
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Pushes the saved mask, gateway and DNS servers into the static network records of devices on
    ''' this subnet, and flags those devices for update. The subnet is read back from the database,
    ''' so the values applied are the committed ones, not what is on screen. An ID of 0 or less
    ''' returns True without doing anything.
    ''' </summary>
    Private Function UpdateSettingsInDevices(ByVal SavedSubnetID As Integer) As Boolean
        Dim MacNum As String = ""
        Dim EditIP As String = ""
        Dim UpdateIP As dbIPItem
        Dim RefreshNeeded As Boolean
        Dim ConflictFound As Boolean
        Dim SettingsChanged As Boolean
        Dim OK As Boolean
        Dim Index As Integer
        Dim curNetmask As String
        Dim curGateway As String
        Dim curPriDns As String
        Dim curSecDns As String
        Dim TransID As String = ""
        Dim ListModified As List(Of String)
        Dim UpdateList As List(Of dbIPItem)
        Dim curSubnet As dbSubnet = Nothing
        Dim updateSubnet As dbSubnet = Nothing
        Dim netList As List(Of dbNetwork) = Nothing
        Dim subList As List(Of dbSubnet) = Nothing

        Try
            OK = True
            ConflictFound = False

            'Must have a valid subnet index
            If SavedSubnetID <= 0 Then
                ' Returns True, so no failure message is shown when there is no saved ID.
                Return OK
            End If

            Me.Cursor = Cursors.WaitCursor

            'Get the current subnet object.
            If Not dbAccess.Subnets_GetItem(updateSubnet, SavedSubnetID) Then
                OK = False
            ElseIf Not updateSubnet.Active Then
                ' An inactive subnet is not pushed, and this path ends with the generic failure
                ' message.
                OK = False
            ElseIf Not updateSubnet.ComputeAddressValues() Then
                OK = False
            Else
                'Get the values to modify static devices with.
                curNetmask = updateSubnet.NetMask
                curGateway = updateSubnet.Gateway
                curPriDns = updateSubnet.DNS1
                curSecDns = updateSubnet.DNS2

                'Inform the user that we cannot update the settings if the 
                '  gateway is not on the subnet.
                If Not String.IsNullOrWhiteSpace(curGateway) AndAlso _
                    Not updateSubnet.AddressOnSubnet(curGateway) Then

                    ' ConflictFound suppresses the generic failure message, because this message
                    ' already explains the cause.
                    OK = False
                    ConflictFound = True
                    MsgBox("Settings could not be modified because the gateway is not " & _
                           "a valid address on this subnet.", MsgBoxStyle.OkOnly Or _
                                                                MsgBoxStyle.Exclamation, _
                                                                "Data Error")
                End If

                If OK Then
                    If Not dbAccess.Network_GetForStaticChange(netList) Then
                        OK = False
                    ElseIf netList.Count > 0 Then
                        ListModified = New List(Of String)
                        UpdateList = New List(Of dbIPItem)

                        If Not dbAccess.Transaction_Begin(TransID) Then
                            OK = False
                        Else
                            For Each NetRec As dbNetwork In netList
                                ' Each device has its own Try, so one failure does not stop the
                                ' others. All of them share one transaction.
                                Try
                                    SettingsChanged = False
                                    RefreshNeeded = False
                                    MacNum = NetRec.MacNum
                                    EditIP = NetRec.EditIP

                                    If Not updateSubnet.AddressOnSubnet(EditIP) Then
                                        'Do not update the device in any way
                                        '  if the address is not valid for this station.
                                    Else
                                        'Get the subnet that the device is on
                                        curSubnet = dbAccess.Subnets_FindForAddress(EditIP, True, subList)

                                        ' An address can match more than one subnet. Devices are
                                        ' changed only when this subnet is the one
                                        ' Subnets_FindForAddress returns for the address.
                                        If curSubnet IsNot Nothing AndAlso _
                                           curSubnet.SubnetID = SavedSubnetID Then

                                            'If any of the settings changed, and the stored record is different 
                                            '  from the updated record, update the settings.
                                            If (NetRec.NetMask <> curNetmask) Or (NetRec.Gateway <> curGateway) Then
                                                SettingsChanged = True
                                                NetRec.NetMask = curNetmask
                                                NetRec.Gateway = curGateway
                                            End If

                                            If (NetRec.DNS1 <> curPriDns) Or (NetRec.DNS2 <> curSecDns) Then
                                                'Ignore for devices that don't support DNS
                                                Index = dbAccess.Boxes_GetDeviceType(MacNum)
                                                ' A device of unknown type (Index below 0) keeps its
                                                ' DNS values, the same as a type that ignores DNS.
                                                If Index >= 0 AndAlso Not DEVINFO(Index).IgnoresDNS Then
                                                    SettingsChanged = True
                                                    NetRec.DNS1 = curPriDns
                                                    NetRec.DNS2 = curSecDns
                                                End If
                                            End If

                                            ' A device is flagged for update only after its edit
                                            ' has been written.
                                            If SettingsChanged AndAlso dbAccess.Network_UpdateBasicEdit(NetRec) Then
                                                RefreshNeeded = True

                                                'Set the update required state as True.
                                                dbAccess.Boxes_SetUpdateRequired(True, MacNum)
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    OK = False
                                    Trace.WriteLine(ex.ToString)
                                Finally
                                    ' A device whose settings changed but whose write failed or
                                    ' threw goes to the conflict list shown after commit. The run
                                    ' is then reported as not OK.
                                    If RefreshNeeded Then
                                        ListModified.Add(MacNum)
                                    Else
                                        If SettingsChanged Then
                                            OK = False
                                            UpdateIP = New dbIPItem
                                            UpdateIP.MacNum = MacNum
                                            UpdateIP.IPAddr = EditIP
                                            UpdateList.Add(UpdateIP)
                                        End If
                                    End If
                                End Try
                            Next NetRec

                            ' The device list is refreshed and conflicts are shown only after a
                            ' successful commit.
                            If Not dbAccess.Transaction_Commit Then
                                OK = False
                            Else
                                If ListModified.Count > 0 Then
                                    Me.AnyDeviceModified = True
                                    frmMaine.DefInstance.SetListUpdateRequired(True, ListModified)
                                End If

                                If UpdateList.Count > 0 Then
                                    Me.Cursor = Cursors.Default
                                    Dim UpdateConflicts As New frmIPConflicts
                                    UpdateConflicts.ShowIPError = True
                                    UpdateConflicts.IPConflicts = UpdateList

                                    UpdateConflicts.ShowDialog()
                                    UpdateConflicts.Dispose()
                                    ' Marks the conflict dialog as the explanation, so the generic
                                    ' message is not added.
                                    ConflictFound = True
                                End If
                            End If   '(Transaction_Commit)
                        End If   '(Transaction_Begin)
                    End If   '(Update Network List cal/count)
                End If   '(Gateway check)
            End If   '(Subnet lookup worked)

        Catch ex As Exception
            OK = False
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            If Not OK And Not ConflictFound Then
                MsgBox("Settings could not be modified in all applicable static devices.", _
                                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                                    "Data Error")
            End If
        End Try
        Return OK
    End Function

    ''' <summary>
    ''' Recolors every row, totals the addresses, and shows Repair when any row needs it. Rows with
    ''' a zero or reversed end are fully red and left out of the total. Rows outside the subnet are
    ''' red only on the bad end and are still counted. Without usable network data, only zero and
    ''' reversed rows are flagged.
    ''' </summary>
    Private Function ValidateRangeList() As Boolean
        Dim ListCount As Long
        Dim SubMin As UInt32
        Dim SubMax As UInt32
        Dim RowMin As UInt32
        Dim RowMax As UInt32
        Dim RowCount As Long
        Dim retVal As Boolean
        Dim RepairNeeded As Boolean
        Dim TestSub As Boolean

        Try
            retVal = True
            RepairNeeded = False
            ListCount = 0

            dg1.SuspendLayout()

            'Check the range of each row against any defined
            '  subnet range.
            If m_NetData IsNot Nothing Then
                'Get the current subnet min/max values.
                SubMin = m_NetData.MinRangeValue
                SubMax = m_NetData.MaxRangeValue

                If SubMin <= SubMax Then
                    'We have useable network data.
                    TestSub = True
                End If
            End If

            'Check all the rows in the collection.
            For Each CurrRow As DataGridViewRow In dg1.Rows
                ' Every cell starts from the default style, so a row fixed since the last pass
                ' loses its red color.
                Dim CurrCellStyle As DataGridViewCellStyle = dg1.DefaultCellStyle
                Dim HiCellStyle As DataGridViewCellStyle = dg1.DefaultCellStyle

                Try
                    RowMin = CType(CurrRow.Cells(Me.colLower.Index).Tag, UInt32)
                    RowMax = CType(CurrRow.Cells(Me.colUpper.Index).Tag, UInt32)

                    'Test the row to see if we can shade the cells for error values.
                    'A row value is not valid when it is zero, when the ends are
                    '  reversed, or when it is outside the network minimum and
                    '  maximum address values.
                    If RowMin = 0 Or RowMax = 0 Or RowMin > RowMax Then
                        RepairNeeded = True
                        CurrCellStyle = m_ErrorCellStyle
                        HiCellStyle = m_ErrorCellStyle
                    Else
                        'Process the subnet min/max range if possible.
                        If TestSub Then
                            'Mark the Min value invalid when outside the range.
                            If RowMin < SubMin Or RowMin > SubMax Then
                                RepairNeeded = True
                                CurrCellStyle = m_ErrorCellStyle
                            End If

                            'Mark the Max value invalid when outside the range.
                            If RowMax < SubMin Or RowMax > SubMax Then
                                RepairNeeded = True
                                HiCellStyle = m_ErrorCellStyle
                            End If
                        End If

                        'Add the range to the total number of addresses in the grid.
                        RowCount = CType((RowMax - RowMin), Long)
                        ' Ends are inclusive, so .10–.20 counts 11 and a single address counts 1.
                        RowCount += 1
                        ListCount += RowCount
                    End If   '(Range check and single address Adjust)
                Catch ex As Exception
                    'The methods used in this sub do not add or change
                    '  rows in the collection.  Any errors should only
                    '  allow focus on the current row being processed
                    '  and subsequent row processing can continue.
                    retVal = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    CurrRow.Cells(Me.colLower.Index).Style = CurrCellStyle
                    CurrRow.Cells(Me.colUpper.Index).Style = HiCellStyle
                End Try
            Next

        Catch ex As Exception
            'Could fail to get the current settigns or be thrown
            '  while adding rows to the list.
            retVal = False
            Trace.WriteLine(ex.ToString)

        Finally
            dg1.ResumeLayout()

            'Hide the count label if the validation process was not complete.
            Me.lblCount.Visible = retVal
            Me.lblCount.Text = String.Format("Total Addresses : {0}", ListCount)
            Me.cmdRepair.Visible = RepairNeeded

            'Set the count after the first full load.  This allows us to skip the
            '  large subnet warnings when deleting a range.
            If m_FirstLoad Then m_OrigAddrCount = ListCount
        End Try
        Return retVal
    End Function

    '--------------------------------------------------------------------------
    '- Subnet Network IP address and Mask helper class
    '--------------------------------------------------------------------------
    Private Class NetworkData
        ''' <summary>
        ''' Network, mask and broadcast of the entered subnet, plus the usable host range as UInt32
        ''' values. GetNetworkData only returns instances whose MinRangeValue is not above
        ''' MaxRangeValue.
        ''' </summary>
        Public Property BaseAddr As IPAddress
        Public Property MaskAddr As IPAddress
        Public Property BroadAddr As IPAddress

        Public Property CIDR As Integer = 0

        Public Property BaseValue As UInt32 = 0
        Public Property BroadValue As UInt32 = 0
        Public Property MinRangeValue As UInt32 = 0
        Public Property MaxRangeValue As UInt32 = 0

        ''' <summary>
        ''' Both ends must lie within the usable host values, and the lower end may not exceed the
        ''' upper.
        ''' </summary>
        Public Function RangeIsValid(ByVal Rec As dbIPRange) As Boolean
            Dim retVal As Boolean

            If Rec IsNot Nothing Then
                If Rec.MinAddress <= Rec.MaxAddress AndAlso _
                    Rec.MinAddress >= MinRangeValue And Rec.MinAddress <= MaxRangeValue AndAlso _
                    Rec.MaxAddress >= MinRangeValue And Rec.MaxAddress <= MaxRangeValue Then
                    retVal = True
                End If
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Inclusive at both ends, so the network and broadcast values fall outside.
        ''' </summary>
        Public Function ValueInRange(ByVal value As UInt32) As Boolean
            Dim retval As Boolean

            If value >= MinRangeValue And value <= MaxRangeValue Then
                retval = True
            End If
            Return retval
        End Function
    End Class

    ''' <summary>
    ''' All three flags default to False.
    ''' </summary>
    Private Class PortFlags
        Public Property Primary As Boolean
        Public Property Router As Boolean
        Public Property Secondary As Boolean
    End Class

End Class
