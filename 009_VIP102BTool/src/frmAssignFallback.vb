' Lets the user pick devices from a list and write DHCP fallback network settings (IP address,
' subnet mask, gateway, timeout) into their stored network records, or clear those settings.
' FillList builds the list from the database on the UI thread. The Assign and Clear buttons
' collect the checked rows, check the input through VerifyData, then run AssignSettings on a
' background thread through an asynchronous delegate, with AssignComplete as its callback. While a
' run is active, m_AreAssigning locks the form and m_StopPressed lets the Stop button end the loop
' early. Per-row results reach the list through UpdateItemValues, SetEnvironmentStart must come
' before the background call, and SetEnvironmentNormal always ends it and resets both flags.
Imports System.ComponentModel
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport


Friend Class frmAssignFallback

#Region "Constants and Other Data"

    ''' <summary>
    ''' Placeholder shown in the IP and gateway boxes and as the first mask choice. It is compared
    ''' trimmed and case-insensitively to mean "take the device's current active value" rather than
    ''' a typed one. Inside ASSIGN_VALUES, a blank string with its flag set carries the same
    ''' meaning.
    ''' </summary>
    Private Const USE_ACTIVE As String = "< use active >"
    ''' <summary>
    ''' Created in Load before the first FillList, because FillList calls SortListView on it at the
    ''' end of every rebuild.
    ''' </summary>
    Private ListSorter As clsListViewSorter
    ''' <summary>
    ''' True from SetEnvironmentStart until SetEnvironmentNormal. While it is set, the close,
    ''' select-all, select-none, assign, clear and sort handlers do nothing, check changes are
    ''' reverted, and the Closing event is canceled.
    ''' </summary>
    Private m_AreAssigning As Boolean
    ''' <summary>
    ''' Set by the Stop button on the UI thread and read by AssignSettings on the worker thread
    ''' before each device. SetEnvironmentStart and SetEnvironmentNormal both clear it.
    ''' </summary>
    Private m_StopPressed As Boolean

#End Region

#Region "Private Delegates"

    ''' <summary>
    ''' Delegates that let a method re-enter itself on the UI thread through Invoke or BeginInvoke
    ''' when it is reached from the worker thread.
    ''' </summary>
    Private Delegate Sub UpdateItemValuesDelegate(ByVal lvItem As ListViewItem, ByVal AssignVals As ASSIGN_VALUES, ByVal Result As ASSIGN_RESULT)
    Private Delegate Sub SetEnvNormalDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    Private Delegate Sub UpdateMainStatusDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    ''' <summary>
    ''' BeginInvoke and EndInvoke on this delegate carry the ByRef arguments, so AssignComplete
    ''' reads AssignVals, CommitFail and AnyInvalid back through EndInvoke after AssignSettings
    ''' ends.
    ''' </summary>
    Private Delegate Function AssignSettingsDelegate(ByVal AssignItems As List(Of AssignNetItem), ByRef AssignVals As ASSIGN_VALUES, ByRef CommitFail As Boolean, ByRef AnyInvalid As Boolean) As Boolean
    Private Delegate Function FillListDelegate(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean

#End Region

#Region "Private Enums and Classes"

    ''' <summary>
    ''' Per-device outcome in AssignSettings. Invalid is kept apart from Failed so AnyInvalid can be
    ''' raised and the final message can mention incompatible values. Both colour the row with
    ''' FAIL_COLOR.
    ''' </summary>
    Private Enum ASSIGN_RESULT
        Failed
        Success
        Invalid
    End Enum

    ''' <summary>
    ''' One settings request. The AssignX flags say which fields were chosen; an empty IPAddr,
    ''' NetMask or Gateway with its flag set means use the device's active value. When ClearAll is
    ''' set, AssignSettings and UpdateItemValues ignore the address flags.
    ''' </summary>
    Private Class ASSIGN_VALUES
        Implements ICloneable

        Public Sub New()
            Me.ClearAll = False
            Me.AssignIP = False
            Me.AssignNM = False
            Me.AssignGW = False
            Me.AssignTimeout = False
            Me.IPAddr = String.Empty
            Me.NetMask = String.Empty
            Me.Gateway = String.Empty
            Me.Timeout = 0
        End Sub

        Public Property ClearAll As Boolean
        Public Property AssignIP As Boolean
        Public Property AssignNM As Boolean
        Public Property AssignGW As Boolean
        Public Property AssignTimeout As Boolean
        Public Property IPAddr As String
        Public Property NetMask As String
        Public Property Gateway As String
        Public Property Timeout As Integer

        ''' <summary>
        ''' A shallow copy is enough here: every property is a Boolean, an Integer or an immutable
        ''' String, so edits to the clone never reach the original. AssignSettings relies on this to
        ''' build per-device values without altering the shared request.
        ''' </summary>
        Public Function Clone() As ASSIGN_VALUES
            Return CType(Me.MemberwiseClone(), ASSIGN_VALUES)
        End Function

#Region "IClonable Implementation"

        ''' <summary>
        ''' Explicit ICloneable member that forwards to the typed Clone.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' One checked row, captured on the UI thread before the worker starts. MacNum is the row's
    ''' Name, the key used for database lookups; lvItem is kept so results can be reported back to
    ''' that same row.
    ''' </summary>
    Private Class AssignNetItem
        Public Sub New()
            Me.MacNum = String.Empty
            Me.lvItem = Nothing
        End Sub

        Public Property MacNum As String
        Public Property lvItem As ListViewItem
    End Class

#End Region

#Region "Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs when the form is scaled. The list's column widths are scaled by the same factor, so
    ''' they stay in proportion to the resized list.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)

        Try

            MyBase.ScaleControl(factor, specified)

            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Form Events"

    Private Sub frmAssignFallback_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try

            Me.Icon = My.Resources.BoxGray

            ' Must exist before FillList runs below, since FillList ends with
            ' ListSorter.SortListView.
            Me.ListSorter = New clsListViewSorter

            Me.InitControls()
            ' First fill, into an empty list, so FillList also counts stored timeouts and presets
            ' the timeout picker from them.
            Me.FillList(False, Nothing)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally

            ' Runs even after an error: it enables or disables the action buttons according to how
            ' many rows loaded, and blanks the status text.
            Me.SetEnvironmentNormal(String.Empty, WORK_COLOR)

        End Try

    End Sub

    Private Sub frmAssignFallback_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        Try

            ' Don't allow the form to close if assignments are being made.

            If Me.m_AreAssigning Then
                e.Cancel = True
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Control Events"

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click

        Try

            If Not Me.m_AreAssigning Then

                ' Close is ignored mid-run; the Closing handler blocks the other ways of closing.
                Me.Close()

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAll.Click

        Try

            ' Skipped entirely during a run, when lv1_ItemCheck would revert the changes anyway.
            If Not Me.m_AreAssigning Then

                For Each lvItem As ListViewItem In lv1.Items

                    lvItem.Checked = True

                Next lvItem

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNone.Click

        Try

            If Not Me.m_AreAssigning Then

                For Each lvItem As ListViewItem In lv1.Items

                    lvItem.Checked = False

                Next lvItem

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdAssign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAssign.Click

        Dim MsgStr As String
        Dim DataValid As Boolean
        Dim Cancel As Boolean
        Dim AssignVals As ASSIGN_VALUES = Nothing

        Try

            If Not Me.m_AreAssigning Then

                ' Verify that there is agreement to continue, and that the settings
                ' entered by the User are good.

                DataValid = True
                ' Also resets every row's device-column colour, removing the green or red marks
                ' left by an earlier run.
                Dim AssignItems As List(Of AssignNetItem) = Me.ResetAndGetCheckedItems()

                If DataValid AndAlso AssignItems.Count = 0 Then
                    DataValid = False
                    MsgStr = "Please select the devices that the settings will be assigned to."
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Devices Required")
                End If

                If DataValid Then
                    ' VerifyData shows its own message boxes and reports that through Cancel (its
                    ' MsgShown argument). It returns False both for bad input and after an
                    ' exception.
                    If Not Me.VerifyData(Cancel, AssignVals) Then
                        ' problem determining validity
                        DataValid = False
                    ElseIf AssignVals Is Nothing Then
                        ' user canceled
                        DataValid = False
                    End If

                    ' The generic message appears only when VerifyData failed without showing a
                    ' box, so one problem never produces two boxes.
                    If Not DataValid And Not Cancel Then
                        MsgStr = "Unable to determine the validity of the entered settings."
                        MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If

                If DataValid Then

                    ' Ask the User if they really want to assign the
                    ' selected settings to the selected devices.

                    If AssignVals.AssignIP And Not String.IsNullOrWhiteSpace(AssignVals.IPAddr) And AssignItems.Count > 1 Then
                        ' The stronger warning applies only when a literal IP was typed and more
                        ' than one device is checked. A blank IP means each device keeps its own
                        ' active address, so no duplicates arise from it.
                        MsgStr = "Assigning a specific IP address to multiple devices might create conflicts.  Do you want to continue?"
                    Else
                        MsgStr = "The desired settings will be assigned to all selected devices.  Do you want to continue?"
                    End If

                    If MsgBox(MsgStr, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "Assign Settings") = MsgBoxResult.Yes Then

                        Try

                            ' Must run before BeginInvoke, because it sets m_AreAssigning and
                            ' disables the controls on the UI thread before the worker touches the
                            ' list.
                            Me.SetEnvironmentStart(False)
                            Dim Assigner As New AssignSettingsDelegate(AddressOf Me.AssignSettings)
                            ' The asynchronous delegate call runs AssignSettings on a thread-pool
                            ' thread and calls AssignComplete when it ends. The two False values
                            ' are initial values for the ByRef outputs; AssignSettings resets them
                            ' and AssignComplete reads them back through EndInvoke.
                            Assigner.BeginInvoke(AssignItems, AssignVals, False, False, AddressOf Me.AssignComplete, Nothing)

                        Catch ex As Exception

                            Trace.WriteLine(ex.ToString)
                            MsgStr = "Settings could not be assigned to the selected devices at this time."
                            ' If the worker could not be started, this undoes SetEnvironmentStart
                            ' so the form is usable again.
                            Me.SetEnvironmentNormal(MsgStr, FAIL_COLOR)

                        End Try

                    End If

                End If

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClear.Click

        Dim MsgStr As String

        Try

            If Not Me.m_AreAssigning Then

                ' Verify that there is agreement to continue.

                Dim DataValid As Boolean = True
                Dim AssignVals As New ASSIGN_VALUES With {.ClearAll = True}
                ' Same flow as cmdAssign_Click but with no field checks. The request carries only
                ' ClearAll, and AssignSettings builds the per-device clear values itself.
                Dim AssignItems As List(Of AssignNetItem) = Me.ResetAndGetCheckedItems()

                If DataValid AndAlso AssignItems.Count = 0 Then
                    DataValid = False
                    MsgStr = "Please select the devices that the settings will be cleared from."
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Devices Required")
                End If

                If DataValid Then

                    ' Ask the User if they really want to clear the
                    ' fallback settings from the devices.

                    MsgStr = "The fallback settings will be cleared from all selected devices.  Do you want to continue?"
                    If MsgBox(MsgStr, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "Clear Settings") = MsgBoxResult.Yes Then

                        Try

                            ' True selects the "cleared" wait message.
                            Me.SetEnvironmentStart(True)
                            Dim Assigner As New AssignSettingsDelegate(AddressOf Me.AssignSettings)
                            Assigner.BeginInvoke(AssignItems, AssignVals, False, False, AddressOf Me.AssignComplete, Nothing)

                        Catch ex As Exception

                            Trace.WriteLine(ex.ToString)
                            MsgStr = "Settings could not be cleared from the selected devices at this time."
                            Me.SetEnvironmentNormal(MsgStr, FAIL_COLOR)

                        End Try

                    End If

                End If

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStop.Click

        Try

            ' Assignments are being made.  If the user pressed the stop
            ' button then set the stop flag that is checked as objects
            ' are processed.

            Me.m_StopPressed = True
            ' Disabling the button prevents repeat presses. The worker finishes the device in
            ' progress, then skips the rest.
            Me.cmdStop.Enabled = False

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub chkIPAddr_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIPAddr.CheckedChanged

        Try

            ' No IP info is assigned if the IP Address isn't assigned.

            If Not Me.chkIPAddr.Checked Then
                Me.chkNetMask.Checked = False
                Me.chkGateway.Checked = False
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lv1.ColumnClick

        Try

            If Not Me.m_AreAssigning Then

                Select Case e.Column

                    ' The IP-valued columns pass an extra True to SortOnColumnClick. Their
                    ' subitems carry a BuildIPSeq string in Tag, set by FillList and by
                    ' UpdateItemValues; the other columns use the default sort.
                    Case colActiveIP.Index, colFallIP.Index, colFallMask.Index, colFallGateway.Index

                        Me.ListSorter.SortOnColumnClick(Me.lv1, e.Column, False, True)

                    Case Else

                        Me.ListSorter.SortOnColumnClick(Me.lv1, e.Column, False)

                End Select

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lv1.ItemCheck

        Try

            ' not allowed to change check box states when settings are being assigned.

            If Me.m_AreAssigning And Me.lv1.Enabled Then
                ' Restoring CurrentValue reverts user clicks during a run. The Enabled test lets
                ' check changes through while FillList has the list disabled, which happens during
                ' a rebuild after a commit failure.
                e.NewValue = e.CurrentValue
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtIPAddr.KeyPress, txtGateway.KeyPress

        Try

            ' Allow_IPDigits_Only receives the character code in tmp. A zero left in tmp
            ' afterwards marks the key as rejected, and Handled keeps it out of the box. An
            ' exception also rejects the key.
            Dim tmp As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(tmp)
            If tmp = 0 Then e.Handled = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            e.Handled = True

        End Try

    End Sub

    Private Sub txtAddr_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtGateway.GotFocus, txtIPAddr.GotFocus

        Try

            Dim TextBox As TextBox = CType(sender, TextBox)
            ' Removes the placeholder when the box gets focus, so the user types into an empty
            ' box.
            If StrComp(Trim(TextBox.Text), USE_ACTIVE, CompareMethod.Text) = 0 Then TextBox.Text = String.Empty

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub txtAddr_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtGateway.LostFocus, txtIPAddr.LostFocus

        Try

            Dim TextBox As TextBox = CType(sender, TextBox)
            ' Puts the placeholder back when the box is left blank, so VerifyData sees a blank box
            ' and "use active" the same way.
            If String.IsNullOrWhiteSpace(Trim(TextBox.Text)) Then TextBox.Text = USE_ACTIVE

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Callback on the worker thread when AssignSettings ends. It retrieves the outputs and
    ''' refreshes the main form's display unless the final commit failed. It then picks a status
    ''' message and colour, and always restores the form through SetEnvironmentNormal, which
    ''' marshals itself to the UI thread.
    ''' </summary>
    Private Sub AssignComplete(ByVal ar As IAsyncResult)

        Dim MsgStr As String = ""
        Dim MsgColor As Color = WORK_COLOR
        Dim AssignVals As ASSIGN_VALUES = Nothing
        Dim ClearAll As Boolean
        Dim Success As Boolean
        Dim CommitFail As Boolean
        Dim AnyInvalid As Boolean

        Try

            Try

                ' EndInvoke must be called on the same delegate instance, which is recovered from
                ' the AsyncResult; it returns the result and copies out the ByRef values. If it
                ' throws, Success stays False and CommitFail False, so the plain failure message
                ' is shown.
                Success = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, AssignSettingsDelegate).EndInvoke(AssignVals, CommitFail, AnyInvalid, ar)
                If Not AssignVals Is Nothing Then ClearAll = AssignVals.ClearAll

            Catch ex As Exception

                Trace.WriteLine(ex.ToString)

            End Try

            ' After a commit failure the main display is not refreshed; instead, the list here was
            ' already reloaded by FillList inside AssignSettings.
            If Not CommitFail Then frmMaine.DefInstance.RefreshDisplay(False, True, True, True)

            If Success Then

                MsgColor = GOOD_COLOR
                If ClearAll Then
                    MsgStr = "Settings were cleared from all selected devices."
                Else
                    MsgStr = "Settings were assigned to all selected devices."
                End If

            Else

                MsgColor = FAIL_COLOR
                ' Commit failure is tested first, so its message replaces the clear or assign
                ' failure message.
                If CommitFail Then
                    MsgStr = "Commit Failure : Changes to settings could not be finalized."
                ElseIf ClearAll Then
                    MsgStr = "Settings were not cleared from all selected devices."
                Else
                    MsgStr = "Settings were not assigned to all selected devices."
                    ' AnyInvalid is raised only for devices whose combined values failed the IP,
                    ' mask, gateway or network-consistency checks.
                    If AnyInvalid Then MsgStr = MsgStr & "  Incompatible values may have existed."
                End If

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally

            ' Finally guarantees that the flags are reset and the controls re-enabled, even if
            ' building the message throws.
            Me.SetEnvironmentNormal(MsgStr, MsgColor)

        End Try

    End Sub

    ''' <summary>
    ''' Worker-thread body of a run. It opens one multi-transaction, then for each checked device
    ''' loads the stored network record and builds EditVals, either a clear or the user's request
    ''' merged with stored and active values. It validates EditVals and writes it in its own
    ''' transaction only when it differs from the stored fallback, then colours the row through
    ''' UpdateItemValues. It returns False when the run could not start, Stop was pressed, any
    ''' device did not succeed, an exception escaped, or the closing multi-transaction failed.
    ''' </summary>
    Private Function AssignSettings(ByVal AssignItems As List(Of AssignNetItem), ByRef AssignVals As ASSIGN_VALUES, ByRef CommitFail As Boolean, ByRef AnyInvalid As Boolean) As Boolean

        Dim MsgStr As String = ""
        Dim CheckStr As String
        Dim NetStr As String
        Dim Unlock As Boolean
        Dim UpdBox As Boolean
        Dim Valid As Boolean
        Dim Status As ASSIGN_RESULT
        Dim dbNet As dbNetwork = Nothing
        Dim UseVals As ASSIGN_VALUES
        Dim EditVals As ASSIGN_VALUES
        Dim Item As AssignNetItem
        Dim NewMac As HashSet(Of String)

        Try

            Unlock = False
            CommitFail = False
            AnyInvalid = False
            UseVals = Nothing
            ' NewMac collects the key of every item the loop reaches, including those skipped
            ' after a stop, so a commit failure can re-check exactly those rows.
            NewMac = New HashSet(Of String)

            If Not AssignItems Is Nothing Then

                ' Start the assignment operations.  Database sharing should prevent
                ' data changes while each box's records are handled.

                If Not dbAccess.Transaction_MultiBegin() Then

                    ' Without the multi-transaction no device is processed; the run reports
                    ' failure but not a commit failure.
                    Unlock = True

                Else

                    Try

                        For Each Item In AssignItems

                            ' Recorded before the stop test, so rows skipped after a stop are also
                            ' re-checked if the closing commit fails.
                            NewMac.Add(Item.lvItem.Name)

                            ' After a stop, the loop still visits the remaining items but does no
                            ' work and leaves their rows in the colour set before the run.
                            If Me.m_StopPressed Then

                                ' user stopped processing

                                Unlock = True

                            Else

                                Try

                                    MsgStr = ""
                                    Valid = True
                                    UpdBox = False
                                    dbNet = Nothing
                                    EditVals = Nothing
                                    UseVals = Nothing
                                    ' Status starts as Failed, so an early exit (no stored record,
                                    ' or a transaction that would not start) counts as a failure
                                    ' in the Finally block below.
                                    Status = ASSIGN_RESULT.Failed

                                    ' The assignment process should currently first 
                                    ' validate stored settings for the device.

                                    ' get the current stored data for the device.

                                    CheckStr = Item.MacNum
                                    ' A device with no stored network record fails with Status
                                    ' Failed, not Invalid.
                                    If Valid AndAlso Not dbAccess.Network_GetItem(dbNet, CheckStr) Then
                                        Valid = False
                                    End If

                                    ' create the values to assign.  This could be a general clear
                                    ' request, or the combination of settings defined by the User
                                    ' for the particular device.

                                    If Valid Then

                                        If AssignVals.ClearAll Then

                                            ' For a clear, all three addresses stay empty from the
                                            ' constructor and the stored timeout is kept, so only
                                            ' the fallback addresses change.
                                            EditVals = New ASSIGN_VALUES() With {
                                                    .ClearAll = True,
                                                    .Timeout = dbNet.DHCPTimeout
                                                }

                                        Else

                                            ' Starts from the user's flags, then fills the
                                            ' addresses and timeout with the stored fallback
                                            ' values, so any field not chosen compares equal
                                            ' later. Example: only the timeout is chosen, as 300
                                            ' against a stored 180; the addresses equal the stored
                                            ' ones, Timeout becomes 300, and UpdBox is set only
                                            ' because of the timeout.
                                            EditVals = AssignVals.Clone
                                            EditVals.IPAddr = dbNet.DefaultIP
                                            EditVals.NetMask = dbNet.DefaultNM
                                            EditVals.Gateway = dbNet.DefaultGW
                                            EditVals.Timeout = dbNet.DHCPTimeout
                                            If AssignVals.AssignTimeout Then EditVals.Timeout = AssignVals.Timeout

                                            ' Network checks run only when an address field is
                                            ' chosen. A timeout-only request skips them, and the
                                            ' stored addresses are written back as they are.
                                            If AssignVals.AssignIP Or AssignVals.AssignNM Or AssignVals.AssignGW Then

                                                ' the user is assigning IP, NetMask and possible Gateway values.
                                                ' make sure that each value either is spefifed as a unique value
                                                ' or indicates to assign the current active setting.

                                                If AssignVals.AssignIP Then
                                                    If String.IsNullOrWhiteSpace(AssignVals.IPAddr) Then
                                                        ' A blank IP takes the device's active IP as shown
                                                        ' in the list's active-IP column, not a database
                                                        ' field.
                                                        EditVals.IPAddr = Item.lvItem.SubItems(colActiveIP.Index).Text
                                                    Else
                                                        EditVals.IPAddr = AssignVals.IPAddr
                                                    End If
                                                End If

                                                If AssignVals.AssignNM Then
                                                    If String.IsNullOrWhiteSpace(AssignVals.NetMask) Then
                                                        ' A blank mask takes the NetMask of the stored
                                                        ' record, not its fallback mask.
                                                        EditVals.NetMask = dbNet.NetMask
                                                    Else
                                                        EditVals.NetMask = AssignVals.NetMask
                                                    End If
                                                End If

                                                If AssignVals.AssignGW Then
                                                    If String.IsNullOrWhiteSpace(AssignVals.Gateway) Then
                                                        ' A blank gateway likewise takes the stored record's
                                                        ' Gateway.
                                                        EditVals.Gateway = dbNet.Gateway
                                                    Else
                                                        EditVals.Gateway = AssignVals.Gateway
                                                    End If
                                                    ' Turns a whitespace-only or Nothing gateway into an
                                                    ' empty string, which the checks below treat as "no
                                                    ' gateway".
                                                    If String.IsNullOrWhiteSpace(EditVals.Gateway) Then
                                                        EditVals.Gateway = String.Empty
                                                    End If
                                                End If

                                                ' validate the network settings

                                                If Valid AndAlso Not ValidIPString(EditVals.IPAddr) Then
                                                    ' Each check runs only while Valid is still True, so
                                                    ' the first failure sets Status to Invalid and the
                                                    ' rest are skipped.
                                                    Valid = False
                                                    Status = ASSIGN_RESULT.Invalid
                                                End If

                                                If Valid AndAlso Not ValidSubnetMask(EditVals.NetMask) Then
                                                    Valid = False
                                                    Status = ASSIGN_RESULT.Invalid
                                                End If

                                                ' An empty gateway is allowed and skips the gateway
                                                ' address check.
                                                If Valid AndAlso Not String.IsNullOrWhiteSpace(EditVals.Gateway) Then
                                                    If Not ValidIPString(EditVals.Gateway) Then
                                                        Valid = False
                                                        Status = ASSIGN_RESULT.Invalid
                                                    End If
                                                End If

                                                If Valid Then
                                                    NetStr = String.Empty
                                                    ' ValidNetworkConfig checks that the IP, mask and
                                                    ' gateway fit together as one configuration; a
                                                    ' failure marks the device Invalid.
                                                    If Not Nortavio.Common.IPSupport.ValidNetworkConfig(EditVals.IPAddr, EditVals.NetMask, EditVals.Gateway, NetStr) Then
                                                        Valid = False
                                                        Status = ASSIGN_RESULT.Invalid
                                                    End If
                                                End If

                                            End If

                                        End If

                                    End If

                                    ' see if any database changes need to be applied for
                                    ' this device.

                                    If Valid Then
                                        ' UpdBox is set when any of the four stored values
                                        ' differs. When none do, the device counts as already done
                                        ' and the database is not touched.
                                        If dbNet.DHCPTimeout <> EditVals.Timeout Then UpdBox = True
                                        If dbNet.DefaultIP <> EditVals.IPAddr Then UpdBox = True
                                        If dbNet.DefaultNM <> EditVals.NetMask Then UpdBox = True
                                        If dbNet.DefaultGW <> EditVals.Gateway Then UpdBox = True
                                        ' UseVals stays Nothing when nothing changed, and
                                        ' UpdateItemValues then only colours the row.
                                        If UpdBox Then UseVals = EditVals
                                    End If

                                    ' if the settings are acceptable, commit the change for the device
                                    ' and verify that the operation completes okay.

                                    If Valid Then

                                        If Not UpdBox Then

                                            ' values are the same

                                            Status = ASSIGN_RESULT.Success

                                        ElseIf Not dbAccess.Transaction_Begin(MsgStr) Then

                                            ' couldn't start the transaction

                                            Valid = False

                                        Else

                                            ' process the database updates for the record.

                                            If Valid AndAlso Not dbAccess.Network_UpdateDhcpFallback(CheckStr, UseVals.IPAddr, UseVals.NetMask, UseVals.Gateway, UseVals.Timeout) Then Valid = False
                                            ' Both writes sit between Transaction_Begin and
                                            ' Transaction_Commit. If either returns False,
                                            ' Transaction_Rollback is called instead of the
                                            ' commit.
                                            If Valid AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, CheckStr) Then Valid = False
                                            If Not Valid Then
                                                dbAccess.Transaction_Rollback()
                                            ElseIf Not dbAccess.Transaction_Commit() Then
                                                ' A failed commit leaves Status as Failed.
                                                Valid = False
                                            Else
                                                MsgStr = ""
                                                Status = ASSIGN_RESULT.Success
                                            End If

                                        End If

                                    End If

                                Catch ex As Exception

                                    ' an error occured during processing.  signal failure
                                    ' and roll back the device's transaction.

                                    Valid = False
                                    ' A rollback is attempted for any exception in this device's
                                    ' processing.
                                    dbAccess.Transaction_Rollback(MsgStr)
                                    Trace.WriteLine(ex.ToString)

                                Finally

                                    ' Runs for every processed device, even after an exception, so
                                    ' each reached row ends green or red. Any result other than
                                    ' Success sets Unlock, so the run reports failure, but the
                                    ' loop goes on with the next device.
                                    If Status = ASSIGN_RESULT.Success Then
                                        ' the operation succeeded
                                        UpdateItemValues(Item.lvItem, UseVals, Status)
                                    Else
                                        ' the operation failed
                                        Unlock = True
                                        If Status = ASSIGN_RESULT.Invalid Then AnyInvalid = True
                                        UpdateItemValues(Item.lvItem, Nothing, Status)
                                    End If

                                End Try

                            End If

                        Next Item

                    Catch ex As Exception

                        ' An exception outside a single device's handling ends the loop; Finally
                        ' still closes the multi-transaction.
                        Unlock = True
                        Trace.WriteLine(ex.ToString)

                    Finally

                        ' A failure to end the multi-transaction is treated as a commit failure
                        ' for the whole run. After a half-second pause, the list is reloaded from
                        ' the database with every visited row checked and red, so the user can
                        ' retry them.
                        If Not dbAccess.Transaction_MultiEnd Then
                            Unlock = True
                            CommitFail = True
                            System.Threading.Thread.Sleep(500)
                            ' FillList is reached from the worker thread here and marshals itself
                            ' to the UI thread with Invoke.
                            Me.FillList(True, NewMac)
                        End If

                    End Try

                End If

            End If

            ' Unlock doubles as the failure flag and is never set back to False once the run
            ' starts, so a single failure decides the result.
            Return Not Unlock

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds lv1 from the database. It lists boxes in the loaded scan state whose device
    ''' condition allows network changes and that have a usable stored network record. It returns
    ''' False if a query fails or any selected box lacks such a record. When CommitFail is set, rows
    ''' whose keys are in FailItems come back checked and red.
    ''' </summary>
    Private Function FillList(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean

        Dim MacStr As String
        Dim ShortName As String
        Dim TypeStr As String
        Dim ValStr As String
        Dim SeqStr As String
        Dim lvItem As ListViewItem
        Dim EmptyList As Boolean
        Dim TimeCnt As Integer
        Dim TimeVal As Integer
        Dim NewBox As dbBox
        Dim SearchData As VoipDataAccess.DataSupport.BoxConditions
        Dim dbNet As dbNetwork = Nothing
        Dim dbBoxes As List(Of dbBox) = Nothing
        Dim TimeList As Dictionary(Of Integer, Integer) = Nothing
        Dim NetList As Dictionary(Of String, dbNetwork) = Nothing
        Dim DevList As Dictionary(Of Integer, dbDevType) = Nothing
        Dim Supported As Boolean

        Try

            Supported = True

            ' From the worker, Invoke waits for the UI thread and returns the Boolean from the
            ' re-entered call.
            If Me.lv1.InvokeRequired Then

                ' invoke self on primary thread

                If Not Me.lv1.Invoke(New FillListDelegate(AddressOf Me.FillList), CommitFail, FailItems) Then
                    Supported = False
                End If

            Else

                Try

                    ' Recorded before clearing. Only a fill into an empty list (the first load)
                    ' collects timeout counts and presets the picker, so a reload after a commit
                    ' failure keeps the user's chosen timeout.
                    EmptyList = (Me.lv1.Items.Count = 0)
                    Me.lv1.BeginUpdate()
                    Me.lv1.Items.Clear()
                    ' Disabling the list during the rebuild also lets lv1_ItemCheck accept the
                    ' programmatic check changes made here.
                    Me.lv1.Enabled = False
                    ' The sorter is removed so each Add does not re-sort; SortListView applies
                    ' sorting once all rows exist.
                    Me.lv1.ListViewItemSorter = Nothing

                    ' A missing set becomes an empty one, so the Contains test below needs no
                    ' Nothing check.
                    If FailItems Is Nothing Then FailItems = New HashSet(Of String)
                    TimeList = New Dictionary(Of Integer, Integer)

                    ' select the boxes that should be displayed

                    SearchData = New VoipDataAccess.DataSupport.BoxConditions With {
                        .UseScanState = True,
                        .ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded,
                        .DevCondition = DevConditionTypes.AllowNetChange
                    }

                    ' A failed query leaves the list empty and makes the fill return False.
                    If Not dbAccess.Boxes_GetAll(dbBoxes, SearchData) Then

                        ' could the data be obtained?

                        Supported = False

                    ElseIf dbBoxes.Count > 0 Then

                        ' get the current network assignments

                        If Not dbAccess.Network_GetAllData(NetList) Then

                            Supported = False

                        Else

                            ' get the device types to list the correct description

                            dbAccess.DevTypes_GetAll(DevList)

                            ' The result of DevTypes_GetAll is not tested; if DevList stays
                            ' Nothing or lacks a type, that row's type text is blank.
                            For Each NewBox In dbBoxes

                                TypeStr = ""
                                dbNet = Nothing

                                MacStr = NewBox.MacNum
                                ' TimeVal holds the device type here for the DEVINFO and DevList
                                ' lookups. It is reused as a counter further down and reassigned
                                ' at the top of each pass.
                                TimeVal = NewBox.DevType
                                ShortName = NewBox.BoxName
                                ' Rows without a box name show the MAC key instead.
                                If String.IsNullOrWhiteSpace(ShortName) Then ShortName = MacStr

                                ' Devices that DEVINFO marks as ignoring DHCP or as having a fixed
                                ' network get no record here. They are left out of the list and
                                ' make the fill return False.
                                If Not DEVINFO(TimeVal).IgnoresDHCP _
                                        AndAlso Not DEVINFO(TimeVal).FixedNetwork _
                                        AndAlso Not NetList Is Nothing _
                                        AndAlso NetList.ContainsKey(MacStr) Then
                                    dbNet = NetList(MacStr)
                                End If

                                If dbNet Is Nothing Then

                                    ' couldn't retrieve network information.
                                    ' this shouldn't happen...

                                    Supported = False

                                Else

                                    ' create each box entry using the retrieved information.

                                    lvItem = New ListViewItem(ShortName)
                                    ' The key lives in Name. ResetAndGetCheckedItems,
                                    ' AssignSettings and the FailItems lookup all identify rows by
                                    ' it.
                                    lvItem.Name = MacStr
                                    ' Lets SetItemColor colour only the device column while the
                                    ' other subitems keep their own style.
                                    lvItem.UseItemStyleForSubItems = False

                                    If Not DevList Is Nothing AndAlso DevList.ContainsKey(TimeVal) Then
                                        TypeStr = DevList(TimeVal).Description
                                        TypeStr = DEVINFO.BuildDevTypeDesc(TypeStr, TimeVal, NewBox.OneWayFlag)
                                    End If
                                    ' Subitems must be added in column order (type, active IP,
                                    ' fallback IP, mask, gateway, timeout), because the Tag lines
                                    ' below index them by the designer's column positions.
                                    lvItem.SubItems.Add(TypeStr)

                                    ValStr = NewBox.IPAddr
                                    SeqStr = BuildIPSeq(ValStr)
                                    lvItem.SubItems.Add(ValStr)
                                    ' Tag holds the BuildIPSeq form of the address, which is used
                                    ' by the IP-column sort.
                                    lvItem.SubItems(colActiveIP.Index).Tag = SeqStr

                                    ValStr = dbNet.DefaultIP
                                    SeqStr = BuildIPSeq(ValStr)
                                    lvItem.SubItems.Add(ValStr)
                                    lvItem.SubItems(colFallIP.Index).Tag = SeqStr

                                    ValStr = dbNet.DefaultNM
                                    SeqStr = BuildIPSeq(ValStr)
                                    lvItem.SubItems.Add(ValStr)
                                    lvItem.SubItems(colFallMask.Index).Tag = SeqStr

                                    ValStr = dbNet.DefaultGW
                                    SeqStr = BuildIPSeq(ValStr)
                                    lvItem.SubItems.Add(ValStr)
                                    lvItem.SubItems(colFallGateway.Index).Tag = SeqStr

                                    TimeCnt = dbNet.DHCPTimeout
                                    ' Shown as minutes and seconds through FormatTimeout.
                                    lvItem.SubItems.Add(Me.FormatTimeout(TimeCnt))

                                    ' keep track of timeout values if the listview was empty.

                                    Try
                                        ' Only timeouts inside the picker's 60 to 1200 second
                                        ' range are counted. Example: three devices at 180 and one
                                        ' at 300 give {180: 3, 300: 1}.
                                        If EmptyList AndAlso TimeCnt >= 60 And TimeCnt <= 1200 Then
                                            ' TryGetValue overwrites TimeVal with the current
                                            ' count, which is then incremented and stored back.
                                            If TimeList.TryGetValue(TimeCnt, TimeVal) Then
                                                TimeVal += 1
                                                TimeList(TimeCnt) = TimeVal
                                            Else
                                                TimeList.Add(TimeCnt, 1)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Trace.WriteLine(ex.ToString)
                                    End Try

                                    ' After a commit failure, rows that the run visited come back
                                    ' checked and red, ready to be retried.
                                    If CommitFail And FailItems.Contains(MacStr) Then
                                        lvItem.Checked = True
                                        SetItemColor(lvItem, FAIL_COLOR)
                                    Else
                                        SetItemColor(lvItem, Me.lv1.ForeColor)
                                    End If

                                    Me.lv1.Items.Add(lvItem)

                                End If

                            Next NewBox

                        End If

                    End If

                    ' A width of -2 asks the ListView to autosize the timeout column.
                    Me.lv1.Columns(colTimeout.Index).Width = -2
                    Me.ListSorter.SortListView(Me.lv1)

                Catch ex As Exception

                    Supported = False
                    Trace.WriteLine(ex.ToString)

                Finally

                    ' Finally re-enables the list and ends the update even if loading failed part
                    ' way.
                    Me.lv1.Enabled = True
                    Me.lv1.EndUpdate()

                    ' With rows present, the picker is preset only on the first fill. With no
                    ' rows, every action button except Close is disabled.
                    If Me.lv1.Items.Count > 0 Then

                        ' some devices are displayed.

                        If EmptyList Then SelectInitialTimeout(TimeList)

                    Else

                        ' nothing shown.  disable all buttons except close

                        Me.cmdAll.Enabled = False
                        Me.cmdNone.Enabled = False
                        Me.cmdAssign.Enabled = False
                        Me.cmdClear.Enabled = False

                    End If

                End Try

            End If

            Return Supported

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Fills the mask combo: first the USE_ACTIVE placeholder, selected, then every mask from
    ''' GetAllNetMasks. Both strings of the placeholder equal USE_ACTIVE, which is what VerifyData
    ''' compares ItemVal against to spot it. Returns False if filling throws.
    ''' </summary>
    Private Function FillMaskList() As Boolean

        Try

            Dim MaskDef As Nortavio.Common.NetMaskDef

            FillMaskList = True

            With Me.cboNetMask
                .BeginUpdate()
                .Items.Clear()
                .Items.Add(New clsItemForStrList(USE_ACTIVE, USE_ACTIVE, 0))
                .SelectedIndex = 0
                For Each MaskDef In Nortavio.Common.IPSupport.GetAllNetMasks()
                    .Items.Add(New clsItemForStrList(MaskDef.NetMask, MaskDef.ToString, MaskDef.CIDR))
                Next MaskDef
            End With

            ' Exit Function still runs the Finally, so EndUpdate pairs with BeginUpdate on both
            ' paths.
            Exit Function

        Catch ex As Exception

            FillMaskList = False
            Trace.WriteLine(ex.ToString)

        Finally
            Me.cboNetMask.EndUpdate()

        End Try

    End Function

    ''' <summary>
    ''' Turns a count of seconds into minutes and seconds, with negative values clamped to zero.
    ''' Example: 185 gives MinVal 3 and SecVal 5, each passed through LeadingZeros with width 2 and
    ''' then joined with a colon. Minutes are not capped, so 1200 gives MinVal 20.
    ''' </summary>
    Private Function FormatTimeout(ByVal Timeout As Integer) As String

        Dim MinVal As Integer
        Dim SecVal As Integer
        Dim MinStr As String
        Dim SecStr As String

        Try

            Timeout = Math.Max(Timeout, 0)
            MinVal = Timeout \ 60
            SecVal = Timeout Mod 60

            MinStr = LeadingZeros(CStr(MinVal), 2)
            SecStr = LeadingZeros(CStr(SecVal), 2)

            Return String.Format("{0}:{1}", MinStr, SecStr)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return "00:00"

        End Try

    End Function

    ''' <summary>
    ''' Sets the input controls to their defaults: the mask list filled, placeholders in the address
    ''' boxes, and the timeout picker limited to 60–1200 seconds at 180. The address fields start
    ''' chosen and the timeout does not. These limits match the range FillList counts for
    ''' SelectInitialTimeout.
    ''' </summary>
    Private Sub InitControls()

        Try

            Me.FillMaskList()

            Me.lblMessage.ForeColor = WORK_COLOR

            Me.dpTimeout.MinValue = 60
            Me.dpTimeout.MaxValue = 1200
            Me.dpTimeout.Duration = 180

            Me.txtIPAddr.Text = USE_ACTIVE
            Me.txtGateway.Text = USE_ACTIVE

            Me.chkTimeout.Checked = False
            ' The IP box is checked before the mask and gateway boxes; unchecking it instead would
            ' clear those two through chkIPAddr_CheckedChanged.
            Me.chkIPAddr.Checked = True
            Me.chkNetMask.Checked = True
            Me.chkGateway.Checked = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Walks every row and resets its device-column colour to the list default, so old result
    ''' colours disappear. It returns one AssignNetItem per checked row, in display order. On an
    ''' exception it returns an empty list, which callers treat as "nothing selected".
    ''' </summary>
    Private Function ResetAndGetCheckedItems() As List(Of AssignNetItem)

        Dim Item As AssignNetItem
        Dim AssignItems As New List(Of AssignNetItem)

        Try

            For Each lvItem As ListViewItem In lv1.Items

                ' generate a list of the network points to assign.

                Me.SetItemColor(lvItem, lv1.ForeColor)

                If lvItem.Checked Then
                    Item = New AssignNetItem With {
                        .MacNum = lvItem.Name,
                        .lvItem = lvItem
                    }
                    AssignItems.Add(Item)
                End If

            Next lvItem

        Catch ex As Exception

            AssignItems.Clear()
            Trace.WriteLine(ex.ToString)

        End Try

        Return AssignItems

    End Function

    ''' <summary>
    ''' Presets the timeout picker to the most common counted timeout. A key replaces the pick only
    ''' with a strictly higher count, so on a tie the first key enumerated wins. Example: {180: 3,
    ''' 300: 1} picks 180, and an empty or missing dictionary keeps 180.
    ''' </summary>
    Private Sub SelectInitialTimeout(ByVal TimesUsed As Dictionary(Of Integer, Integer))

        Dim TimeVal As Integer
        Dim Occur As Integer
        Dim Highest As Integer = 0
        Dim PickVal As Integer = 180

        Try

            If Not TimesUsed Is Nothing AndAlso TimesUsed.Count > 0 Then

                ' select the most commonly used timeout value found in display

                For Each TimeVal In TimesUsed.Keys
                    Occur = TimesUsed(TimeVal)
                    If Occur > Highest Then
                        PickVal = TimeVal
                        Highest = Occur
                    End If
                Next TimeVal

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            PickVal = 180

        Finally

            Me.dpTimeout.Duration = PickVal

        End Try

    End Sub

    ''' <summary>
    ''' Returns the form to idle. It can be reached from the worker's callback, so it first
    ''' re-invokes itself synchronously on the UI thread. The action buttons are enabled only if the
    ''' list has rows.
    ''' </summary>
    Private Sub SetEnvironmentNormal(ByVal msgStr As String, ByVal msgColor As Color)

        Try

            ' Enable the settings and the buttons once no assignments are being made.

            If InvokeRequired Then

                Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal), msgStr, msgColor)

            Else

                Try

                    cmdClose.Enabled = True
                    GroupBox1.Enabled = True
                    cmdStop.Enabled = False
                    cmdStop.Visible = False

                    If lv1.Items.Count = 0 Then
                        ' don't enable controls if the listview has nothing to check
                        cmdAll.Enabled = False
                        cmdNone.Enabled = False
                        cmdAssign.Enabled = False
                        cmdClear.Enabled = False
                    Else
                        cmdAll.Enabled = True
                        cmdNone.Enabled = True
                        cmdAssign.Enabled = True
                        cmdClear.Enabled = True
                    End If

                    Me.UpdateMainStatus(msgStr, msgColor)
                    Me.Cursor = Cursors.Default
                    lv1.SelectedItems.Clear()

                Catch ex As Exception

                    Trace.WriteLine(ex.ToString)

                Finally

                    ' Reset in Finally, so the form cannot stay locked even if a control update
                    ' above throws.
                    Me.m_StopPressed = False
                    Me.m_AreAssigning = False

                End Try

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Locks the form for a run: sets m_AreAssigning, clears m_StopPressed, disables Close, the
    ''' settings group and the action buttons, and shows Stop. It runs on the UI thread before the
    ''' worker starts.
    ''' </summary>
    Private Sub SetEnvironmentStart(ByVal ForClear As Boolean)

        Try

            ' Disable the settings and the buttons while assignments are made,
            ' and show the stop button.

            Me.m_AreAssigning = True
            Me.m_StopPressed = False

            cmdClose.Enabled = False
            Me.GroupBox1.Enabled = False
            cmdStop.Enabled = True
            cmdStop.Visible = True

            cmdAll.Enabled = False
            cmdNone.Enabled = False
            cmdAssign.Enabled = False
            cmdClear.Enabled = False

            lv1.SelectedItems.Clear()
            ' Removing the sorter keeps rows in place while UpdateItemValues edits their text
            ' during the run; FillList applies sorting again on the next rebuild.
            lv1.ListViewItemSorter = Nothing
            ' Scrolls to the top; UpdateItemValues then scrolls each processed row into view.
            If lv1.Items.Count > 0 Then lv1.Items(0).EnsureVisible()
            ' Paints the disabled state before the wait cursor and status text change.
            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor

            If ForClear Then
                Me.UpdateMainStatus("Please wait while settings are cleared from devices...", WORK_COLOR)
            Else
                Me.UpdateMainStatus("Please wait while settings are assigned to devices...", WORK_COLOR)
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Only the device column changes colour; the other columns keep their own style because
    ''' FillList turned off UseItemStyleForSubItems.
    ''' </summary>
    Private Sub SetItemColor(ByVal lvItem As ListViewItem, ByVal c As Color)

        ' set the text color of the device column of the listview item to
        ' the passed color.

        If Not lvItem Is Nothing Then lvItem.SubItems(colDevice.Index).ForeColor = c

    End Sub

    ''' <summary>
    ''' Colours a row by its result and, on success with values, updates the fallback values it
    ''' shows. Called from the worker, it posts itself to the UI thread with BeginInvoke so the
    ''' worker does not wait. A clear empties all three address columns, while an assignment changes
    ''' only the chosen ones. The timeout column changes only when AssignTimeout is set, so a clear
    ''' leaves it as shown.
    ''' </summary>
    Private Sub UpdateItemValues(ByVal lvItem As ListViewItem, ByVal AssignVals As ASSIGN_VALUES, ByVal Result As ASSIGN_RESULT)

        Dim ValStr As String

        Try

            If Not lvItem Is Nothing Then
                If Me.lv1.InvokeRequired Then
                    Me.lv1.BeginInvoke(New UpdateItemValuesDelegate(AddressOf UpdateItemValues), lvItem, AssignVals, Result)
                Else
                    If Result <> ASSIGN_RESULT.Success Then
                        SetItemColor(lvItem, FAIL_COLOR)
                    Else
                        SetItemColor(lvItem, GOOD_COLOR)
                        ' AssignVals is Nothing when nothing changed, so only the colour is set.
                        If Not AssignVals Is Nothing Then
                            If AssignVals.ClearAll Or AssignVals.AssignIP Then
                                ValStr = If(AssignVals.ClearAll, String.Empty, AssignVals.IPAddr)
                                lvItem.SubItems(colFallIP.Index).Text = ValStr
                                ' Tag is rebuilt along with Text, so sorting the IP columns keeps
                                ' matching the new values.
                                lvItem.SubItems(colFallIP.Index).Tag = BuildIPSeq(ValStr)
                            End If
                            If AssignVals.ClearAll Or AssignVals.AssignNM Then
                                ValStr = If(AssignVals.ClearAll, String.Empty, AssignVals.NetMask)
                                lvItem.SubItems(colFallMask.Index).Text = ValStr
                                lvItem.SubItems(colFallMask.Index).Tag = BuildIPSeq(ValStr)
                            End If
                            If AssignVals.ClearAll Or AssignVals.AssignGW Then
                                ValStr = If(AssignVals.ClearAll, String.Empty, AssignVals.Gateway)
                                lvItem.SubItems(colFallGateway.Index).Text = ValStr
                                lvItem.SubItems(colFallGateway.Index).Tag = BuildIPSeq(ValStr)
                            End If
                            If AssignVals.AssignTimeout Then
                                lvItem.SubItems(colTimeout.Index).Text = Me.FormatTimeout(AssignVals.Timeout)
                            End If
                        End If
                    End If
                    lvItem.EnsureVisible()
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub UpdateMainStatus(ByVal msgStr As String, ByVal msgColor As Color)

        Try

            If Me.StatusStrip1.InvokeRequired Then
                Me.StatusStrip1.BeginInvoke(New UpdateMainStatusDelegate(AddressOf UpdateMainStatus), msgStr, msgColor)
            Else
                Me.StatusLabelMsg.ForeColor = msgColor
                ' A blank message is shown as a single space.
                Me.StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the form's choices into a new ASSIGN_VALUES. Each check runs only while MsgStr is
    ''' empty, so the first problem found is the one reported. Placeholder or blank entries leave a
    ''' value empty, which AssignSettings reads as "use active". Returns True when no message
    ''' arises; otherwise it shows one box and sets MsgShown. An exception returns False with
    ''' MsgShown still False.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean, ByRef AssignVals As ASSIGN_VALUES) As Boolean

        Dim BoxVal As String
        Dim NetVal As String
        Dim MsgStr As String

        Try

            Me.Cursor = Cursors.WaitCursor
            VerifyData = False
            MsgShown = False
            MsgStr = ""
            AssignVals = New ASSIGN_VALUES

            ' perform value check on controls based on checked state.  set any messages
            ' that need to be shown in MsgStr.  exit while MsgStr is set to indicate
            ' a problem checking data or validating the parameters.

            If MsgStr = "" AndAlso chkTimeout.Checked Then

                AssignVals.AssignTimeout = True
                AssignVals.Timeout = dpTimeout.Duration

            End If

            If MsgStr = "" AndAlso chkIPAddr.Checked Then

                AssignVals.AssignIP = True
                BoxVal = Trim(txtIPAddr.Text)

                ' A typed IP is validated and rewritten through FixIP into both the request and
                ' the text box. It is rejected if it equals this PC's local address as given by
                ' clsNetInterface.
                If StrComp(BoxVal, USE_ACTIVE, CompareMethod.Text) <> 0 Then
                    If Not ValidIPString(BoxVal) Then
                        MsgStr = "The IP Address that was entered is invalid."
                    Else
                        ' update the ip address string
                        BoxVal = FixIP(BoxVal)
                        AssignVals.IPAddr = BoxVal
                        txtIPAddr.Text = BoxVal
                        Dim IPAddr As System.Net.IPAddress = clsNetInterface.GetLocalIPAddress()
                        If AssignVals.IPAddr = IPAddr.ToString Then MsgStr = "The entered IP Address cannot match the address of this PC."
                    End If
                End If

            End If

            If MsgStr = "" AndAlso chkNetMask.Checked Then

                AssignVals.AssignNM = True
                If cboNetMask.SelectedItem Is Nothing Then
                    ' No selection is treated like the placeholder.
                    BoxVal = USE_ACTIVE
                Else
                    BoxVal = CType(cboNetMask.SelectedItem, clsItemForStrList).ItemVal
                End If

                If StrComp(BoxVal, USE_ACTIVE, CompareMethod.Text) <> 0 Then
                    If Not ValidSubnetMask(BoxVal) Then
                        MsgStr = "The Subnet Mask that was entered is invalid."
                    Else
                        ' update the mask string
                        BoxVal = FixIP(BoxVal)
                        AssignVals.NetMask = BoxVal
                    End If
                End If

            End If

            If MsgStr = "" AndAlso chkGateway.Checked Then

                AssignVals.AssignGW = True
                BoxVal = Trim(txtGateway.Text)

                ' A blank gateway box is treated like the placeholder, leaving Gateway empty so
                ' AssignSettings uses the stored gateway.
                If StrComp(BoxVal, USE_ACTIVE, CompareMethod.Text) <> 0 AndAlso Not String.IsNullOrWhiteSpace(BoxVal) Then
                    If Not ValidIPString(BoxVal) Then
                        MsgStr = "The Gateway IP Address that was entered is invalid."
                    Else
                        BoxVal = FixIP(BoxVal) : AssignVals.Gateway = BoxVal : txtGateway.Text = BoxVal
                    End If
                End If

            End If

            ' The combined check runs only when both the IP and the mask were typed; placeholder
            ' values are resolved per device and checked in AssignSettings. The gateway takes part
            ' if it was typed and is empty otherwise.
            If MsgStr = "" AndAlso AssignVals.AssignIP And AssignVals.AssignNM _
                    AndAlso Not String.IsNullOrWhiteSpace(AssignVals.IPAddr) _
                    AndAlso Not String.IsNullOrWhiteSpace(AssignVals.NetMask) Then
                ' check mask and possible gateway against IP address if the user specified both values.
                NetVal = String.Empty
                If Not Nortavio.Common.IPSupport.ValidNetworkConfig(AssignVals.IPAddr, AssignVals.NetMask, AssignVals.Gateway, NetVal) Then
                    MsgStr = NetVal
                End If
            End If

            ' Rejects a request in which no setting was chosen at all.
            If MsgStr = "" AndAlso Not AssignVals.AssignTimeout And Not AssignVals.AssignIP And Not AssignVals.AssignNM And Not AssignVals.AssignGW Then
                MsgStr = "Please select the settings to assign to the selected devices."
            End If

            ' anything to report to user ?

            If MsgStr = "" Then

                VerifyData = True
                Exit Function

            Else

                MsgShown = True
                ' The cursor is reset before the message box so the box does not appear under a
                ' wait cursor; Finally resets it on every other path.
                Me.Cursor = Cursors.Default
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid Data")

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally

            Me.Cursor = Cursors.Default

        End Try

    End Function

#End Region

End Class
