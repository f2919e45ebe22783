' Lists devices from the database in a grid, one row per device with a shield image for its
' communication state, and lets the user secure, unsecure or validate the checked rows.
' LaunchAction gathers the checked visible rows, asks for confirmation, marks the form active and
' starts PerformAction on a background thread through a delegate; ActionComplete receives the
' overall result and restores the form. PerformAction rereads each device from the database,
' decides whether it needs work, and starts one asynchronous call per device, throttled by the
' network options' MaxThreads. WaitForAndProcessThread collects each finished call, stores any
' state change in a database transaction and updates the row, while the Update methods marshal
' every grid change onto the UI thread. m_Active blocks buttons, edits, filters and closing while
' work runs, and m_Token carries cancellation to every device call.
Imports System.ComponentModel
Imports System.Net
Imports System.Runtime.Remoting.Messaging
Imports System.Threading
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports VoipShell


''' <summary>
''' Per-row state lives in the grid itself: the row Tag holds a Boolean saying whether the row may
''' be changed, and the status cell Tag holds the CommStates value. HideValues_Refresh,
''' dg1_SortCompare, UpdateItemState and WaitForAndProcessThread all read these tags, so any code
''' that adds rows must set both, as LoadDevices does through UpdateItemState.
''' </summary>
Friend Class frmSecureAdjust
    ''' <summary>
    ''' GetActionString returns an empty string for any value outside these three, and LaunchAction
    ''' then skips the confirmation and does nothing.
    ''' </summary>
    Private Enum ActionTypes As Integer
        Secure = 1
        Unsecure = 2
        Validate = 3
    End Enum
    ''' <summary>
    ''' Lets SetEnvironmentNormal call itself through Invoke when it is reached from the worker's
    ''' completion callback instead of the UI thread.
    ''' </summary>
    Private Delegate Sub SetEnvNormalDelegate(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
    ''' <summary>
    ''' PerformAction runs on a thread pool thread through BeginInvoke. ActionType is ByRef so that
    ''' EndInvoke in ActionComplete hands the value back, which is how ActionComplete knows which
    ''' action finished without reading a form field.
    ''' </summary>
    Private Delegate Function PerformActionDelegate(ByVal WorkItems As Generic.List(Of BASEITEM), ByRef ActionType As ActionTypes) As Boolean
    ''' <summary>
    ''' Built on the UI thread in LaunchAction, one per checked visible row, pairing the device MAC
    ''' with its grid row so the worker can write results back to the right row.
    ''' </summary>
    Private Class BASEITEM
        Public Property MacNum As String
        Public Property ItemRow As DataGridViewRow
    End Class
    ''' <summary>
    ''' One entry per device call in flight in PerformAction's list. It keeps the values read from
    ''' the database before the call, so WaitForAndProcessThread can compare old and new state, plus
    ''' the IAsyncResult to wait on and end and the clsBoxFTP object to dispose afterwards.
    ''' </summary>
    Private Class BOXITEM
        Inherits BASEITEM
        Public Property DevType As Integer
        Public Property PlatformTag As String
        Public Property UseSecure As Boolean
        Public Property CommState As VoipDeviceInfo.DeviceEnums.CommStates
        Public Property ScanState As VoipDeviceInfo.DeviceEnums.ScanStates
        Public Property BoxFTP As clsBoxFTP
        Public Property IAsync As IAsyncResult
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies only the two base fields; PerformAction fills in the rest after the device call
        ''' has been launched.
        ''' </summary>
        Public Sub New(ByVal bItem As BASEITEM)
            MacNum = bItem.MacNum
            ItemRow = bItem.ItemRow
        End Sub
    End Class
    ''' <summary>
    ''' Bundles the message and new state for one finished device so UpdateItemData can apply both
    ''' in a single marshalled call. A new instance means not changeable, Unknown state, WORK_COLOR
    ''' and an empty message until WaitForAndProcessThread fills it.
    ''' </summary>
    Private Class ResultData
        Public Property AllowChange As Boolean = False
        Public Property CommState As VoipDeviceInfo.DeviceEnums.CommStates = DeviceEnums.CommStates.Unknown
        Public Property ResultColor As System.Drawing.Color = WORK_COLOR
        Public Property ResultMsg As String = String.Empty
    End Class
    ''' <summary>
    ''' These delegate types let the matching Update methods re-enter themselves through Invoke or
    ''' BeginInvoke when they are called from a worker thread.
    ''' </summary>
    Private Delegate Sub UpdateItemDataDelegate(ByVal dgRow As DataGridViewRow, ByVal ItemData As ResultData)
    Private Delegate Sub UpdateItemResultDelegate(ByVal dgRow As DataGridViewRow, ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
    Private Delegate Sub UpdateItemStateDelegate(ByVal dgRow As DataGridViewRow, ByVal CommState As VoipDeviceInfo.DeviceEnums.CommStates, ByVal AllowChange As Boolean)
    Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
    ''' <summary>
    ''' Used to run ValidateDevice asynchronously per device. WaitForAndProcessThread casts
    ''' AsyncDelegate back to this exact type to call EndInvoke, so the delegate type used at launch
    ''' must match the one used there.
    ''' </summary>
    Private Delegate Function ValidateDeviceDelegate(ByVal LocalIP As IPAddress, ByVal IPAddr As String, ByVal AltSSHPort As Integer, ByVal Token As CancellationToken) As VoipShell.SecureResult
    'Used for the base images in the form
    Private m_ImageUnknown As System.Drawing.Image
    Private m_ImageSecure As System.Drawing.Image
    Private m_ImageUnsecure As System.Drawing.Image
    Private m_ImageWarning As System.Drawing.Image
    'Indicates whether actions are active...
    Private m_Active As Boolean
    'So the grid rows can be resized correctly...
    Private m_MinRowHeight As Integer
    'VoipShell options that are read from the database...
    Private m_ShellOps As VoipShell.ShellOptions
    'Used to tell us when to cancel...
    Private m_Token As CancellationTokenSource = Nothing
    'Styles used to indicate items that are flagged as no change...
    Private m_NoChangeCheckStyle As DataGridViewCellStyle
    ''' <summary>
    ''' Both no-change styles are cloned once from the column defaults in SetupDeviceList and later
    ''' assigned to cells by UpdateItemState, so SetupDeviceList must run before any rows are built.
    ''' </summary>
    Private m_NoChangeStatusStyle As DataGridViewCellStyle
    'Use this to ignore clicks when setting up the form
    Private m_IgnoreClicks As Boolean
    'Track the number of devices that are hidden due to bad password attempts
    Private m_NumHiddenPasswd As Integer
    'Used to scale object sizes...
    Private m_Scaler As New GuiScaler
    ''' <summary>
    ''' When not blank, LoadDevices loads only this device and pre-checks it, the hide filters are
    ''' hidden, and SetupButtons hides All and None and moves the lock buttons left.
    ''' </summary>
    Public Property SingleMac As String = ""
    ''' <summary>
    ''' Gray background for the check and status cells of rows that cannot be changed.
    ''' </summary>
    Private ReadOnly NO_CHANGE_COLOR As Drawing.Color = Drawing.Color.Gainsboro
    'Scale this form...
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' Records each scale factor in m_Scaler so later ScaleWidthByCurrent calls in SetupButtons
        ' and SetupDeviceList size gaps and widths for the current display scaling; the base call
        ' comes first so the controls themselves are scaled as usual.
        Try
            MyBase.ScaleControl(factor, specified)
            Me.m_Scaler.AdjustCurrentFactor(factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Order matters here: SetupImages sets the shield images and m_MinRowHeight, and
    ''' SetupDeviceList creates the no-change styles, and both are read by UpdateItemState while
    ''' LoadDevices builds rows. The Finally also runs SetEnvironmentNormal, which turns on sorting
    ''' for every column but the check column.
    ''' </summary>
    Private Sub frmSecureAdjust_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tmpStr As String
        Try
            ' Set while loading so CheckedChanged events from the filter check boxes do not
            ' trigger HideValues_Refresh in the middle of setup.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.ShieldIcon
            'Setup some general things...
            Call InitCancelToken(m_Token)
            ' Read once per form; the same options object is handed to every clsBoxFTP created in
            ' PerformAction.
            m_ShellOps = GetVoipShellOptions()
            'This label is just for information purposes...
            lblMsg.ForeColor = WORK_COLOR
            lblMsg.Text = "This screen can be used to disable unsecure FTP and Telnet protocols on individual devices." & vbNewLine & _
                          "Once disabled, communctions must be performed using secure methods such as SCP and SSH." & vbNewLine & _
                          "Please note that some devices might not support this functionality."
            'Set the text on the lock and unlock buttons...
            tmpStr = GetActionString(ActionTypes.Secure, False)
            ' With the present wording this produces "Secure Devices", and the next lines produce
            ' "Unsecure Devices".
            cmdLock.Text = String.Format("{0} Devices", tmpStr)
            tmpStr = GetActionString(ActionTypes.Unsecure, False)
            cmdUnlock.Text = String.Format("{0} Devices", tmpStr)
            'Setup the proper images for large and small...
            Call SetupImages()
            'Setup the refresh button...
            Call SetupRefreshButton()
            'Setup the device list...
            Call SetupDeviceList()
            ' Load failures are traced inside LoadDevices; the Finally below still resets the
            ' environment and re-enables clicks.
            Call LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Make sure the form and env is in a ready state...
            Call SetEnvironmentNormal(String.Empty, WORK_COLOR)
            m_IgnoreClicks = False
        End Try
    End Sub
    ''' <summary>
    ''' Refusing to close while m_Active is set keeps the form and its rows alive until
    ''' ActionComplete runs SetEnvironmentNormal, which clears the flag.
    ''' </summary>
    Private Sub frmSecureAdjust_Closing(ByVal sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            'Don't close while active...
            If m_Active Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The token is disposed only after the form has closed; a running action cannot reach this
    ''' point because closing is refused while m_Active is set.
    ''' </summary>
    Private Sub frmSecureAdjust_FormClosed(ByVal sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            'release the token...
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            If Not m_Active Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Cancel only signals the token. PerformAction checks it between devices, running device calls
    ''' receive its Token, and the form returns to normal through ActionComplete once the worker
    ''' finishes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            m_Token.Cancel()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Only visible rows are checked, so rows hidden by a filter stay unchecked and can never join
    ''' the work list.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        If Not m_Active Then
            Try
                m_IgnoreClicks = True
                'Not sure why we have to do this, but seems to help...
                dg1.CurrentCell = Nothing
                'Find rows that are not checked...
                For Each nextRow As DataGridViewRow In dg1.Rows
                    'Only check items that are visible...
                    If nextRow.Visible Then
                        If Not nextRow.Cells(colCheck.Index).Value Then
                            nextRow.Cells(colCheck.Index).Value = True
                        End If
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
    ''' All rows are unchecked, visible or not; SetRowVisible already unchecks rows as it hides
    ''' them, so hidden rows are normally unchecked anyway.
    ''' </summary>
    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        If Not m_Active Then
            Try
                m_IgnoreClicks = True
                'Not sure why we have to do this, but seems to help...
                dg1.CurrentCell = Nothing
                'Find rows that are checked...
                For Each nextRow As DataGridViewRow In dg1.Rows
                    If CBool(nextRow.Cells(colCheck.Index).Value) Then
                        nextRow.Cells(colCheck.Index).Value = False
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
    ''' The Lock, Unlock and Validate buttons differ only in the action type they pass, and each
    ''' does nothing while an action is already running.
    ''' </summary>
    Private Sub cmdLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLock.Click
        Try
            If Not m_Active Then Call LaunchAction(ActionTypes.Secure)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnlock.Click
        Try
            If Not m_Active Then Call LaunchAction(ActionTypes.Unsecure)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Try
            If Not m_Active Then Call LaunchAction(ActionTypes.Validate)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Shown modally and disposed right after it closes; not opened while an action runs.
    ''' </summary>
    Private Sub cmdSettings_Click(sender As Object, e As EventArgs) Handles cmdSettings.Click
        Dim settingsFrm As frmSecureDisplay
        Try
            If Not m_Active Then
                settingsFrm = New frmSecureDisplay
                settingsFrm.ShowDialog()
                settingsFrm.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies the hide filters to rows already in the grid, using the stored tags rather than
    ''' rereading the database. The name hidItem is inverted: True means the row stays visible. For
    ''' example, with Hide Secure checked, a row whose status Tag is AlwaysSecure becomes hidden;
    ''' with Hide Fixed checked, a row whose Tag is False becomes hidden.
    ''' </summary>
    Private Sub HideValues_Refresh(sender As System.Object, e As System.EventArgs) Handles chkHideSecure.CheckedChanged, chkHideFixed.CheckedChanged, cmdRefresh.Click
        Dim hidItem As Boolean
        Dim hideSecure As Boolean
        Dim hideFixed As Boolean
        Dim commState As DeviceEnums.CommStates
        Dim newNumHidden As Integer
        ' m_IgnoreClicks also stops re-entry, because hiding rows and clearing check boxes inside
        ' the loop can raise further events.
        If Not m_Active And Not m_IgnoreClicks Then
            Try
                newNumHidden = 0
                'Set this so we will be able to ignore click events while in the process...
                m_IgnoreClicks = True
                ' Clearing CurrentCell ends any edit in progress, so check box values read
                ' afterwards are committed ones.
                dg1.CurrentCell = Nothing
                hideSecure = chkHideSecure.Checked
                hideFixed = chkHideFixed.Checked
                'Setup the refresh button...
                Call SetupRefreshButton()
                For Each nxtRow As DataGridViewRow In dg1.Rows
                    ' Each row starts visible, and each active filter can only turn it hidden.
                    hidItem = True
                    'Check for secure items to hide...
                    If hideSecure And hidItem Then
                        ' The status cell Tag is the CommStates value stored by UpdateItemState.
                        commState = CType(nxtRow.Cells(colStatus.Index).Tag, DeviceEnums.CommStates)
                        If commState = DeviceEnums.CommStates.Secure Or commState = DeviceEnums.CommStates.AlwaysSecure Then hidItem = False
                    End If
                    'Check for fixed items to hide...
                    If hideFixed And hidItem Then
                        'Tag will be false for items that can not change...
                        If Not nxtRow.Tag Then hidItem = False
                    End If
                    ' Counts only rows hidden by the filters; devices hidden for bad passwords
                    ' were never added to the grid and are added back through m_NumHiddenPasswd.
                    If Not hidItem Then newNumHidden += 1
                    ' SetRowVisible also unchecks a row it hides.
                    Call SetRowVisible(nxtRow, hidItem)
                Next
            Catch ex As Exception
                'GUI thing so only log...
                Trace.WriteLine(ex.ToString())
            Finally
                'Update the number of hidden...
                Call SetupNumHidden(m_NumHiddenPasswd, newNumHidden)
                m_IgnoreClicks = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Blocks check box edits while an action runs, so the work list and the grid stay consistent
    ''' until SetEnvironmentNormal.
    ''' </summary>
    Private Sub dg1_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dg1.CellBeginEdit
        Try
            'Allow this if not active...
            If m_Active Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Commits a check box change at once instead of when the cell is left, so the Value read by
    ''' the buttons reflects the last click.
    ''' </summary>
    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            'This code allows a single click to affect changes...
            If dg1.IsCurrentCellDirty Then
                dg1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' IP and status columns use custom ordering and set Handled; every other column falls through
    ''' to the grid's default comparison of cell values.
    ''' </summary>
    Private Sub dg1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Dim tmpName1 As String
        Dim tmpName2 As String
        Dim tmpAddr1 As String
        Dim tmpAddr2 As String
        Dim comSt1 As Integer
        Dim comSt2 As Integer
        Try
            Dim ColIdx As String = e.Column.Name
            'Sort by IP Address properly...
            If ColIdx = colIP.Name Then
                ' Sorts by the IP sequence string stored in the Tag by LoadDevices from
                ' DeviceSupport.BuildIPSeq, not by the displayed text, which may have been
                ' blanked.
                tmpAddr1 = CStr(dg1.Rows(e.RowIndex1).Cells(colIP.Name).Tag)
                tmpAddr2 = CStr(dg1.Rows(e.RowIndex2).Cells(colIP.Name).Tag)
                e.SortResult = String.Compare(tmpAddr1, tmpAddr2)
                e.Handled = True
            ElseIf ColIdx = colStatus.Name Then
                ' Status rows compare by GetCommStateSortOrder, then by name when equal. For
                ' example Unsecure (1) against Secure (4) yields a negative result, so Unsecure
                ' rows come first in ascending order, and two Secure rows are ordered by name.
                comSt1 = CInt(dg1.Rows(e.RowIndex1).Cells(colStatus.Name).Tag)
                comSt2 = CInt(dg1.Rows(e.RowIndex2).Cells(colStatus.Name).Tag)
                If Not GetCommStateSortOrder(CType(comSt1, DeviceEnums.CommStates)) = GetCommStateSortOrder(CType(comSt2, DeviceEnums.CommStates)) Then
                    e.SortResult = GetCommStateSortOrder(CType(comSt1, DeviceEnums.CommStates)).CompareTo(GetCommStateSortOrder(CType(comSt2, DeviceEnums.CommStates)))
                Else
                    tmpName1 = CStr(dg1.Rows(e.RowIndex1).Cells(colName.Name).Value)
                    tmpName2 = CStr(dg1.Rows(e.RowIndex2).Cells(colName.Name).Value)
                    e.SortResult = String.Compare(tmpName1, tmpName2)
                End If
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Completion callback for PerformAction, run on a thread pool thread. SetEnvironmentNormal
    ''' marshals itself to the UI thread, so it can be called here directly.
    ''' </summary>
    Private Sub ActionComplete(ByVal ar As IAsyncResult)
        Dim imsg1 As String = ""
        Dim msgStr As String
        Dim ActionType As ActionTypes
        Dim imsg2 As System.Drawing.Color = WORK_COLOR
        Try
            ' EndInvoke returns PerformAction's result and writes back the ByRef ActionType. If it
            ' throws, imsg1 stays empty and the status bar is simply cleared in WORK_COLOR.
            Dim Result As Boolean = DirectCast(DirectCast(ar, AsyncResult).AsyncDelegate, PerformActionDelegate).EndInvoke(ActionType, ar)
            'Get action string...
            msgStr = GetActionString(ActionType, True, True)
            If Result Then
                'Everything was good...
                imsg2 = GOOD_COLOR
                imsg1 = String.Format("All selected devices have been {0}.", msgStr)
            Else
                'Something failed...
                imsg2 = FAIL_COLOR
                imsg1 = String.Format("All selected devices could not be {0}.", msgStr)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Restore the normal environment...
            Call SetEnvironmentNormal(imsg1, imsg2)
        End Try
    End Sub
    ''' <summary>
    ''' Secure and AlwaysSecure share the green image, Unsecure and AlwaysUnsecure share the red
    ''' one, Indeterminate gets the warning image, and Unknown or any other value gets the gray one.
    ''' </summary>
    Private Function GetImageFromState(ByVal CommState As VoipDeviceInfo.DeviceEnums.CommStates) As System.Drawing.Image
        Dim retImg As System.Drawing.Image = m_ImageUnknown
        Try
            Select Case CommState
                Case DeviceEnums.CommStates.Secure, DeviceEnums.CommStates.AlwaysSecure
                    retImg = m_ImageSecure
                Case DeviceEnums.CommStates.Unsecure, DeviceEnums.CommStates.AlwaysUnsecure
                    retImg = m_ImageUnsecure
                Case DeviceEnums.CommStates.Indeterminate
                    retImg = m_ImageWarning
                Case Else
                    retImg = m_ImageUnknown
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retImg
    End Function
    ''' <summary>
    ''' In ascending order: Unsecure 1, AlwaysUnsecure 2, Indeterminate 3, Secure 4, AlwaysSecure 5,
    ''' Unknown 6. Any other value returns 0 and sorts ahead of Unsecure.
    ''' </summary>
    Private Function GetCommStateSortOrder(ByVal CommState As VoipDeviceInfo.DeviceEnums.CommStates) As Integer
        Dim retInt As Integer
        Try
            Select Case CommState
                Case DeviceEnums.CommStates.Unsecure
                    retInt = 1
                Case DeviceEnums.CommStates.AlwaysUnsecure
                    retInt = 2
                Case DeviceEnums.CommStates.Indeterminate
                    retInt = 3
                Case DeviceEnums.CommStates.Secure
                    retInt = 4
                Case DeviceEnums.CommStates.AlwaysSecure
                    retInt = 5
                Case DeviceEnums.CommStates.Unknown
                    retInt = 6
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retInt
    End Function
    ''' <summary>
    ''' Keeps the original capitalization.
    ''' </summary>
    Private Function GetActionString(ByVal ActionType As ActionTypes, ByVal PastTense As Boolean) As String
        Return GetActionString(ActionType, PastTense, False)
    End Function
    ''' <summary>
    ''' For example Secure with PastTense and LowerCase both True gives "secured", which
    ''' ActionComplete places in "All selected devices have been secured."; an unrecognized action
    ''' gives an empty string.
    ''' </summary>
    Private Function GetActionString(ByVal ActionType As ActionTypes, ByVal PastTense As Boolean, ByVal LowerCase As Boolean) As String
        Dim retStr As String
        Select Case ActionType
            Case ActionTypes.Secure
                retStr = If(PastTense, "Secured", "Secure")
            Case ActionTypes.Unsecure
                retStr = If(PastTense, "Unsecured", "Unsecure")
            Case ActionTypes.Validate
                retStr = If(PastTense, "Validated", "Validate")
            Case Else
                retStr = String.Empty
        End Select
        'lower case if necessary...
        If LowerCase Then retStr = retStr.ToLower()
        Return retStr
    End Function
    ''' <summary>
    ''' Unrecognized states return an empty tooltip.
    ''' </summary>
    Private Function GetToolTipFromState(ByVal CommState As VoipDeviceInfo.DeviceEnums.CommStates) As String
        Dim retStr As String = ""
        Try
            Select Case CommState
                Case DeviceEnums.CommStates.Unknown
                    retStr = "Unknown"
                Case DeviceEnums.CommStates.Secure
                    retStr = "Secure"
                Case DeviceEnums.CommStates.Unsecure
                    retStr = "Unsecure"
                Case DeviceEnums.CommStates.AlwaysSecure
                    retStr = "Always Secure"
                Case DeviceEnums.CommStates.AlwaysUnsecure
                    retStr = "Always Unsecure"
                Case DeviceEnums.CommStates.Indeterminate
                    retStr = "Indeterminate"
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retStr
    End Function
    ''' <summary>
    ''' Clears every row's previous result, builds the work list from visible checked rows, confirms
    ''' with the user, and then starts PerformAction in the background. SetEnvironmentActive must
    ''' run before BeginInvoke because it replaces m_Token, which the worker reads. When the launch
    ''' succeeds, ActionComplete later restores the form; when it fails, the Finally below does.
    ''' </summary>
    Private Sub LaunchAction(ByVal ActionType As ActionTypes)
        Dim msg1 As String
        Dim msg2 As String
        Dim mac1 As String
        Dim msgStr As String
        Dim tmpItem As BASEITEM
        Dim WorkList As Generic.List(Of BASEITEM)
        Dim IAsync As IAsyncResult = Nothing
        Try
            If Not m_Active Then
                'Not sure why we have to do this, but seems to help...
                dg1.CurrentCell = Nothing
                WorkList = New Generic.List(Of BASEITEM)
                ' The status bar is cleared even when the user later declines the confirmation.
                Call UpdateStatusBarMsg(String.Empty, WORK_COLOR)
                'Collect the items that have been checked...
                For Each nextRow As DataGridViewRow In dg1.Rows
                    'Clear the last result on the screen...
                    Call UpdateItemResult(nextRow, String.Empty, WORK_COLOR)
                    'Only check visible rows...
                    If nextRow.Visible Then
                        ' CBool turns a never-set check cell, which holds Nothing, into False.
                        If CBool(nextRow.Cells(colCheck.Index).Value) Then
                            mac1 = CStr(nextRow.Cells(colMac.Index).Value)
                            'create base item and add to the list...
                            tmpItem = New BASEITEM
                            tmpItem.MacNum = mac1
                            tmpItem.ItemRow = nextRow
                            WorkList.Add(tmpItem)
                        End If
                    End If
                Next
                'Do we have items to work with...
                If WorkList.Count = 0 Then
                    msgStr = GetActionString(ActionType, True, True)
                    msg1 = String.Format("Please select the devices that should be {0}.", msgStr)
                    MsgBox(msg1, MsgBoxStyle.Exclamation, "Devices Required")
                Else
                    'Set the proper message based on action type...
                    Select Case ActionType
                        Case ActionTypes.Secure
                            msg1 = "FTP and Telnet will be disabled on the selected devices.  Do you want to continue?"
                        Case ActionTypes.Unsecure
                            msg1 = "FTP and Telnet will be enabled on the selected devices.  Do you want to continue?"
                        Case ActionTypes.Validate
                            msg1 = "Communication protocols will be validated on the selected devices.  Do you want to continue?"
                        Case Else
                            msg1 = String.Empty
                    End Select
                    ' msg1 is empty only for an unrecognized action type, in which case nothing is
                    ' asked or run.
                    If Not String.IsNullOrWhiteSpace(msg1) Then
                        msgStr = GetActionString(ActionType, False)
                        msg2 = String.Format("{0} Devices", msgStr)
                        If MsgBox(msg1, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, msg2) = MsgBoxResult.Yes Then
                            Try
                                'Set the active envrironment...
                                msgStr = GetActionString(ActionType, False, True) 'Lower case...
                                msg1 = String.Format("Attempting to {0} the selected devices...", msgStr)
                                ' Sets m_Active, replaces the cancel token and turns off sorting
                                ' before the worker starts, so no click or sort can reach the grid
                                ' while rows are being processed.
                                Call SetEnvironmentActive(msg1)
                                'Launch thread to process the work...
                                Dim tmpDel As New PerformActionDelegate(AddressOf PerformAction)
                                ' ActionComplete is the callback, and it is where the form is made
                                ' normal again after a launched action.
                                IAsync = tmpDel.BeginInvoke(WorkList, ActionType, AddressOf ActionComplete, Nothing)
                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)
                            Finally
                                ' A non-Nothing IAsync means the worker owns the rest and
                                ' ActionComplete will restore the form; Nothing means BeginInvoke
                                ' failed, so the form is restored here with a failure message.
                                If IAsync Is Nothing Then
                                    msgStr = GetActionString(ActionType, True, True)
                                    msg1 = String.Format("Devices could not be {0} at this time.", msgStr)
                                    Call SetEnvironmentNormal(msg1, FAIL_COLOR)
                                End If
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from the database. Rows are built off-grid in workGridRows and added with
    ''' one AddRange while the grid is hidden and its layout suspended, then the previous sort is
    ''' reapplied. Returns False when the database read fails or any row throws; rows built before a
    ''' failing row are still added.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim allGood As Boolean
        Dim hideValues As Boolean
        Dim OnlyOne As Boolean
        Dim allowChg As Boolean
        Dim lastIgnore As Boolean
        Dim hideSecure As Boolean
        Dim hideFixed As Boolean
        Dim newDGR As DataGridViewRow
        Dim mac1 As String
        Dim tmpStr1 As String
        Dim tmpStr2 As String
        Dim tmpStr3 As String
        Dim ipSeq As String
        Dim initSt As VoipDeviceInfo.DeviceEnums.CommStates
        Dim devState As VoipDeviceInfo.DeviceEnums.ScanStates
        Dim devType As Integer
        Dim newNumHidden As Integer
        Dim dbRow As VoipDataAccess.DataItems.dbBox = Nothing
        Dim boxFilter As VoipDataAccess.DataSupport.BoxConditions
        Dim dbBoxes As Generic.List(Of VoipDataAccess.DataItems.dbBox) = Nothing
        Dim devTypes As Generic.Dictionary(Of Integer, VoipDataAccess.DataItems.dbDevType) = Nothing
        Dim workdgRow As DataGridViewRow()
        Dim workGridRows As Generic.List(Of DataGridViewRow)
        Try
            'Start as true...
            allGood = True
            'Disable clicks during the reload...
            lastIgnore = m_IgnoreClicks
            ' Saves the caller's m_IgnoreClicks so the Finally can restore it rather than force it
            ' to False, because the Load handler also holds it True.
            m_IgnoreClicks = True
            'Is this single or general...
            If Not String.IsNullOrWhiteSpace(SingleMac) Then
                ' In single mode hideSecure and hideFixed stay False, so the one device is always
                ' visible.
                OnlyOne = True
                'If there is just one, then don't hide anything...
                chkHideSecure.Visible = False
                chkHideFixed.Visible = False
            Else
                chkHideSecure.Visible = True
                chkHideFixed.Visible = True
                hideSecure = chkHideSecure.Checked
                hideFixed = chkHideFixed.Checked
            End If
            ' Hiding the grid and suspending layout avoids repainting for every row while the list
            ' is rebuilt.
            dg1.Visible = False
            dg1.SuspendLayout()
            'Clear the current device list...
            dg1.Rows.Clear()
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            newNumHidden = 0
            'start fresh...
            m_NumHiddenPasswd = 0
            ' devTypes may stay Nothing if this read fails; the type lookup below checks for that
            ' and leaves the type column blank.
            Call dbAccess.DevTypes_GetAll(devTypes)
            'Only get the required items...
            If OnlyOne Then
                ' A single MAC is read directly; Boxes_GetAll is used otherwise with sample
                ' devices excluded.
                If Not dbAccess.Boxes_GetItem(dbRow, SingleMac) Then
                    'Error already logged
                    allGood = False
                Else
                    'Only one device...
                    dbBoxes = New Generic.List(Of VoipDataAccess.DataItems.dbBox)
                    dbBoxes.Add(dbRow)
                End If
            Else
                boxFilter = New VoipDataAccess.DataSupport.BoxConditions
                boxFilter.ExcludeSample = True
                If Not dbAccess.Boxes_GetAll(dbBoxes, boxFilter) Then
                    'Error already logged
                    allGood = False
                End If
            End If
            If allGood Then
                ' An empty result leaves the grid empty, and SetupButtons in the Finally then
                ' disables the action buttons.
                If dbBoxes IsNot Nothing AndAlso dbBoxes.Count > 0 Then
                    workGridRows = New Generic.List(Of DataGridViewRow)
                    'Cycle through and add items found...
                    For Each dbRow In dbBoxes
                        Try
                            ' Reset per device so values from the previous device never carry over
                            ' when a read throws part way.
                            hideValues = True : tmpStr2 = "" : tmpStr3 = "" : tmpStr1 = ""
                            mac1 = dbRow.MacNum
                            devType = dbRow.DevType
                            tmpStr3 = dbRow.BoxName
                            tmpStr2 = dbRow.IPAddr
                            initSt = dbRow.CommState
                            devState = dbRow.ScanState
                            ' A row is changeable only for a verified device whose last scan
                            ' allows Secure and Unsecure, which means StateLoaded.
                            If dbRow.WasVerified AndAlso ProperStateForChanges(devState) Then allowChg = True Else allowChg = False
                            '****************************************************************************
                            'New password logic...
                            If (PASS_TRACK.HideBadPasswd And devState = DeviceEnums.ScanStates.StateBadPasswd) Then
                                'Don't show devices that have bad passwords...
                                hideValues = False
                                ' Devices with a bad password are counted but never added to the
                                ' grid, so the hide filters cannot reveal them; only the hidden
                                ' count label shows them.
                                m_NumHiddenPasswd += 1
                            Else
                                '****************************************************************************
                                ipSeq = DeviceSupport.BuildIPSeq(tmpStr2)
                                ' ipSeq is built from the raw address before it may be blanked
                                ' here, so sorting by IP still uses the stored value.
                                If Not DeviceSupport.IsDefinedAddress(tmpStr2) Then tmpStr2 = ""
                                'Prep the name...
                                If String.IsNullOrWhiteSpace(tmpStr3) Then tmpStr3 = mac1
                                ' The type column stays blank when the device type is not in the
                                ' table.
                                If devTypes IsNot Nothing AndAlso devTypes.ContainsKey(devType) Then
                                    tmpStr1 = devTypes(devType).Description
                                    tmpStr1 = DEVINFO.BuildDevTypeDesc(tmpStr1, devType, dbRow.OneWayFlag)
                                End If
                                'Add the row...
                                newDGR = New DataGridViewRow
                                ' CreateCells with dg1 gives the detached row one cell per grid
                                ' column, which the index-based assignments below rely on.
                                newDGR.CreateCells(dg1)
                                ' Overwritten by UpdateItemState below; a new row has no status
                                ' Tag, so UpdateItemState always repaints it.
                                newDGR.Tag = True
                                ' Makes rows at least as tall as the shield images chosen in
                                ' SetupImages: 36 for large images, 20 for small.
                                If m_MinRowHeight > newDGR.MinimumHeight Then newDGR.MinimumHeight = m_MinRowHeight
                                If OnlyOne Then newDGR.Cells(colCheck.Index).Value = True
                                newDGR.Cells(colName.Index).Value = tmpStr3
                                newDGR.Cells(colMac.Index).Value = mac1
                                newDGR.Cells(colIP.Index).Value = tmpStr2
                                newDGR.Cells(colIP.Index).Tag = ipSeq
                                newDGR.Cells(colType.Index).Value = tmpStr1
                                newDGR.Cells(colResult.Index).Value = String.Empty
                                ' Sets the row Tag, image, tooltip and styles, and must come
                                ' before the Hide Fixed check because that check reads the Tag.
                                ' For example an AlwaysSecure device gets Tag False even when
                                ' allowChg is True.
                                Call UpdateItemState(newDGR, initSt, allowChg)
                                'Check for secure items to hide...
                                If hideSecure Then
                                    If initSt = DeviceEnums.CommStates.Secure Or initSt = DeviceEnums.CommStates.AlwaysSecure Then
                                        hideValues = False
                                    End If
                                End If
                                'Check for fixed items to hide...
                                If hideFixed Then
                                    'Value will be false for items that can not change...
                                    If Not newDGR.Tag Then
                                        hideValues = False
                                    End If
                                End If
                                'Check if the item should be hidden...
                                If Not hideValues Then
                                    ' Filtered rows are still added, only hidden, so
                                    ' HideValues_Refresh can show them again later without a
                                    ' reload.
                                    newDGR.Visible = False
                                    newNumHidden += 1
                                End If
                                'Add the row to the list
                                workGridRows.Add(newDGR)
                            End If
                        Catch ex As Exception
                            ' A bad device marks the load as failed but does not stop the
                            ' remaining devices.
                            allGood = False
                            Trace.WriteLine(ex.ToString)
                        End Try
                    Next
                    If workGridRows.Count > 0 Then
                        'Add all the grid rows at once...
                        workdgRow = workGridRows.ToArray()
                        ' Added rows are not placed in sorted order, so the sort is reapplied:
                        ' status ascending on the first load, otherwise the grid's current column
                        ' and direction.
                        dg1.Rows.AddRange(workdgRow)
                        'Do we need to sort...
                        If dg1.SortedColumn Is Nothing Then
                            'Sort ascending by status...
                            dg1.Sort(colStatus, System.ComponentModel.ListSortDirection.Ascending)
                        ElseIf dg1.SortOrder = System.Windows.Forms.SortOrder.Descending Then
                            dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
                        Else
                            dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            allGood = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs even after a failure, so the grid is shown, the button state and hidden count
            ' match what was loaded, and the click flag returns to the caller's value.
            dg1.ResumeLayout()
            dg1.Visible = True
            'Update the button status...
            Call SetupButtons()
            'Update the number of hidden...
            Call SetupNumHidden(m_NumHiddenPasswd, newNumHidden)
            m_IgnoreClicks = lastIgnore
        End Try
        Return allGood
    End Function
    ''' <summary>
    ''' Runs on a worker thread and touches the grid only through the marshalling Update methods.
    ''' Device data is reread from the database, each device is checked against its stored state to
    ''' decide whether work is needed, calls are launched asynchronously with at most MaxThreads
    ''' waiting in boxAL before one is collected, and the remaining calls are drained at the end.
    ''' Returns False if any device was canceled, missing, needed a scan, could not be launched, or
    ''' finished without a stored success.
    ''' </summary>
    Private Function PerformAction(ByVal WorkItems As Generic.List(Of BASEITEM), ByRef ActionType As ActionTypes) As Boolean
        Dim allGood As Boolean
        Dim enterLock As Boolean
        Dim boxEnum As Integer
        Dim idxDone As Integer
        Dim mac1 As String
        Dim platformTag As String
        Dim tmpVer As System.Version
        Dim nextItem As BASEITEM
        Dim boxChange As Boolean
        Dim altSSHPort As Integer
        Dim errMsg As String
        Dim tmpColor As System.Drawing.Color
        Dim needCache As Boolean
        Dim anyChange As Boolean
        Dim bItem As BOXITEM
        Dim boxFTP As clsBoxFTP
        Dim initComState As DeviceEnums.CommStates
        Dim devState As DeviceEnums.ScanStates
        Dim devParams As DeviceParams
        Dim ipAddr As String
        Dim localIP As IPAddress
        Dim dataRow As VoipDataAccess.DataItems.dbBox = Nothing
        Dim macAccess As VoipDataAccess.DataSupport.BoxConditions
        Dim netOps As VoipDataAccess.DataItems.dbNetOption = Nothing
        Dim dbPasswdItems As Generic.List(Of clsPasswdItem) = Nothing
        Dim macSet As Generic.HashSet(Of String) = Nothing
        Dim boxList As Generic.Dictionary(Of String, VoipDataAccess.DataItems.dbBox) = Nothing
        Dim dgRow As DataGridViewRow = Nothing
        Dim bResults As VoipShell.SecureParams
        Dim SecAction As String = String.Empty
        Dim IAsync As IAsyncResult
        Dim boxAL As Generic.List(Of BOXITEM)
        Try
            'Set to start...
            allGood = True
            ' LaunchAction never sends an empty list, but an empty or Nothing list returns True
            ' without touching any row.
            If WorkItems IsNot Nothing AndAlso WorkItems.Count > 0 Then
                'Filter down to what is needed...
                If WorkItems.Count = 1 Then
                    ' One device is read directly; for several, a MAC filter is built so only the
                    ' needed rows are read.
                    mac1 = WorkItems.Item(0).MacNum
                    If Not dbAccess.Boxes_GetItem(dataRow, mac1) Then
                        allGood = False
                    Else
                        boxList = New Dictionary(Of String, VoipDataAccess.DataItems.dbBox)
                        boxList.Add(mac1, dataRow)
                    End If
                Else
                    ' The HashSet drops duplicate MACs before the database query.
                    macSet = New Generic.HashSet(Of String)
                    For Each nextItem In WorkItems
                        macSet.Add(nextItem.MacNum)
                    Next
                    macAccess = New VoipDataAccess.DataSupport.BoxConditions
                    macAccess.ExcludeSample = True
                    macAccess.SelectedMacs = macSet
                    If Not dbAccess.Boxes_GetAll(boxList, macAccess) Then
                        allGood = False
                    End If
                End If
                'Get the network options...
                If allGood AndAlso Not dbAccess.NetOptions_GetOptions(netOps) Then
                    'Use defaults...
                    netOps = New VoipDataAccess.DataItems.dbNetOption
                    ' Defaults are used only when the stored options cannot be read; a failed
                    ' device read above skips this block and all work.
                    Call modDefaultVIP.InitDefaults(netOps)
                End If
                'Cycle through all devices and launch the required work...
                If allGood Then
                    'Set this so we can tell if a new error message should be set..
                    errMsg = String.Empty
                    'Set default to fail...
                    tmpColor = FAIL_COLOR
                    boxAL = New Generic.List(Of BOXITEM)
                    'Get our local IP Address...
                    localIP = clsNetInterface.GetLocalIPAddress()
                    'Set this one time based on current settings...
                    enterLock = ActionType = ActionTypes.Secure
                    ' needCache is True for Secure and Unsecure only; the cache directory path
                    ' becomes SecAction for AdjustSecurity. enterLock, set just above, is True
                    ' only for Secure.
                    needCache = ActionType <> ActionTypes.Validate
                    'Launch the threads...
                    For Each nextItem In WorkItems
                        Try
                            boxChange = False
                            mac1 = nextItem.MacNum
                            dgRow = nextItem.ItemRow
                            ' errMsg and tmpColor are reset per device, and the Finally writes
                            ' them to this device's row whatever path is taken.
                            errMsg = String.Empty : tmpColor = FAIL_COLOR : altSSHPort = 0 : IAsync = Nothing : boxFTP = Nothing
                            ' Once canceled, each remaining device is marked Canceled without
                            ' contacting it, so every row shows an outcome.
                            If m_Token.IsCancellationRequested Then
                                allGood = False
                                errMsg = "Canceled"
                            ElseIf Not boxList.ContainsKey(mac1) Then
                                ' The device was not returned by the database read, for example
                                ' when it was removed after the grid was loaded.
                                allGood = False
                                errMsg = "Missing Data"
                            Else
                                dataRow = boxList(mac1)
                                boxEnum = dataRow.DevType
                                initComState = dataRow.CommState
                                devState = dataRow.ScanState
                                platformTag = dataRow.PlatformTag
                                'Do we need to modify this device...
                                If ActionType = ActionTypes.Validate Then
                                    ' Device types flagged UseTcpFTP are reported Secure at once
                                    ' without contacting the device; all other types are tested.
                                    If DEVINFO(boxEnum).CommSettings.UseTcpFTP Then
                                        errMsg = "Secure"
                                        tmpColor = GOOD_COLOR
                                    Else
                                        boxChange = True
                                    End If
                                Else
                                    ' For Secure and Unsecure the stored state decides. Secure on
                                    ' AlwaysUnsecure fails, Unsecure on AlwaysSecure fails, an
                                    ' action matching the current state succeeds with nothing to
                                    ' do, and Secure on Unsecure or Unsecure on Secure marks the
                                    ' device for change.
                                    Select Case initComState
                                        Case DeviceEnums.CommStates.AlwaysSecure
                                            errMsg = "Always Secure"
                                            If enterLock Then
                                                'Nothing to do here...
                                                tmpColor = GOOD_COLOR
                                            Else
                                                'Failed action...
                                                allGood = False
                                                tmpColor = FAIL_COLOR
                                            End If
                                        Case DeviceEnums.CommStates.AlwaysUnsecure
                                            errMsg = "Always Unsecure"
                                            If enterLock Then
                                                'Failed action...
                                                allGood = False
                                                tmpColor = FAIL_COLOR
                                            Else
                                                'Nothing to do here...
                                                tmpColor = GOOD_COLOR
                                            End If
                                        Case DeviceEnums.CommStates.Secure
                                            If enterLock Then
                                                errMsg = "Secure"
                                                tmpColor = GOOD_COLOR
                                            Else
                                                boxChange = True
                                            End If
                                        Case DeviceEnums.CommStates.Unsecure
                                            If enterLock Then
                                                boxChange = True
                                            Else
                                                errMsg = "Unsecure"
                                                tmpColor = GOOD_COLOR
                                            End If
                                        ' Unknown, Indeterminate and any other state are always
                                        ' attempted.
                                        Case Else
                                            boxChange = True
                                    End Select
                                End If
                                'Do we have a valid action?
                                If boxChange Then
                                    'Are we ok...
                                    If dataRow.WasVerified AndAlso ProperStateForAction(ActionType, devState) Then
                                        'ok nothing
                                    Else
                                        ' Work needs a verified device whose last scan allows the
                                        ' action (StateLoaded, or also StateGotFiles for Validate).
                                        ' Anything else asks for a new scan.
                                        allGood = False
                                        boxChange = False
                                        errMsg = "Scan Required"
                                        tmpColor = FAIL_COLOR
                                    End If
                                End If
                                'Actual change to device...
                                If boxChange Then
                                    'Do we need to wait on the array to have some space...
                                    If boxAL.Count >= netOps.MaxThreads Then
                                        ' Waits for one running call to finish and frees its slot.
                                        ' For example with MaxThreads 4, the fifth device waits
                                        ' here until one of the first four calls has been
                                        ' collected.
                                        If WaitForAndProcessThread(ActionType, boxAL) Then
                                            'Something changed...
                                            anyChange = True
                                        Else
                                            'Stop all processing...
                                            allGood = False
                                        End If
                                    End If
                                    'Check for cancel...
                                    If m_Token.IsCancellationRequested Then
                                        ' Cancel is checked again because the wait above may have
                                        ' been long.
                                        allGood = False
                                        errMsg = "Canceled"
                                    Else
                                        'Setup the indiv params...
                                        SecAction = "" : mac1 = dataRow.MacNum : ipAddr = dataRow.IPAddr : tmpVer = dataRow.GetVersion() : altSSHPort = DEVINFO(boxEnum).CommSettings.AltSSHPort
                                        ' The alternate SSH port is used only when the device's
                                        ' firmware version has that feature; zero means no
                                        ' alternate port is set on the test or connection.
                                        If altSSHPort > 0 AndAlso Not DEVINFO(boxEnum).UseAltSSHPort.HasFeature(tmpVer) Then altSSHPort = 0
                                        'Make sure we can get a cache directory...
                                        If needCache Then SecAction = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, mac1)
                                        ' CreateDeviceDataDir returns the directory path, and a
                                        ' blank result means no cache directory, so Secure and
                                        ' Unsecure stop here for this device; Validate skips the
                                        ' directory entirely.
                                        If needCache And String.IsNullOrWhiteSpace(SecAction) Then
                                            allGood = False
                                            errMsg = "File Cache Error"
                                        Else
                                            'Try to launch the checks
                                            Try
                                                If ActionType = ActionTypes.Validate Then
                                                    Dim tmpDel As New ValidateDeviceDelegate(AddressOf ValidateDevice)
                                                    ' No callback is passed because completion is
                                                    ' detected by waiting on the AsyncWaitHandle in
                                                    ' WaitForAndProcessThread, which also calls
                                                    ' EndInvoke.
                                                    IAsync = tmpDel.BeginInvoke(localIP, ipAddr, altSSHPort, m_Token.Token, Nothing, Nothing)
                                                Else
                                                    'Create and initialize the ftp object...
                                                    boxFTP = New clsBoxFTP(m_ShellOps)
                                                    ' A fresh parameter object per device, handed to
                                                    ' Initialize below.
                                                    bResults = New VoipShell.SecureParams
                                                    bResults.UseSecure = True
                                                    devParams = New DeviceParams(mac1, ipAddr, boxEnum, tmpVer)
                                                    ' Passwords for this device type's configured
                                                    ' password, as tracked by PASS_TRACK, are given to
                                                    ' the FTP object to try.
                                                    dbPasswdItems = PASS_TRACK.GetPasswdsAsItems(DEVINFO(boxEnum).CommSettings.Passwd)
                                                    ' Passing the token lets a running device call
                                                    ' observe a cancel from the form.
                                                    boxFTP.Initialize(devParams, bResults, netOps, dbPasswdItems, m_Token.Token, localIP)
                                                    'Launch the process...
                                                    Dim tmpDel As New clsBoxFTP.AdjustSecurityDelegate(AddressOf boxFTP.AdjustSecurity)
                                                    ' enterLock, True only for Secure, is the only
                                                    ' argument that differs between a Secure and an
                                                    ' Unsecure run.
                                                    IAsync = tmpDel.BeginInvoke(SecAction, enterLock, Nothing, Nothing)
                                                End If
                                            Catch ex As Exception
                                                Trace.WriteLine(ex.ToString)
                                            End Try
                                            'Is the process launched...
                                            If IAsync Is Nothing Then
                                                ' A launch failure leaves no call to collect, so the
                                                ' FTP object is disposed here instead of in
                                                ' WaitForAndProcessThread.
                                                allGood = False
                                                'This could be caused by the following...
                                                ' (1) Canceled Operation...
                                                ' (2) Running out of memory...
                                                errMsg = "Tool Error"
                                                If boxFTP IsNot Nothing Then
                                                    boxFTP.Dispose()
                                                    boxFTP = Nothing
                                                End If
                                            Else
                                                'Add the info to the array and add a small delay to avoid a collision...
                                                errMsg = "Working..."
                                                tmpColor = WORK_COLOR
                                                ' Snapshots the database values read before the
                                                ' call; WaitForAndProcessThread compares them with
                                                ' the result to decide what to store.
                                                bItem = New BOXITEM(nextItem)
                                                bItem.DevType = boxEnum
                                                bItem.PlatformTag = platformTag
                                                bItem.ScanState = devState
                                                bItem.CommState = initComState
                                                bItem.UseSecure = dataRow.UseSecure
                                                bItem.IAsync = IAsync
                                                bItem.BoxFTP = boxFTP
                                                ' From here boxAL owns the IAsyncResult and the FTP
                                                ' object; WaitForAndProcessThread disposes both when
                                                ' it collects the item.
                                                boxAL.Add(bItem)
                                                milliseconds(125)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            allGood = False
                            Trace.WriteLine(ex.ToString)
                        Finally
                            ' Launched devices show Working... in WORK_COLOR, which
                            ' WaitForAndProcessThread later replaces with the final result.
                            Call UpdateItemResult(dgRow, errMsg, tmpColor)
                        End Try
                    Next
                    'Wait for the threads to finish...
                    Do While boxAL.Count > 0
                        ' WaitForAndProcessThread removes the item it collects, so the count
                        ' normally drops by one each pass; if it stays the same, the loop exits
                        ' instead of spinning, and the result becomes False.
                        idxDone = boxAL.Count
                        ' True means a result was stored and shown; that sets anyChange, and the
                        ' Finally then asks the main form to refresh its secure communication
                        ' display.
                        If WaitForAndProcessThread(ActionType, boxAL) Then
                            'Something changed...
                            anyChange = True
                        Else
                            'Stop all processing...
                            allGood = False
                        End If
                        'Check for cancel or an infinite loop...
                        If boxAL.Count > 0 AndAlso boxAL.Count = idxDone Then
                            allGood = False
                            Exit Do
                        End If
                    Loop
                End If
            End If
        Catch ex As Exception
            allGood = False
            Trace.WriteLine(ex.ToString)
        Finally
            'Are we updating the GUI...
            If anyChange Then frmMaine.DefInstance.RefreshSecureComm()
        End Try
        Return allGood
    End Function
    ''' <summary>
    ''' Secure and Unsecure need a last scan of StateLoaded; Validate also accepts StateGotFiles. Any other
    ''' action or state returns False.
    ''' </summary>
    Private Function ProperStateForAction(ByVal ActionType As ActionTypes, ByVal ScanState As DeviceEnums.ScanStates) As Boolean
        Dim retFlag As Boolean
        Try
            Select Case ActionType
                Case ActionTypes.Secure, ActionTypes.Unsecure
                    If ScanState = DeviceEnums.ScanStates.StateLoaded Then retFlag = True
                Case ActionTypes.Validate
                    If (ScanState = DeviceEnums.ScanStates.StateLoaded Or ScanState = DeviceEnums.ScanStates.StateGotFiles) Then
                        retFlag = True
                    End If
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retFlag
    End Function
    ''' <summary>
    ''' Whether a row may later be secured or unsecured follows the Secure rule, which means
    ''' StateLoaded only.
    ''' </summary>
    Private Function ProperStateForChanges(ByVal ScanState As DeviceEnums.ScanStates) As Boolean
        Return ProperStateForAction(ActionTypes.Secure, ScanState)
    End Function
    ''' <summary>
    ''' Called on the UI thread by LaunchAction just before the worker starts.
    ''' </summary>
    Private Sub SetEnvironmentActive(ByVal StatusMsg As String)
        Try
            ' Setting m_Active first blocks buttons, cell edits, filter refresh and closing for
            ' the whole run.
            m_Active = True
            chkHideSecure.Enabled = False
            chkHideFixed.Enabled = False
            'Setup the cancel token...
            Call InitCancelToken(m_Token)
            ' A new token per run, so a cancel from a previous run does not carry over.
            cmdCancel.Visible = True
            'Update the status bar (could be required from a thread)...
            Call UpdateStatusBarMsg(StatusMsg, WORK_COLOR)
            'Set the cursor to wait state...
            Me.Cursor = Cursors.WaitCursor
            dg1.Cursor = Cursors.WaitCursor
            ' Turning off sorting keeps row order fixed while results arrive; SetEnvironmentNormal
            ' turns it back on.
            For Each xCol As DataGridViewColumn In dg1.Columns
                xCol.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Callable from any thread. Invoke waits for the UI thread, so ActionComplete returns only
    ''' after the form has been restored.
    ''' </summary>
    Private Sub SetEnvironmentNormal(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvNormalDelegate(AddressOf SetEnvironmentNormal), New Object() {msgStr, msgColor})
            Else
                Try
                    chkHideSecure.Enabled = True
                    chkHideFixed.Enabled = True
                    cmdCancel.Visible = False
                    Call UpdateStatusBarMsg(msgStr, msgColor)
                    ' Every column becomes sortable again except the check column.
                    For Each xCol As DataGridViewColumn In dg1.Columns
                        If xCol.Index = colCheck.Index Then
                            xCol.SortMode = DataGridViewColumnSortMode.NotSortable
                        Else
                            xCol.SortMode = DataGridViewColumnSortMode.Automatic
                        End If
                    Next
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    'Set the cursor to ready...
                    dg1.Cursor = Cursors.Default
                    Me.Cursor = Cursors.Default
                    ' Cleared in the Finally so the form becomes usable even if restoring a
                    ' control throws.
                    m_Active = False
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing for Nothing or when the row is already in the requested state. Hiding a row
    ''' also unchecks it so it cannot be picked up by LaunchAction; showing a row does not check it
    ''' again.
    ''' </summary>
    Private Sub SetRowVisible(ByVal dgRow As DataGridViewRow, ByVal IsVisible As Boolean)
        Try
            If dgRow IsNot Nothing Then
                If dgRow.Visible <> IsVisible Then
                    If IsVisible Then
                        dgRow.Visible = True
                    Else
                        dgRow.Visible = False
                        dgRow.Cells(colCheck.Index).Value = False
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables by the total row count, hidden rows included.
    ''' </summary>
    Private Sub SetupButtons()
        Try
            If dg1.Rows.Count = 0 Then
                cmdAll.Enabled = False
                cmdNone.Enabled = False
                cmdLock.Enabled = False
                cmdUnlock.Enabled = False
                cmdValidate.Enabled = False
            Else
                cmdAll.Enabled = True
                cmdNone.Enabled = True
                cmdLock.Enabled = True
                cmdUnlock.Enabled = True
                cmdValidate.Enabled = True
            End If
            'Do we need to hide All and None...
            If Not String.IsNullOrWhiteSpace(SingleMac) Then
                ' In single mode the two selection buttons are hidden, and Lock and Unlock are
                ' shifted left into their space.
                cmdAll.Visible = False
                cmdNone.Visible = False
                'Set the loc...
                cmdLock.Left = cmdAll.Left
                ' Places Unlock right of Lock with a 6 pixel gap scaled to the current display
                ' factor; Validate keeps its designer position.
                cmdUnlock.Left = cmdLock.Left + cmdLock.Width + m_Scaler.ScaleWidthByCurrent(6)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Must run before LoadDevices, because UpdateItemState assigns the no-change styles created
    ''' here.
    ''' </summary>
    Private Function SetupDeviceList() As Boolean
        Dim allGood As Boolean
        Dim horiStyle As DataGridViewCellStyle
        Try
            allGood = True
            'Align the header of the status column to the center...
            horiStyle = New DataGridViewCellStyle
            horiStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            colStatus.HeaderCell.Style = horiStyle
            colStatus.MinimumWidth = m_Scaler.ScaleWidthByCurrent(50)
            'Configure the special styles used on the screen...
            m_NoChangeCheckStyle = colCheck.DefaultCellStyle.Clone()
            ' Cloning leaves the column defaults untouched, so UpdateItemState can still reset
            ' cells to colCheck.DefaultCellStyle and colStatus.DefaultCellStyle.
            m_NoChangeCheckStyle.BackColor = NO_CHANGE_COLOR
            m_NoChangeCheckStyle.SelectionBackColor = NO_CHANGE_COLOR
            m_NoChangeStatusStyle = colStatus.DefaultCellStyle.Clone()
            m_NoChangeStatusStyle.BackColor = NO_CHANGE_COLOR
            m_NoChangeStatusStyle.SelectionBackColor = NO_CHANGE_COLOR
        Catch ex As Exception
            allGood = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return allGood
    End Function
    ''' <summary>
    ''' m_Scaler chooses between two matching sets: large images with 32 pixel status strip images
    ''' and 36 pixel rows, or small images with 16 pixel images and 20 pixel rows. Must run before
    ''' LoadDevices, which uses the images and row height.
    ''' </summary>
    Private Function SetupImages() As Boolean
        Dim allGood As Boolean
        Try
            'Based on the size setup the appropriate images...
            If m_Scaler.UseLargeImages Then
                'Setup Images...
                m_ImageUnknown = My.Resources.ShieldGrayLarge
                m_ImageSecure = My.Resources.ShieldGreenLarge
                m_ImageUnsecure = My.Resources.ShieldRedLarge
                m_ImageWarning = My.Resources.ShieldYellowLarge
                'Initialize the values...
                m_MinRowHeight = 36
                'Setup the main dialog buttons...
                cmdLock.Image = My.Resources.ShieldGreenLarge
                cmdUnlock.Image = My.Resources.ShieldRedLarge
                cmdRefresh.Image = My.Resources.VertRefreshLarge
                cmdSettings.Image = My.Resources.GearLarge
                'Setup tool strip objects...
                StatusStrip1.ImageScalingSize = New Size(32, 32)
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                'Setup Images...
                m_ImageUnknown = My.Resources.ShieldGraySmall
                m_ImageSecure = My.Resources.ShieldGreenSmall
                m_ImageUnsecure = My.Resources.ShieldRedSmall
                m_ImageWarning = My.Resources.ShieldYellowSmall
                'Initialize the values...
                m_MinRowHeight = 20
                'Setup the main dialog buttons...
                cmdLock.Image = My.Resources.ShieldGreenSmall
                cmdUnlock.Image = My.Resources.ShieldRedSmall
                cmdRefresh.Image = My.Resources.VertRefreshSmall
                cmdSettings.Image = My.Resources.GearSmall
                'Setup tool strip objects...
                StatusStrip1.ImageScalingSize = New Size(16, 16)
                cmdCancel.Image = My.Resources.CancelSmall
            End If
            allGood = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            allGood = False
        End Try
        Return allGood
    End Function
    ''' <summary>
    ''' Adds both counts, for example 2 hidden for bad passwords plus 1 hidden by filters gives "( 3
    ''' Devices Hidden )"; exactly 1 uses the singular text, and 0 hides the label.
    ''' </summary>
    Private Sub SetupNumHidden(ByVal NumPasswd As Integer, ByVal NumTemp As Integer)
        Try
            Dim NumHidden As Integer = NumPasswd + NumTemp
            If NumHidden = 1 Then
                lblNumHidden.Text = "( 1 Device Hidden )"
            Else
                lblNumHidden.Text = String.Format("( {0} Devices Hidden )", NumHidden)
            End If
            lblNumHidden.Visible = NumHidden > 0
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Refresh only reapplies the filters, so it is shown only while at least one filter box is
    ''' checked.
    ''' </summary>
    Private Sub SetupRefreshButton()
        Try
            'Show Refresh Is it makes since...
            If chkHideSecure.Checked Or chkHideFixed.Checked Then
                cmdRefresh.Visible = True
            Else
                cmdRefresh.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Uses Invoke, so the worker waits until the row has been updated. Sets the result text first
    ''' and then the state, image and changeable flag.
    ''' </summary>
    Private Sub UpdateItemData(ByVal dgRow As DataGridViewRow, ByVal ItemData As ResultData)
        Try
            If dgRow IsNot Nothing And ItemData IsNot Nothing Then
                If dg1.InvokeRequired Then
                    dg1.Invoke(New UpdateItemDataDelegate(AddressOf UpdateItemData), New Object() {dgRow, ItemData})
                Else
                    Call UpdateItemResult(dgRow, ItemData.ResultMsg, ItemData.ResultColor)
                    Call UpdateItemState(dgRow, ItemData.CommState, ItemData.AllowChange)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Safe to call from any thread through Invoke. A blank message is stored as an empty string,
    ''' and the color goes on this cell's own style.
    ''' </summary>
    Private Sub UpdateItemResult(ByVal dgRow As DataGridViewRow, ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
        Try
            If dgRow IsNot Nothing Then
                If dg1.InvokeRequired Then
                    dg1.Invoke(New UpdateItemResultDelegate(AddressOf UpdateItemResult), New Object() {dgRow, msgStr, msgColor})
                Else
                    ' Also used by LaunchAction to clear old results from every row before a new
                    ' run.
                    dgRow.Cells(colResult.Index).Value = If(String.IsNullOrWhiteSpace(msgStr), String.Empty, msgStr)
                    dgRow.Cells(colResult.Index).Style.ForeColor = msgColor
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Repaints only when the state or changeable flag differs from the row's stored tags.
    ''' AlwaysSecure and AlwaysUnsecure rows are never changeable and both cells turn gray; other
    ''' rows follow AllowChange. For example Secure with AllowChange False gets a gray check cell, a
    ''' normal status cell and Tag False, so Hide Fixed will hide it.
    ''' </summary>
    Private Sub UpdateItemState(ByVal dgRow As DataGridViewRow, ByVal CommState As VoipDeviceInfo.DeviceEnums.CommStates, ByVal AllowChange As Boolean)
        Dim DoUpdate As Boolean
        Try
            If dgRow IsNot Nothing Then
                If dg1.InvokeRequired Then
                    dg1.Invoke(New UpdateItemStateDelegate(AddressOf UpdateItemState), New Object() {dgRow, CommState, AllowChange})
                Else
                    If Not DoUpdate Then
                        ' A new row has no status Tag, so it is always painted the first time.
                        If dgRow.Cells(colStatus.Index).Tag Is Nothing Then
                            DoUpdate = True
                        ElseIf CInt(dgRow.Cells(colStatus.Index).Tag) <> CInt(CommState) Then
                            DoUpdate = True
                        End If
                    End If
                    If Not DoUpdate Then
                        If dgRow.Tag Is Nothing Then
                            DoUpdate = True
                        ElseIf CBool(dgRow.Tag) <> AllowChange Then
                            DoUpdate = True
                        End If
                    End If
                    If DoUpdate Then
                        dgRow.Cells(colStatus.Index).Tag = CommState
                        dgRow.Cells(colStatus.Index).Value = GetImageFromState(CommState)
                        dgRow.Cells(colStatus.Index).ToolTipText = GetToolTipFromState(CommState)
                        ' The Always states override AllowChange, so even a True value leaves the
                        ' row unchangeable.
                        If CommState = DeviceEnums.CommStates.AlwaysSecure Or CommState = DeviceEnums.CommStates.AlwaysUnsecure Then
                            'always configured for a specific state and can not be changed...
                            dgRow.Tag = False
                            dgRow.Cells(colCheck.Index).Style = m_NoChangeCheckStyle
                            dgRow.Cells(colStatus.Index).Style = m_NoChangeStatusStyle
                        ElseIf AllowChange Then
                            dgRow.Tag = True
                            dgRow.Cells(colCheck.Index).Style = colCheck.DefaultCellStyle
                            dgRow.Cells(colStatus.Index).Style = colStatus.DefaultCellStyle
                        Else
                            dgRow.Tag = False
                            dgRow.Cells(colCheck.Index).Style = m_NoChangeCheckStyle
                            dgRow.Cells(colStatus.Index).Style = colStatus.DefaultCellStyle
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other Update methods this uses BeginInvoke, so a worker caller does not wait for
    ''' the status bar.
    ''' </summary>
    Private Sub UpdateStatusBarMsg(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg), New Object() {msgStr, msgColor})
            Else
                ' A blank message is shown as a single space.
                Me.StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
                Me.StatusLabelMsg.ForeColor = msgColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a thread pool thread through ValidateDeviceDelegate. SecureTest is bound to the
    ''' local address, and the alternate SSH port is applied only when positive.
    ''' </summary>
    Private Function ValidateDevice(ByVal LocalIP As IPAddress, ByVal IPAddr As String, ByVal AltSSHPort As Integer, ByVal Token As CancellationToken) As VoipShell.SecureResult
        Dim stObj As SecureTest
        Dim retRes As New VoipShell.SecureResult
        Try
            'Create and initialize the test object...
            stObj = New SecureTest(LocalIP)
            'Is an alternate ssh port required...
            If AltSSHPort > 0 Then stObj.SSHPort = AltSSHPort
            ' On an exception the new, unfilled SecureResult created above is returned rather than
            ' Nothing.
            retRes = stObj.PerformTest(IPAddr, Token)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retRes
    End Function
    ''' <summary>
    ''' Waits for any one call in boxAL to finish, removes it, ends it through the delegate type
    ''' matching the action, disposes its resources, and applies the result to the row and the
    ''' database. Returns True when the list is empty or a successful result was stored; a failed
    ''' call or a failed database commit returns False.
    ''' </summary>
    Private Function WaitForAndProcessThread(ByVal ActionType As ActionTypes, ByRef boxAL As Generic.List(Of BOXITEM)) As Boolean
        Dim retFlag As Boolean
        Dim bIdx As Integer
        Dim idxEnum As Integer
        Dim keepAlive As Boolean
        Dim isSecure As Boolean
        Dim LogDevice As String = ""
        Dim mac1 As String
        Dim devType As Integer
        Dim platformTag As String
        Dim codeTag As String
        Dim goodFlag As Boolean
        Dim allowChg As Boolean
        Dim oldSt As VoipDeviceInfo.DeviceEnums.CommStates
        Dim newSt As VoipDeviceInfo.DeviceEnums.CommStates
        Dim devState As DeviceEnums.ScanStates
        Dim lockAccess As Boolean
        Dim tmpItem As BOXITEM
        Dim rData As ResultData
        Dim dgRow As DataGridViewRow
        Dim AsyncRes As AsyncResult
        Dim sResult As VoipShell.SecureResult
        Dim fResult As FTPResult
        Try
            'Assume nothing to do here...
            retFlag = False : codeTag = String.Empty
            If boxAL.Count = 0 Then
                'Nothing to do here...
                retFlag = True
            Else
                ' One handle per item, in the same order as boxAL, so the index returned by
                ' WaitForDoneHandle maps straight back to the list item.
                Dim LogHandles(boxAL.Count - 1) As WaitHandle
                For bIdx = 0 To (boxAL.Count - 1)
                    LogHandles(bIdx) = boxAL(bIdx).IAsync.AsyncWaitHandle
                Next
                idxEnum = WaitForDoneHandle(LogHandles)
                ' The item is taken before it is removed, and its values are copied out below.
                tmpItem = boxAL(idxEnum)
                'Remove the thread from the array...
                boxAL.RemoveAt(idxEnum)
                'Pick up the values...
                dgRow = tmpItem.ItemRow
                mac1 = tmpItem.MacNum
                devType = tmpItem.DevType
                platformTag = tmpItem.PlatformTag
                devState = tmpItem.ScanState
                ' newSt starts equal to the stored state, so nothing is written unless a good
                ' result changes it.
                oldSt = tmpItem.CommState : newSt = oldSt
                ' keepAlive holds the stored UseSecure value and isSecure may change below; the
                ' database is written only when they differ or the state changed.
                keepAlive = tmpItem.UseSecure : isSecure = keepAlive
                'Get the check state...
                If dgRow.Tag IsNot Nothing Then allowChg = CBool(dgRow.Tag)
                'Try to grab the data from failed launches...
                Try
                    ' The cast to AsyncResult reaches AsyncDelegate, whose type must match the one
                    ' used to launch this action.
                    AsyncRes = DirectCast(tmpItem.IAsync, AsyncResult)
                    If ActionType = ActionTypes.Validate Then
                        sResult = DirectCast(AsyncRes.AsyncDelegate, ValidateDeviceDelegate).EndInvoke(tmpItem.IAsync)
                        ' A result that is neither canceled, secure nor unsecure leaves goodFlag
                        ' False and codeTag empty, so the row shows Failed.
                        If sResult IsNot Nothing Then
                            If sResult.Canceled Then
                                codeTag = "Canceled"
                            ElseIf sResult.IsSecure(False) Then
                                ' For example, a secure result for a device stored as Unsecure,
                                ' whose type is not always secure on its platform, becomes Secure
                                ' and changeable.
                                goodFlag = True : codeTag = GetActionString(ActionTypes.Secure, False)
                                ' A device already stored as AlwaysSecure, or whose type is always
                                ' secure on this platform, becomes AlwaysSecure and unchangeable.
                                If oldSt = DeviceEnums.CommStates.AlwaysSecure OrElse DEVINFO(devType).AlwaysSecureComm(platformTag) Then
                                    allowChg = False : newSt = DeviceEnums.CommStates.AlwaysSecure
                                Else
                                    allowChg = True : newSt = DeviceEnums.CommStates.Secure
                                End If
                            ElseIf sResult.IsUnsecure Then
                                ' An unsecure result keeps AlwaysUnsecure when that was stored,
                                ' otherwise becomes Unsecure and changeable.
                                goodFlag = True : codeTag = GetActionString(ActionTypes.Unsecure, False)
                                If oldSt = DeviceEnums.CommStates.AlwaysUnsecure Then
                                    allowChg = False : newSt = DeviceEnums.CommStates.AlwaysUnsecure
                                Else
                                    allowChg = True : newSt = DeviceEnums.CommStates.Unsecure
                                End If
                            End If
                        End If
                    Else
                        ' For Secure and Unsecure the FTP call's result decides success; on
                        ' failure its error message is shown on the row.
                        fResult = DirectCast(AsyncRes.AsyncDelegate, clsBoxFTP.AdjustSecurityDelegate).EndInvoke(tmpItem.IAsync)
                        If fResult.Success Then
                            goodFlag = True : allowChg = True : codeTag = GetActionString(ActionType, False)
                            ' A successful call sets the state matching the action, which differs
                            ' from the stored state unless the device already matched it.
                            newSt = If(ActionType = ActionTypes.Secure, DeviceEnums.CommStates.Secure, DeviceEnums.CommStates.Unsecure)
                        Else
                            codeTag = fResult.ErrorMsg
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
                'Dispose of resources...
                tmpItem.IAsync.AsyncWaitHandle.Dispose()
                ' The wait handle and FTP object are released here even when EndInvoke threw
                ' above.
                tmpItem.IAsync = Nothing
                If tmpItem.BoxFTP IsNot Nothing Then tmpItem.BoxFTP.Dispose() : tmpItem.BoxFTP = Nothing
                ' A failed result changes only the row's message; the database and the row's state
                ' are left as they were.
                If Not goodFlag Then
                    If String.IsNullOrWhiteSpace(codeTag) Then
                        Call UpdateItemResult(dgRow, "Failed", FAIL_COLOR)
                    Else
                        Call UpdateItemResult(dgRow, codeTag, FAIL_COLOR)
                    End If
                Else
                    'Prep the new result data...
                    rData = New ResultData
                    rData.CommState = newSt
                    rData.ResultColor = GOOD_COLOR
                    rData.ResultMsg = codeTag
                    'Are changes allowed...
                    If allowChg AndAlso ProperStateForChanges(devState) Then
                        ' A good result alone does not make the row changeable; the scan state
                        ' must also allow changes. For example, a validated device whose last scan
                        ' was StateGotFiles gets its new state but stays unchangeable.
                        rData.AllowChange = True
                    Else
                        'Changes not allowed...
                        allowChg = False
                        ' Keeps the local flag in line with what is stored in rData.
                        rData.AllowChange = False
                    End If
                    'Is the operation locked...
                    Select Case ActionType
                        ' Secure and Validate can only turn UseSecure on, when the new state is
                        ' Secure or AlwaysSecure; they never turn it off.
                        Case ActionTypes.Secure, ActionTypes.Validate
                            If newSt = DeviceEnums.CommStates.Secure Or newSt = DeviceEnums.CommStates.AlwaysSecure Then
                                isSecure = True
                            End If
                        Case ActionTypes.Unsecure
                            ' Unsecure clears UseSecure only when USE_SECURE_COMM is False and the
                            ' device type is not always secure on its platform; otherwise the
                            ' stored value stays.
                            If USE_SECURE_COMM = False AndAlso DEVINFO(devType).AlwaysSecureComm(platformTag) = False Then
                                isSecure = False
                            End If
                    End Select
                    '####################################################################################################################
                    'Update GUI & Database based on last requested action...
                    Try
                        ' Starts True so a result that changes nothing needs no transaction and
                        ' still counts as success.
                        lockAccess = True
                        ' For example, a Secure run on an Unsecure device with UseSecure already
                        ' True writes only the comm state; if UseSecure was False, both updates go
                        ' in the same transaction.
                        If newSt <> oldSt Or isSecure <> keepAlive Then
                            'Start a SQL Transaction to UPDATE
                            If Not dbAccess.Transaction_Begin(LogDevice) Then
                                ' No transaction could be started, so nothing is written and the
                                ' row shows the commit error.
                                lockAccess = False
                            Else
                                'Are we changing comm state...
                                If lockAccess Then
                                    If newSt <> oldSt Then
                                        'Update the state
                                        If Not dbAccess.Boxes_SetCommState(mac1, newSt) Then lockAccess = False
                                    End If
                                End If
                                'Are we changing secure comm...
                                If lockAccess Then
                                    If isSecure <> keepAlive Then
                                        If Not dbAccess.Boxes_SetUseSecure(mac1, isSecure, False) Then lockAccess = False
                                    End If
                                End If
                                'Check for rollback or commit...
                                If Not lockAccess Then
                                    'Abort the transaction...
                                    dbAccess.Transaction_Rollback()
                                Else
                                    'Commit the transaction...
                                    If Not dbAccess.Transaction_Commit() Then lockAccess = False
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception during the updates rolls back the transaction and reports
                        ' the commit error.
                        lockAccess = False
                        'Abort the transaction...
                        dbAccess.Transaction_Rollback(LogDevice)
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' On success the row gets the new message, state, image and changeable
                        ' flag; on failure it keeps its old state and shows Data Commit Error.
                        If lockAccess Then
                            'Update the result...
                            retFlag = True
                            Call UpdateItemData(dgRow, rData)
                        Else
                            'Problem with the database access...
                            Call UpdateItemResult(dgRow, "Data Commit Error", FAIL_COLOR)
                        End If
                    End Try
                    '#######################################################################
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return retFlag
    End Function
End Class
