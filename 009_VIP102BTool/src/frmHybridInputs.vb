' Edits the hybrid-style input settings of one box, identified by MacNum. There is one tab per
' input, a function combo, and one auxiliary field (audio group, relay or set-system-time) shown
' according to the chosen function. LoadData reads the box record to learn its device type, input
' style and features, builds the tabs and lists when asked, then loads the selected input's record
' through LoadHybridData. SaveData validates with VerifyData and writes the record inside a
' database transaction. Switching tabs saves the current input on Deselecting and loads the new
' one on SelectedIndexChanged, while Apply saves and Cancel reloads. m_IgnoreClicks suppresses
' change events during these programmatic loads, m_InfoChanged gates saving, and the shared last
' box and last input let a reopened form return to the same tab.
Imports System.Text
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Friend Class frmHybridInputs

    'This module handles inputs that are the hybrid style. This style has the following features:
    '   - There are just a few known functions for these inputs.
    '   - Several of the functions require an Audio Group.

    Private Enum GroupTypes
        ''' <summary>
        ''' NotUsed hides the group combo, Allowed shows it but VerifyData does not demand a choice,
        ''' and Required makes VerifyData reject an empty group when real groups exist.
        ''' </summary>
        NotUsed
        Allowed
        Required
    End Enum

    ''' <summary>
    ''' Marks that no tab is selected; HaveValidInput treats any m_InputNum above it as a usable
    ''' zero-based input index.
    ''' </summary>
    Private Const NO_INPUT As Integer = -1

    ''' <summary>
    ''' Shared across all instances of the form, so the next form opened for the same box can
    ''' restore the last tab. InitializeTabs compares against it before LoadData overwrites it in
    ''' its Finally block.
    ''' </summary>
    Private Shared m_LastMacNum As String = ""
    ''' <summary>
    ''' Zero-based input index last selected, updated by every SetCurrentInput call and reused only
    ''' when it is within the new tab count.
    ''' </summary>
    Private Shared m_LastInput As Integer = 0

    Private m_MacNum As String = ""
    ''' <summary>
    ''' Zero-based index of the input being edited, equal to the selected tab index, or NO_INPUT.
    ''' </summary>
    Private m_InputNum As Integer = NO_INPUT
    ''' <summary>
    ''' Reset to 0 at the start of every LoadData, so a failed box lookup leaves no stale device
    ''' type.
    ''' </summary>
    Private m_DevType As Integer
    ''' <summary>
    ''' True only when the device and its version support setting the system time; while it is
    ''' False, FuncUsesSysTime returns False for every function.
    ''' </summary>
    Private m_SetSysTimeVal As Boolean

    ''' <summary>
    ''' The function-number checks in FuncGroupType, FuncUsesRelay and FuncUsesSysTime all depend on
    ''' this style.
    ''' </summary>
    Private m_InputStyle As DeviceEnums.InputStyles

    ''' <summary>
    ''' Set only through SetChangedState; SaveData returns success without writing anything while it
    ''' is False.
    ''' </summary>
    Private m_InfoChanged As Boolean = False

    'If this is true then this code will ignore click events so that they don't interfere with
    '   the loading of the Form.
    Private m_IgnoreClicks As Boolean = False

    ''' <summary>
    ''' Tracks the current scaling factor so tab sizes and button images follow form scaling.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    'For some underlying reason, when the form is scaled the imagelist changed are lost.
    '   So we have to save their state and set them again after the form is scaled
    '   in order for the new images to be used.
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' Base scaling runs first so the scaler records the factor that was actually applied,
            ' then the button images are reassigned for the new scale.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmHybridInputs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Suppress change events while the controls are positioned and filled; Finally
            ' re-enables them even if loading fails.
            m_IgnoreClicks = True

            'Line up the auxiliary fields with the relay number fields.
            lblGroupID.Top = lblRelayNum.Top
            ' Group, relay and system time fields share one position because SetFunctionControls
            ' shows at most one of them.
            cboGroupID.Top = cboRelayNum.Top
            lblSetSysTime.Top = lblRelayNum.Top
            dtpSetSysTime.Top = cboRelayNum.Top

            ' Clear pending changes and hide the panels before loading; SetMainControlStates shows
            ' the panels again only when the box has inputs.
            SetChangedState(False)
            HideAllControls()
            ' True builds the tabs and all lists, not just the current input's values.
            LoadData(True)
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because LoadData uses it as the key for the box, its
    ''' groups and its hybrid input records.
    ''' </summary>
    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ' The Boolean result is not needed here because ApplyChanges shows its own message
            ' when saving fails.
            ApplyChanges()
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Reloading the current input from the database discards unsaved edits, and LoadData
            ' clears the changed state in its Finally block.
            LoadData(False)
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Sub cboFunction_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFunction.SelectedIndexChanged
        Try
            ' Programmatic selection changes during loading must not count as user edits.
            If m_IgnoreClicks = True Then Exit Sub

            ' Show the auxiliary field for the new function before flagging the change, so the
            ' user sees what else must be filled in.
            SetFunctionControls()
            SetChangedState(True)
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for every auxiliary field: any user edit enables Apply and Cancel and lets
    ''' SaveData write.
    ''' </summary>
    Private Sub SetInfoChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboGroupID.SelectedIndexChanged, _
        cboRelayNum.SelectedIndexChanged, dtpSetSysTime.ValueChanged
        Try
            If m_IgnoreClicks = True Then Exit Sub

            SetChangedState(True)
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Dim Aborted As Boolean
        Try
            If m_IgnoreClicks = True Then Exit Sub

            ' Deselecting fires before the new tab becomes selected, so m_InputNum still refers to
            ' the old input when it is saved here.
            If SaveData(Aborted) = False Then
                ' Aborted reports that VerifyData already showed a message, so the tab change is
                ' cancelled without a second prompt and the user stays on the invalid input.
                If Aborted = True Then
                    e.Cancel = True
                Else
                    'if the data cannot be saved and we are not forcibly aborting a TextBox field
                    If MsgBox("The data for the current input could not be saved.  Do you want to continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
                        'cancel the tab changed event
                        e.Cancel = True
                    End If
                End If
            End If
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If m_IgnoreClicks = True Then Exit Sub

            ' SetCurrentInput inside LoadData picks up the newly selected tab index; False skips
            ' rebuilding the tabs and lists.
            LoadData(False)
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim Result As Boolean
        Dim Aborted As Boolean

        Try
            ' Aborted is True when VerifyData already reported the problem, so the generic message
            ' appears only for other failures, such as a failed database write.
            Result = SaveData(Aborted)
            If Result = False And Aborted = False Then
                MsgBox("The data for the current input could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            ApplyChanges = Result
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
            ApplyChanges = Result
        End Try
    End Function

    Private Function FillFunctionList() As Boolean
        Try
            cboFunction.BeginUpdate()

            cboFunction.Items.Clear()

            Dim ThisFunc As Integer
            Dim ThisDesc As String

            ' Function numbers come from the device table for this device type; a null or empty
            ' list leaves the combo empty but still returns True.
            Dim FuncList As List(Of Integer) = DEVINFO.GetHybridInputFunctions(m_DevType)
            If FuncList IsNot Nothing AndAlso FuncList.Count > 0 Then
                For Each ThisFunc In FuncList
                    ThisDesc = DeviceInfo.GetInputFunctionDesc(m_InputStyle, ThisFunc)

                    ' Functions with no description for the current input style are left out, so
                    ' the combo may hold fewer entries than the device table.
                    If ThisDesc.Length > 0 Then
                        ' Each item keeps the function number as its value, which
                        ' SelectComboByValue and the later DirectCast reads rely on.
                        cboFunction.Items.Add(New clsItemForList(ThisFunc, ThisDesc))
                    End If
                Next
            End If

            FillFunctionList = True
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
            FillFunctionList = False
        Finally
            ' EndUpdate sits in Finally so the combo repaints even when filling fails.
            cboFunction.EndUpdate()
        End Try
    End Function

    Private Function FillGroupsList(ByVal HasScope As Boolean) As Boolean
        Dim Result As Boolean
        Dim Boxes As List(Of dbGroup) = Nothing
        Dim ThisBox As dbGroup

        Try
            Result = True

            cboGroupID.BeginUpdate()

            cboGroupID.Items.Clear()

            ' The blank first entry means no group. VerifyData therefore counts real groups as
            ' Items.Count greater than 1, and LoadHybridData selects this entry by default.
            cboGroupID.Items.Add(New clsItemForStrList("", ""))

            ' Without a box key there are no groups to read, so only the blank entry remains and
            ' the call reports failure.
            If m_MacNum.Length = 0 Then
                Result = False
            ElseIf dbAccess.Groups_GetByBox(m_MacNum, Boxes) = False Then
                Result = False
            Else
                For Each ThisBox In Boxes
                    ' Without scope support, only groups whose ScopeID is 0 are listed; with scope
                    ' support every group of the box is listed.
                    If HasScope Or (HasScope = False And ThisBox.ScopeID = 0) Then
                        cboGroupID.Items.Add(New clsItemForStrList(ThisBox.GroupID, ThisBox.ToString))
                    End If
                Next
            End If

            FillGroupsList = Result
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
            FillGroupsList = False
        Finally
            cboGroupID.EndUpdate()
        End Try
    End Function

    Private Function FillRelayList(ByVal NumRelays As Integer) As Boolean
        Dim I As Integer

        Try
            cboRelayNum.BeginUpdate()

            cboRelayNum.Items.Clear()

            ' Relays are listed one-based for display while the stored RelayNum is zero-based.
            ' LoadHybridData adds 1 and SaveData subtracts 1, so a stored 0 shows as 1.
            If NumRelays > 0 Then
                For I = 1 To NumRelays
                    cboRelayNum.Items.Add(I)
                Next
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboRelayNum.EndUpdate()

            ' Selecting the first relay in Finally gives the combo a value even when filling
            ' failed part way.
            If cboRelayNum.Items.Count > 0 Then cboRelayNum.SelectedIndex = 0
        End Try
    End Function

    Private Function FuncGroupType(ByVal InputFunction As Integer) As GroupTypes
        ' Default for any style or function not matched below, including every ClockGW function.
        FuncGroupType = GroupTypes.NotUsed
        Try
            Select Case m_InputStyle
                ' For HybridAdmin, functions 1 and 2 need a group; for HybridCPU, function 4 may
                ' take one but VerifyData does not insist on it.
                Case DeviceEnums.InputStyles.HybridAdmin
                    If InputFunction = 1 Or InputFunction = 2 Then
                        FuncGroupType = GroupTypes.Required
                    End If
                Case DeviceEnums.InputStyles.HybridCPU
                    If InputFunction = 4 Then
                        FuncGroupType = GroupTypes.Allowed
                    End If
            End Select

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Function

    Private Function FuncUsesRelay(ByVal InputFunction As Integer) As Boolean
        ' Only HybridAdmin function 3 and ClockGW function 1 use a relay; every other combination
        ' returns False.
        FuncUsesRelay = False
        Try
            Select Case m_InputStyle
                Case DeviceEnums.InputStyles.HybridAdmin
                    If InputFunction = 3 Then
                        Return True
                    End If

                Case DeviceEnums.InputStyles.ClockGW
                    If InputFunction = 1 Then
                        Return True
                    End If
            End Select

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Function

    Private Function FuncUsesSysTime(ByVal InputFunction As Integer) As Boolean
        FuncUsesSysTime = False
        Try
            ' The system-time field is offered only when the device supports it. Then function 2
            ' uses it for HybridCPU and ClockGW, and no HybridAdmin function does.
            If m_SetSysTimeVal = True Then
                Select Case m_InputStyle
                    Case DeviceEnums.InputStyles.HybridCPU
                        If InputFunction = 2 Then
                            Return True
                        End If

                    Case DeviceEnums.InputStyles.ClockGW
                        If InputFunction = 2 Then
                            Return True
                        End If
                End Select
            End If

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Function

    Private Function HaveValidInput() As Boolean
        HaveValidInput = False
        Try
            ' Input numbers are zero-based tab indexes, so 0 is valid and only NO_INPUT is
            ' rejected.
            If m_InputNum > NO_INPUT Then
                Return True
            End If

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Function

    Private Function HideAllControls() As Boolean
        Try
            ' Hiding both panels leaves nothing to edit until SetMainControlStates finds at least
            ' one tab.
            PanelCtrls.Visible = False
            PanelButtons.Visible = False

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function InitializeTabs(ByVal NumInputs As Integer) As Boolean
        Dim Result As Boolean
        Dim DesiredTab As Integer

        Try
            Result = True
            DesiredTab = 0

            ' Even after a failed tab adjustment, tab 0 is still selected below if any tabs exist.
            If SetNumTabs(NumInputs) = False Then
                Result = False
            Else
                If TabControl1.TabCount > 0 Then
                    'if this is the same box as was here and the saved input is valid then
                    '   set the current input to it
                    If m_MacNum = m_LastMacNum Then
                        ' A saved index past the last tab is ignored, so a saved 5 on a box with 4
                        ' tabs falls back to tab 0.
                        If m_LastInput >= 0 And m_LastInput < TabControl1.TabCount Then
                            DesiredTab = m_LastInput
                        End If
                    End If
                End If
            End If

            'make sure we select a safe input
            If TabControl1.TabCount > 0 Then
                If DesiredTab >= 0 And DesiredTab < TabControl1.TabCount Then
                    TabControl1.SelectedIndex = DesiredTab
                End If
            End If


            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' InitDevice True rebuilds the tab, relay, group and function lists for the box. False only
    ''' reloads the values of the currently selected input, as used by Cancel and tab changes.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim Result As Boolean
        Dim DeviceVersion As Version
        Dim Box As dbBox = Nothing
        Dim HasScope As Boolean
        Dim IgnoreClicks As Boolean

        Try
            Result = True
            ' Remember the caller's suppression state, so a call made from Form Load does not
            ' re-enable events on return; the Finally block restores it.
            IgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            ' Reset the device facts first so a failed box lookup leaves the function checks
            ' working from defaults rather than from the previous box.
            m_DevType = 0
            m_SetSysTimeVal = False
            m_InputStyle = DeviceEnums.InputStyles.HybridCPU

            Me.Cursor = Cursors.WaitCursor

            'get the box for this form entry
            If dbAccess.Boxes_GetItem(Box, m_MacNum) = False Then
                Result = False
                Me.HideAllControls()
            Else
                ' The feature flags below depend on the box's version as well as its device type.
                DeviceVersion = Box.GetVersion
                m_DevType = Box.DevType

                'get the input style
                m_InputStyle = DEVINFO(m_DevType).InputStyle

                'can this device have its system time set
                m_SetSysTimeVal = DEVINFO(m_DevType).SetSysTimeVal.HasFeature(DeviceVersion)

                'does this device have scope sources
                HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(DeviceVersion)

                ' Order matters: tabs must exist before SetMainControlStates decides panel
                ' visibility, and the function list must be filled before LoadHybridData selects a
                ' value in it.
                If InitDevice = True Then
                    If InitializeTabs(Box.Inputs) = False Then
                        Result = False
                    End If

                    If FillRelayList(Box.Relays) = False Then
                        Result = False
                    End If

                    If FillGroupsList(HasScope) = False Then
                        Result = False
                    End If

                    If FillFunctionList() = False Then
                        Result = False
                    End If

                    If SetMainControlStates() = False Then
                        Result = False
                    End If
                End If

                ' Runs on every call so m_InputNum follows the selected tab before the record is
                ' read.
                If SetCurrentInput() = False Then
                    Result = False
                End If

                ' Only hybrid input styles can be edited here; other styles hide the main panel
                ' and report failure.
                If DeviceInfo.IsHybridInput(m_InputStyle) = False Then
                    'if it is not a hybrid input
                    Result = False

                    'hide the main control panel
                    PanelMain.Visible = False
                Else

                    PanelMain.Visible = True

                    If LoadHybridData() = False Then Result = False
                End If
            End If

            LoadData = Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            'save this boxes name
            m_LastMacNum = m_MacNum

            ' Runs even after an error, so the shown auxiliary field matches the loaded function
            ' and the freshly loaded values do not count as pending changes.
            SetFunctionControls()
            SetChangedState(False)
            Me.Cursor = Cursors.Default
            ' Restore the caller's click suppression rather than simply clearing it.
            m_IgnoreClicks = IgnoreClicks
        End Try
    End Function

    Private Function LoadHybridData() As Boolean
        ' Default time in the same hours-then-minutes string form that SaveData writes.
        Const DEFAULT_SET_SYS_TIME As String = "0200"
        Dim Item As dbHybridInput = Nothing
        Dim AssignedTime As String

        Try
            'presume success
            LoadHybridData = True

            'default the current selection
            AssignedTime = DEFAULT_SET_SYS_TIME
            ' Start from the blank group and the first relay so fields not used by the stored
            ' function show neutral values.
            If cboGroupID.Items.Count > 0 Then cboGroupID.SelectedIndex = 0
            If cboRelayNum.Items.Count > 0 Then cboRelayNum.SelectedIndex = 0

            ' With no selected input or no stored record, the function stays unselected, and
            ' SetFunctionControls then hides every auxiliary field.
            If HaveValidInput() = False Then
                LoadHybridData = False
                cboFunction.SelectedIndex = -1
            ElseIf dbAccess.HybridInputs_GetItem(Item, m_MacNum, m_InputNum) = False Then
                'unable to get the current information
                LoadHybridData = False

                'nullify the selections
                cboFunction.SelectedIndex = -1
            Else
                ' A stored function number that is not in the combo, such as one with no
                ' description, counts as a load failure and is cleared.
                If SelectComboByValue(cboFunction, Item.InputFunction) = False Then
                    LoadHybridData = False

                    'nullify the selections
                    cboFunction.SelectedIndex = -1
                Else
                    ' Same precedence as SetFunctionControls and SaveData (group, then relay, then
                    ' system time), so only the field that was saved is loaded.
                    If FuncGroupType(Item.InputFunction) <> GroupTypes.NotUsed Then
                        If SelectStrComboByValue(cboGroupID, Item.GroupID) = False Then
                            LoadHybridData = False
                        End If

                    ElseIf FuncUsesRelay(Item.InputFunction) Then
                        ' Stored relays are zero-based while the combo lists 1 to the relay count,
                        ' so a stored 2 selects relay 3.
                        If SelectComboValue(cboRelayNum, Item.RelayNum + 1) = False Then
                            LoadHybridData = False
                        End If

                    ElseIf FuncUsesSysTime(Item.InputFunction) Then
                        ' A blank stored time keeps the default rather than clearing the picker.
                        If String.IsNullOrWhiteSpace(Item.SetSysTime) = False Then
                            AssignedTime = Item.SetSysTime
                        End If
                    End If
                End If
            End If

            ' The time picker is always loaded, falling back to the default, even when the
            ' function does not use it.
            If LoadTimeField(AssignedTime, DEFAULT_SET_SYS_TIME, dtpSetSysTime) = False Then
                LoadHybridData = False
            End If
        Catch ex As Exception
            LoadHybridData = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    'save the current data
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' Returns True when nothing changed or the record was committed. MsgShown tells the caller
        ' that VerifyData already showed a message. Success stays False unless the commit
        ' succeeds, so every validation, lookup or database failure returns False.
        Dim Result As Boolean
        Dim Success As Boolean
        Dim ErrMsg As String = ""
        Dim T1 As DateTime
        Dim SetTime As StringBuilder
        Dim Item As dbHybridInput = Nothing

        Try
            'presume success
            Result = True

            'if no changes then return success
            SaveData = True
            MsgShown = False

            ' Unchanged data counts as saved, so tab switches and Apply write nothing.
            If m_InfoChanged = False Then Exit Function

            If HaveValidInput() = False Then
                'not supposed to happen
                Result = False
            ElseIf VerifyData(MsgShown) = False Then
                'the data is not valid
                Result = False
            Else
                ' For an existing record, the group, relay and time are blanked before refilling,
                ' so only the field for the chosen function keeps a value. A missing record is
                ' created with defaults for this input style and keyed by box and input number.
                Me.Cursor = Cursors.WaitCursor

                'try to get the record
                If dbAccess.HybridInputs_GetItem(Item, m_MacNum, m_InputNum) = True Then
                    'reset these values so that we can test later
                    Item.GroupID = ""
                    Item.RelayNum = Nothing
                    Item.SetSysTime = ""
                Else
                    Item = New dbHybridInput
                    InitDefaults(Item, m_InputStyle)
                    Item.MacNum = m_MacNum
                    Item.InputNum = m_InputNum
                End If

                If cboFunction.SelectedIndex >= 0 Then
                    Item.InputFunction = DirectCast(cboFunction.SelectedItem, clsItemForList).ItemVal
                Else
                    'set a default value for the function
                    Select Case m_InputStyle
                        Case DeviceEnums.InputStyles.HybridAdmin
                            Item.InputFunction = 0
                        Case DeviceEnums.InputStyles.HybridCPU
                            Item.InputFunction = 0
                        Case DeviceEnums.InputStyles.ClockGW
                            Item.InputFunction = 0
                        Case Else
                            Item.InputFunction = 0
                    End Select
                End If

                'get the group if functions require one
                If FuncGroupType(Item.InputFunction) <> GroupTypes.NotUsed Then
                    If cboGroupID.SelectedIndex >= 0 Then
                        Item.GroupID = DirectCast(cboGroupID.SelectedItem, clsItemForStrList).ItemVal
                    End If
                    'get the relay setting if functions require one
                ElseIf FuncUsesRelay(Item.InputFunction) Then
                    If cboRelayNum.SelectedIndex >= 0 Then
                        ' The combo shows one-based relay numbers; subtracting 1 stores the
                        ' zero-based index, so relay 1 is stored as 0.
                        Item.RelayNum = CInt(cboRelayNum.SelectedItem) - 1
                    End If
                ElseIf FuncUsesSysTime(Item.InputFunction) Then
                    ' Only the picker's hour and minute are kept, each passed to LeadingZeros with
                    ' width 2 and appended hours first, matching the default time in
                    ' LoadHybridData.
                    SetTime = New StringBuilder(10)

                    'get the current time
                    T1 = dtpSetSysTime.Value

                    SetTime.Append(LeadingZeros(CStr(T1.Hour), 2))
                    SetTime.Append(LeadingZeros(CStr(T1.Minute), 2))

                    Item.SetSysTime = SetTime.ToString
                End If

                ' Writing the record and flagging the box for update share one transaction, so
                ' either both persist or both are rolled back.
                If dbAccess.Transaction_Begin(ErrMsg) = False Then
                    Result = False
                Else
                    If Result = True Then
                        If dbAccess.HybridInputs_AddEdit(Item) = False Then Result = False
                    End If

                    'set the update required flag if everthing else was OK
                    If Result = True Then
                        ' The box is flagged as needing an update only after its input record was
                        ' written.
                        If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then Result = False
                    End If

                    'terminate the transaction if anything failed
                    If Result = False Then
                        dbAccess.Transaction_Rollback()
                    Else
                        'commit the transaction
                        Success = dbAccess.Transaction_Commit

                        ' The main form is told about the pending update, and the changed state is
                        ' cleared, only after a successful commit.
                        If Success = True Then
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                            SetChangedState(False)
                        End If

                    End If
                End If

            End If

            SaveData = Success
        Catch Ex As Exception
            Result = False
            ' Any exception rolls back the transaction and returns Success, which is still False
            ' unless the commit had already succeeded.
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(Ex.ToString)
            SaveData = Success
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Keeps three things in step: the main form's pending-changes flag, the Apply and Cancel
    ''' buttons, and m_InfoChanged, which SaveData checks before writing.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            'save the state of our data
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            'enable or disable the buttons
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            'set the information changed state
            m_InfoChanged = ChangedState

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetCurrentInput() As Boolean
        Try
            ' The selected tab index is the zero-based input number; with no tabs or no selection
            ' it stays NO_INPUT. Finally stores the result as the shared last input even after an
            ' error.
            m_InputNum = NO_INPUT
            If TabControl1.TabCount > 0 Then
                If TabControl1.SelectedTab IsNot Nothing Then
                    m_InputNum = TabControl1.SelectedIndex
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'save the current input
            m_LastInput = m_InputNum
        End Try
    End Function

    ''' <summary>
    ''' Shows at most one auxiliary field for the selected function, checking group, then relay,
    ''' then system time. With no function selected or on an error, all three are hidden because the
    ''' flags start False and are applied in Finally.
    ''' </summary>
    Private Sub SetFunctionControls()
        Dim ShowGroup As Boolean
        Dim ShowRelay As Boolean
        Dim ShowSysTime As Boolean

        Try
            ShowGroup = False
            ShowRelay = False
            ShowSysTime = False

            If cboFunction.SelectedIndex >= 0 Then
                Dim FuncId As Integer = DirectCast(cboFunction.SelectedItem, clsItemForList).ItemVal

                If FuncGroupType(FuncId) <> GroupTypes.NotUsed Then
                    ShowGroup = True
                ElseIf FuncUsesRelay(FuncId) Then
                    ShowRelay = True
                ElseIf FuncUsesSysTime(FuncId) Then
                    ShowSysTime = True
                End If
            End If

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        Finally
            'hide or show the group selection feature
            lblGroupID.Visible = ShowGroup
            cboGroupID.Visible = ShowGroup

            'hide or show the relay num feature
            lblRelayNum.Visible = ShowRelay
            cboRelayNum.Visible = ShowRelay

            'hide or show the Set System Time feature
            lblSetSysTime.Visible = ShowSysTime
            dtpSetSysTime.Visible = ShowSysTime
        End Try
    End Sub

    ''' <summary>
    ''' Panels appear only when the box has at least one input tab; a box with no inputs keeps them
    ''' hidden.
    ''' </summary>
    Private Function SetMainControlStates() As Boolean
        Try
            Dim TabsPresent As Boolean

            TabsPresent = TabControl1.TabCount > 0

            PanelCtrls.Visible = TabsPresent
            PanelButtons.Visible = TabsPresent

            Return True
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds tabs at the end, or removes them from the end, to reach NeedCount, disposing removed
    ''' pages. A negative count is treated as 0, and the result is True only if the final count
    ''' matches.
    ''' </summary>
    Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
        Dim ThisTab As TabPage
        Dim HaveCount As Integer
        Dim I As Integer

        Try
            If NeedCount < 0 Then NeedCount = 0

            'make sure that we have the proper number of tabs
            HaveCount = TabControl1.TabCount

            If NeedCount > HaveCount Then
                For I = HaveCount + 1 To NeedCount
                    TabControl1.TabPages.Add(CStr(I))
                Next
            ElseIf NeedCount < HaveCount Then
                ' Removing from the highest index down keeps lower indexes stable: going from 4
                ' tabs to 2 removes index 3, then index 2.
                For I = HaveCount To NeedCount + 1 Step -1
                    ThisTab = TabControl1.TabPages(I - 1)
                    TabControl1.TabPages.Remove(ThisTab)
                    ThisTab.Dispose()
                    ThisTab = Nothing
                Next
            End If

            ' Tab captions are the one-based input numbers, relabelled only when the count
            ' changed.
            If TabControl1.TabCount <> HaveCount Then
                'make sure that the tab texts are labeled properly
                For I = 1 To TabControl1.TabCount
                    If StrComp(TabControl1.TabPages(I - 1).Text, CStr(I)) <> 0 Then
                        TabControl1.TabPages(I - 1).Text = CStr(I)
                    End If
                Next
            End If

            If TabControl1.TabCount = NeedCount Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Tab widths are recomputed in Finally so they fit the new count even after an error.
            SetTabPageSize()
        End Try
    End Function

    ''' <summary>
    ''' Splits the control width evenly over the tabs, minus one scaled pixel, and clamps between 24
    ''' and 45 scaled pixels. Where the scaler returns its arguments, a 300-pixel control with 8
    ''' tabs gives 300 \ 8 - 1 = 36, while 16 tabs gives 17, raised to 24.
    ''' </summary>
    Private Function SetTabPageSize() As Boolean
        Try
            Dim MinItemWidth As Integer = m_Scaler.ScaleWidthByCurrent(24)
            Dim DefMaxWidth As Integer = m_Scaler.ScaleWidthByCurrent(45)
            Dim ItemHeight As Integer = m_Scaler.ScaleHeightByCurrent(18)
            Dim TabCount As Integer
            Dim ItemWidth As Integer

            ItemWidth = DefMaxWidth
            TabCount = TabControl1.TabCount
            ' With no tabs the default maximum width is used, which also avoids dividing by zero.
            If TabCount > 0 Then
                ItemWidth = (TabControl1.Width \ TabCount) - m_Scaler.ScaleWidthByCurrent(1)

                If ItemWidth < MinItemWidth Then
                    ItemWidth = MinItemWidth
                ElseIf ItemWidth > DefMaxWidth Then
                    ItemWidth = DefMaxWidth
                End If
            End If

            TabControl1.ItemSize = New Size(ItemWidth, ItemHeight)

            Return True
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses large or small Apply and Cancel images from the scaler; ScaleControl calls it again
    ''' after each scaling.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks function, then required group, then relay, and stops at the first problem. It shows
    ''' one message, sets MsgShown and focuses the offending control if it is enabled. Returns True
    ''' only when every check passes.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean
        Dim FuncType As GroupTypes
        Dim CtrlFocus As Control = Nothing
        Dim FuncC As Integer
        Dim GroupC As String
        Dim EMsg As String

        Try
            Me.Cursor = Cursors.WaitCursor
            Result = False
            MsgShown = False

            EMsg = ""

            'check various fields for required data
            If Len(EMsg) = 0 And MsgShown = False Then
                If cboFunction.SelectedIndex >= 0 Then
                    FuncC = DirectCast(cboFunction.SelectedItem, clsItemForList).ItemVal
                Else
                    EMsg = "A valid Input Function must be selected."
                    CtrlFocus = cboFunction
                End If
            End If

            If Len(EMsg) = 0 And MsgShown = False Then
                FuncType = FuncGroupType(FuncC)
                ' Only Required functions are checked; Allowed ones may be saved with the blank
                ' group.
                If FuncType = GroupTypes.Required Then
                    ' Index 0 is the blank entry, so a group is demanded only when at least one
                    ' real group exists; a box with no groups can save a Required function without
                    ' one.
                    If cboGroupID.Items.Count > 1 Then
                        GroupC = ""
                        If cboGroupID.SelectedIndex >= 0 Then
                            GroupC = DirectCast(cboGroupID.SelectedItem, clsItemForStrList).ItemVal
                        End If

                        If GroupC.Length = 0 Then
                            EMsg = "A valid Audio Group must be selected for this Input Function."
                            CtrlFocus = cboGroupID
                        End If
                    End If
                End If
            End If

            If Len(EMsg) = 0 And MsgShown = False Then
                ' A relay function fails here only when nothing is selected in the relay combo,
                ' for example when the box has no relays to list.
                If FuncUsesRelay(FuncC) = True Then
                    If cboRelayNum.SelectedIndex < 0 Then
                        EMsg = "A valid relay must be selected for this Input Function."
                        CtrlFocus = cboRelayNum
                    End If
                End If
            End If

            If Len(EMsg) = 0 And MsgShown = False Then
                Result = True
            Else
                If MsgShown = False Then
                    MsgShown = True
                    ' Reset the cursor before the modal message so the wait cursor does not stay
                    ' up while the user reads it.
                    Me.Cursor = Cursors.Default
                    MsgBox(EMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                If CtrlFocus IsNot Nothing Then
                    If CtrlFocus.Enabled = True Then CtrlFocus.Focus()
                End If
            End If

            VerifyData = Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            VerifyData = Result
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
