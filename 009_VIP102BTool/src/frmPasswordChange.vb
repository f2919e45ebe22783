' Runs the form that changes the login password on a batch of checked devices. LoadDevices fills
' m_AllBoxes from the database, and chkOnlyInvalid_CheckedChanged rebuilds the list view from it.
' cmdChange_Click validates the entries, copies the checked boxes into clsChangeItem objects and
' starts ChangePasswords on a delegate thread. That worker sends each box either down the message
' path (ChangeByMessage, one box at a time) or into a pool of ChangeByShell delegate calls drained
' by WaitForAndProcessThread, and may repeat a second round for boxes the secure tracker returns.
' ChangeComplete reports the outcome, and the form stays locked through m_AreChanging until
' Continue reloads the devices.
Imports System.Net.IPAddress
Imports System.Threading
Imports VoipDataAccess.AccessHost
Imports VoipDataAccess.AccessUpdate
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport

''' <summary>
''' The form moves through three phases: SetEnvironmentNormal for editing, SetEnvironmentStart while
''' the worker runs, and SetEnvironmentStop after the worker ends. Only cmdContinue_Click returns
''' the form to the normal phase.
''' </summary>
Friend Class frmPasswordChange
    Inherits Form

    '   shell interaction -- time to flash
    Private Const FlashOff As Integer = 200
    Private Const FlashOn As Integer = 2000

    Private Const HTTPTimeout As Integer = 8000  '   8 seconds

    ''' <summary>
    ''' Serves both as the displayed result text for a changed box and as the marker that
    ''' chkOnlyInvalid_CheckedChanged reads back to tell which checked rows already succeeded.
    ''' </summary>
    Private Const SuccessStr As String = "Successful"

    '   local data
    Private m_NetOps As dbNetOption
    ''' <summary>
    ''' Read once at load and passed to every clsBoxFTP and every ShellSettings, so all connections
    ''' in a run share the same shell options.
    ''' </summary>
    Private m_ShellOps As VoipShell.ShellOptions
    ''' <summary>
    ''' True from SetEnvironmentStart until SetEnvironmentNormal. While it is set, Close, All, None,
    ''' Change and column sorting do nothing and the form refuses to close. It stays True after the
    ''' worker ends, until Continue is clicked.
    ''' </summary>
    Private m_AreChanging As Boolean
    ''' <summary>
    ''' While True, lv1_ItemCheck reverts every check change, which freezes the selection the worker
    ''' was handed.
    ''' </summary>
    Private m_IgnoreChecks As Boolean
    ''' <summary>
    ''' Cancelled by Stop. The workers poll IsCancellationRequested between boxes and pass its Token
    ''' into the FTP and shell settings, so connections already running can see it too. It is
    ''' disposed when the form closes.
    ''' </summary>
    Private m_Token As CancellationTokenSource = Nothing
    ''' <summary>
    ''' Gets one entry per loaded box in LoadDevices and hands out secure parameters per MAC. It
    ''' records each attempt's result and, after round one, yields the MACs to retry.
    ''' </summary>
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Loaded boxes keyed by MacNum. Each ListViewItem.Name holds the same key, which is how
    ''' checked rows are mapped back to boxes.
    ''' </summary>
    Private m_AllBoxes As Dictionary(Of String, dbBox) = Nothing
    ''' <summary>
    ''' Device types by id, used only to build the text of the type column.
    ''' </summary>
    Private m_DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
    ''' <summary>
    ''' Refreshed at the start of each round in ChangePasswords and read by the shell and FTP paths;
    ''' it holds Any until the first run.
    ''' </summary>
    Private m_LocalIP As Net.IPAddress = Net.IPAddress.Any

    Private ListSorter As clsListViewSorter


    ''' <summary>
    ''' Copies the box fields the worker needs, taken on the UI thread in cmdChange_Click, so
    ''' ChangePasswords reads only this list. lvItem is reached only through UpdateItemStatus.
    ''' IAsync holds the pending ChangeByShell call while the item sits in the thread list.
    ''' </summary>
    Private Class clsChangeItem

        Public Sub New()

            MyBase.New()

        End Sub

        Public Property MacNum As String = ""
        Public Property IPAddr As String = ""
        Public Property DevType As Integer = 0
        Public Property PlatformTag As String = ""
        Public Property ScanState As Integer = 0
        Public Property VersObj As Version = Nothing
        Public Property IAsync As IAsyncResult = Nothing
        Public Property lvItem As ListViewItem = Nothing

    End Class


    ''' <summary>
    ''' Matches ChangeByShell, so each shell-path box can be started with BeginInvoke and later
    ''' finished with EndInvoke in WaitForAndProcessThread.
    ''' </summary>
    Private Delegate Function ChangeByShellDelegate(MacNum As String, IPAddr As String, DevType As Integer, PlatformTag As String, _
                                                    CurrentPasswd As String, NewPasswd As String) As Boolean

    ''' <summary>
    ''' Matches ChangePasswords. Its ByRef flag comes back through EndInvoke in ChangeComplete, not
    ''' through the variable that was passed to BeginInvoke.
    ''' </summary>
    Private Delegate Function ChangePasswordsDelegate(BoxItems As List(Of clsChangeItem), CurrentPasswd As String, NewPasswd As String, _
                                                      SetMain As Boolean, DoRemember As Boolean, ByRef AnyStateChanged As Boolean) As Boolean
    ''' <summary>
    ''' Kept as a field because ChangeComplete must call EndInvoke on the same delegate instance
    ''' that began the call.
    ''' </summary>
    Private changeDeleg As ChangePasswordsDelegate = Nothing

    Sub New()
        MyBase.New()

        '   This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Lets the base class scale the form, then scales the list view's column widths by the same
    ''' factor. Errors are only traced, so a scaling failure doesn't reach the caller.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        '   5/9/09 - had problem where hundreds of these events are being
        '   called over and over in some environments... don't know what's going
        '   on but this helps...

        Try

            MyBase.ScaleControl(factor, specified)

            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Sets up shared state before LoadDevices. The shell options and the secure tracker must exist
    ''' first, because LoadDevices clears and fills the tracker. The Finally puts the form into the
    ''' editing state even if setup threw partway.
    ''' </summary>
    Private Sub frmPasswordChange_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try


            m_IgnoreChecks = False
            Me.Icon = My.Resources.BoxGray

            InitCancelToken(m_Token)

            '   Shell options
            m_ShellOps = GetVoipShellOptions()
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)

            '   listview sorting
            ListSorter = New clsListViewSorter

            '   get all dev types
            dbAccess.DevTypes_GetAll(m_DevTypes)
            '   get network options -- this is used to get the device configuration
            If dbAccess.NetOptions_GetOptions(m_NetOps) = False Then
                ' Without stored network options, a default set is built, so m_NetOps is not
                ' Nothing when ChangePasswords later reads MaxThreads and ChangeByShell reads
                ' SSHConnectSeconds.
                m_NetOps = New dbNetOption
                Call InitDefaults(m_NetOps)
            End If

            '   password restirctions
            txtCurrent.MaxLength = 8
            txtNew.MaxLength = 8
            txtConfirmNew.MaxLength = 8

            '   allow setting as main tool password BY DEFAULT
            chkSetMain.Checked = True

            '   "remember password" is set as per the user's preferences
            chkRemember.Checked = GetBoolFromReg(REG_KEY_PASSWD_REM_FLAG, REG_DEF_PASSWD_REM_FLAG)

            '   show/hide the "show only boxes with invalid passwords" checkbox
            '   based on the gui tracker options
            If PASS_TRACK.HideBadPasswd = True Then
                chkOnlyInvalid.Visible = False
            Else
                chkOnlyInvalid.Visible = True
            End If

            '   load all devices
            LoadDevices()


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            SetEnvironmentNormal()

        End Try

    End Sub

    ''' <summary>
    ''' Cancels any close attempt, including the window's own close button, while m_AreChanging is
    ''' set.
    ''' </summary>
    Private Sub frmPasswordChange_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try


            If m_AreChanging Then
                e.Cancel = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Disposes the token and the tracker. Closing is blocked while m_AreChanging is set, so this
    ''' happens only before any run or after Continue has followed a finished run.
    ''' </summary>
    Private Sub frmPasswordChange_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Try

            '   dispose tokens
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If

            '   dispose of secure tracker
            If m_SecureTracker IsNot Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdClose_Click( _
        ByVal eventSender As System.Object, _
        ByVal eventArgs As System.EventArgs) _
        Handles cmdClose.Click

        Try

            If Not m_AreChanging Then
                Me.Close()
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Checks every row currently in lv1 and is ignored during a run. Boxes left out by the
    ''' invalid-only filter have no row, so they stay unchecked.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click

        Try

            If m_AreChanging Then
                Exit Sub
            End If

            Dim lvItem As ListViewItem
            For Each lvItem In lv1.Items
                lvItem.Checked = True
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Unchecks every row in lv1; it is ignored during a run, like Select All.
    ''' </summary>
    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click

        Try

            If m_AreChanging Then
                Exit Sub
            End If

            Dim lvItem As ListViewItem
            For Each lvItem In lv1.Items
                lvItem.Checked = False
            Next


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Validates in a fixed order and stops at the first problem through okay: a selection, the
    ''' current password, the new password, a check that the two differ, then a Yes confirmation.
    ''' Only then does it start the worker, and everything the worker needs is captured here on the
    ''' UI thread.
    ''' </summary>
    Private Sub cmdChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChange.Click

        Dim okay As Boolean
        Dim MacNum As String = ""
        Dim NewPass As String = ""
        Dim CurrPass As String = ""

        Dim bSetMain As Boolean
        Dim bRemember As Boolean

        Dim lvItem As ListViewItem
        Dim BoxItem As clsChangeItem
        Dim DesiredBox As dbBox

        Dim boxList As List(Of clsChangeItem) = Nothing
        Dim anyStateChanged As Boolean

        Try

            If m_AreChanging Then
                Exit Sub
            End If

            okay = True


            '   Did they forget to check a box or two?

            '   get a list of boxes with the CHECKED property set
            boxList = New List(Of clsChangeItem)
            ' Rows are matched to boxes by Name. A checked row whose MAC is no longer in
            ' m_AllBoxes is skipped without a message.
            If okay Then

                For Each lvItem In lv1.Items

                    If lvItem.Checked Then

                        MacNum = lvItem.Name
                        If m_AllBoxes.ContainsKey(MacNum) Then

                            DesiredBox = m_AllBoxes(MacNum)

                            BoxItem = New clsChangeItem
                            BoxItem.MacNum = MacNum
                            BoxItem.IPAddr = DesiredBox.IPAddr
                            BoxItem.DevType = DesiredBox.DevType
                            BoxItem.PlatformTag = DesiredBox.PlatformTag
                            BoxItem.ScanState = DesiredBox.ScanState
                            BoxItem.VersObj = DesiredBox.GetVersion
                            BoxItem.IAsync = Nothing
                            BoxItem.lvItem = lvItem

                            boxList.Add(BoxItem)
                        End If

                    End If

                Next lvItem

                ' An empty selection stops here, before any password checks.
                If boxList.Count = 0 Then
                    okay = False
                    MsgBox("No devices have been selected to have their password changed.", MsgBoxStyle.Exclamation, "Devices Required")

                Else
                    '   clear the list view selection...
                    lv1.SelectedItems.Clear()

                End If

            End If

            '   get current passwd
            If okay Then

                ' With the factory-default box checked, CurrPass stays empty. That empty value is
                ' what ChangeByMessage and ChangeByShell pass to PASS_TRACK when they build the
                ' candidate logins.
                If chkDefaultCurrent.Checked = False Then
                    CurrPass = txtCurrent.Text
                    If Len(CurrPass) = 0 Then
                        okay = False
                        MsgBox("Please enter the password currently recognized by the selected devices.", MsgBoxStyle.Exclamation, "Current Password Required")
                        txtCurrent.Focus()
                    End If
                End If
            End If

            '   Check new password
            If okay Then

                If chkDefaultNew.Checked = False Then
                    NewPass = txtNew.Text

                    ' Length is tested before whitespace. A blank entry of 5 to 8 spaces passes
                    ' the first test and is caught by the second, so "     " (five spaces) gets
                    ' the spaces-only message.
                    If Len(NewPass) < 5 Or Len(NewPass) > 8 Then
                        okay = False
                        MsgBox("The new password must be between " & 5 & " and " & 8 & " characters in length.", MsgBoxStyle.Exclamation, "Invalid Password")
                        txtNew.Focus()

                    ElseIf String.IsNullOrWhiteSpace(NewPass) Then
                        okay = False
                        MsgBox("The new password must contain more than just spaces.", MsgBoxStyle.Exclamation, "Invalid Password")
                        txtNew.Focus()

                    ElseIf StrComp(NewPass, txtConfirmNew.Text) <> 0 Then
                        okay = False
                        MsgBox("The new password does not match the confirmed password.", MsgBoxStyle.Exclamation, "Passwords Do Not Match")
                        txtConfirmNew.Focus()

                    End If

                End If

            End If

            '   check passwords not the same
            If okay Then
                ' Both values are empty when both default boxes are checked. StrComp then returns
                ' 0, so choosing factory default for both sides is rejected here. txtNew gets
                ' focus only when it is enabled, because it is disabled while the new default is
                ' in use.
                If StrComp(CurrPass, NewPass) = 0 Then
                    okay = False
                    MsgBox("The new password must be different from the current password.", MsgBoxStyle.Exclamation, "New Password Required")
                    If txtNew.Enabled Then txtNew.Focus()

                End If
            End If

            '   check if main tool password should change
            If okay Then
                bSetMain = chkSetMain.Checked
                ' With the new-password default checked, NewPass is empty, so bRemember stays
                ' False even if chkRemember was left checked.
                If bSetMain And Len(NewPass) > 0 Then
                    '   only act of remembering if we have a real password to remember
                    bRemember = chkRemember.Checked
                End If
            End If

            '   Confirm
            If okay Then

                If MsgBox("Are you sure you want to change the password in the selected devices?", _
                             MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                             "Change Passwords?") = MsgBoxResult.Yes Then

                    '   SET ENVIRONMENT...
                    SetEnvironmentStart()

                    Try
                        changeDeleg = AddressOf ChangePasswords
                        ' Runs ChangePasswords on a thread-pool thread, and ChangeComplete is
                        ' called there when it returns. anyStateChanged only fills the ByRef slot;
                        ' the real value is read back in ChangeComplete.
                        changeDeleg.BeginInvoke(boxList, CurrPass, NewPass, bSetMain, bRemember, anyStateChanged, AddressOf ChangeComplete, Nothing)

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                        ' If starting the worker fails, the form is moved to the stopped state
                        ' here, because ChangeComplete will never run.
                        UpdateMsgText("Passwords could not be changed in selected devices at this time.", FAIL_COLOR)
                        SetEnvironmentStop()

                    End Try

                End If

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' This is the only way back from a finished run. It reloads devices from the database, and the
    ''' rebuild keeps checks only on rows whose result was not Successful. It then unlocks the form.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click

        Try

            m_IgnoreChecks = False
            LoadDevices()


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            SetEnvironmentNormal()

        End Try

    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

        Try

            ' Only requests cancellation. Boxes not yet started are marked Aborted, while calls
            ' already running see the token through their settings.
            m_Token.Cancel()
            ' Disabled after one click so the request is not repeated; the stopped and normal
            ' states hide the button.
            cmdStop.Enabled = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub chkDefaultCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultCurrent.CheckedChanged

        Try

            ' Clearing the text means a later uncheck starts blank, and cmdChange_Click never
            ' reads this field while the default is in use.
            If chkDefaultCurrent.Checked Then
                txtCurrent.Text = ""
                txtCurrent.Enabled = False
                lblCurrent.Enabled = False

            Else
                txtCurrent.Enabled = True
                lblCurrent.Enabled = True

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub chkDefaultNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultNew.CheckedChanged

        Try

            Dim bEnable As Boolean

            If chkDefaultNew.Checked Then
                txtNew.Text = ""
                txtConfirmNew.Text = ""
                bEnable = False

            Else
                bEnable = True

            End If

            txtNew.Enabled = bEnable
            lblNew.Enabled = bEnable
            txtConfirmNew.Enabled = bEnable
            lblConfirmNew.Enabled = bEnable
            ' Re-evaluates the Remember box, whose visibility depends on both this box and
            ' chkSetMain.
            Call chkSetMain_CheckedChanged(chkDefaultNew, New System.EventArgs)


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds lv1 from m_AllBoxes instead of hiding rows, so it also serves as the general redraw
    ''' after LoadDevices. Each rebuild comes back with empty result cells.
    ''' </summary>
    Private Sub chkOnlyInvalid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyInvalid.CheckedChanged

        Dim MacNum As String
        Dim DevType As Integer
        Dim BoxName As String
        Dim IPAddr As String, IPDisp As String
        Dim IsGood As Boolean
        Dim DevTypeName As String

        Dim lvItem As ListViewItem
        Dim DesiredBox As dbBox

        Dim OnlyInvalid As Boolean
        Dim CurrChecked As New HashSet(Of String)

        Try

            '   get a list of any checked items (will need to check them after clear...)
            For Each lvItem In lv1.Items

                If lvItem.Checked Then
                    If Len(lvItem.Name) > 0 Then
                        '   check if the previous result failed...
                        If lvItem.SubItems(chResult.Index).Text <> SuccessStr Then
                            '   not SUCCESS -- so this checked item FAILED its last
                            '   password change attempt...
                            CurrChecked.Add(lvItem.Name)
                        End If

                    End If

                End If

            Next lvItem

            '   create list
            OnlyInvalid = chkOnlyInvalid.Checked

            ' The sorter is detached so that each Add doesn't re-sort. SortListView applies the
            ' order once after the list is filled, and EndUpdate in the Finally runs even if
            ' building throws.
            lv1.BeginUpdate()
            lv1.ListViewItemSorter = Nothing
            lv1.Items.Clear()

            If m_AllBoxes IsNot Nothing Then

                For Each box In m_AllBoxes

                    IsGood = True
                    DevTypeName = ""

                    DesiredBox = box.Value

                    ' With the filter on, only boxes whose stored ScanState is a bad password are
                    ' listed.
                    If OnlyInvalid Then
                        '   only show if the password is bad
                        If DesiredBox.ScanState <> ScanStates.StateBadPasswd Then
                            IsGood = False
                        End If
                    End If

                    If IsGood Then
                        MacNum = DesiredBox.MacNum
                        DevType = DesiredBox.DevType
                        BoxName = DesiredBox.BoxName
                        ' The name column falls back to the MAC when the box has no name.
                        If Len(BoxName) = 0 Then
                            BoxName = MacNum
                        End If

                        If m_DevTypes IsNot Nothing Then
                            If m_DevTypes.ContainsKey(DevType) Then
                                DevTypeName = m_DevTypes(DevType).Description
                                DevTypeName = DEVINFO.BuildDevTypeDesc(DevTypeName, DevType, DesiredBox.OneWayFlag)
                            End If
                        End If

                        ' The BuildIPSeq form of the address is kept in the address cell's Tag,
                        ' and that column sorts with its own SortOnColumnClick flags. The visible
                        ' text is blanked for an address that IsDefinedAddress rejects.
                        IPAddr = DesiredBox.IPAddr
                        IPDisp = BuildIPSeq(IPAddr)
                        If IsDefinedAddress(IPAddr) = False Then
                            IPAddr = ""
                        End If

                        lvItem = New ListViewItem(BoxName)
                        lvItem.UseItemStyleForSubItems = False
                        lvItem.Name = MacNum
                        lvItem.SubItems.Add(MacNum)
                        lvItem.SubItems.Add(IPAddr)
                        lvItem.SubItems(chAddr.Index).Tag = IPDisp
                        lvItem.SubItems.Add(DevTypeName)
                        ' An empty result cell, filled later by UpdateItemStatus through
                        ' chResult.Index. Subitems are added in column order, so that index must
                        ' line up with this fifth cell.
                        lvItem.SubItems.Add("")

                        '   recheck anything that might have been clicked
                        '   prior to the update...
                        If CurrChecked.Contains(MacNum) Then
                            lvItem.Checked = True
                        End If
                        lv1.Items.Add(lvItem)

                    End If

                Next

            End If

            '   autosize the last column...
            lv1.Columns(chResult.Index).Width = -2

            '   sort
            ListSorter.SortListView(lv1)

            '   enable/disable
            SetupMainButtons()


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            lv1.EndUpdate()

        End Try

    End Sub

    Private Sub chkSetMain_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetMain.CheckedChanged
        '   only show the remember checkbox if the setmain checkbox
        '   is CHECKED and the "Use Factory Default" checkbox is NOT CHECKED

        Try

            ' chkDefaultNew_CheckedChanged also calls this directly, so both boxes drive this one
            ' visibility rule.
            Dim RememberVis As Boolean = False

            If Not chkDefaultNew.Checked Then
                If chkSetMain.Checked Then
                    RememberVis = True
                End If
            End If
            chkRemember.Visible = RememberVis

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick

        Try

            If m_AreChanging Then
                Exit Sub
            End If

            ' The address column sorts with extra SortOnColumnClick flags, and every other column
            ' uses the default sort. Sorting is blocked during a run.
            If e.Column = chAddr.Index Then
                ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
            Else
                ListSorter.SortOnColumnClick(lv1, e.Column)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck

        Try

            ' Setting NewValue back to CurrentValue cancels the click, so the rows stay as they
            ' were when the run began.
            If m_IgnoreChecks Then
                '   don't allow checks
                e.NewValue = e.CurrentValue

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub TimerFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerFlash.Tick

        Try

            ' Stops the timer, swaps the label's visibility and sets the next interval, then
            ' restarts the timer in the Finally so the new Interval takes effect. The cycle runs
            ' 2000 ms shown and 200 ms hidden until SetEnvironmentStop or SetEnvironmentNormal
            ' disables the timer.
            TimerFlash.Enabled = False

            If lblMsg.Visible Then
                '   set invisible
                lblMsg.Visible = False
                TimerFlash.Interval = FlashOff

            Else
                '   set visible
                lblMsg.Visible = True
                TimerFlash.Interval = FlashOn

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            TimerFlash.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Callback for the ChangePasswords BeginInvoke, run off the UI thread. EndInvoke returns the
    ''' worker's result and fills AnyStateChanged from its ByRef parameter. If EndInvoke throws,
    ''' both stay False and the run is reported as a failure.
    ''' </summary>
    Private Sub ChangeComplete(ar As IAsyncResult)

        Dim ChangeText As String
        Dim Success As Boolean
        Dim AnyStateChanged As Boolean

        Try

            Try
                Success = changeDeleg.EndInvoke(AnyStateChanged, ar)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)

            End Try

            ' When the worker wrote a rescan flag, RefreshDisplay is asked for more of its reload
            ' options; otherwise only the last option is set.
            If AnyStateChanged Then
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            Else
                frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
            End If

            If Success Then
                ChangeText = "Passwords were changed in all selected devices."
                UpdateMsgText(ChangeText, GOOD_COLOR)
            Else
                ChangeText = "Passwords could not be changed in all selected devices."
                UpdateMsgText(ChangeText, FAIL_COLOR)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' The Finally moves the form to the stopped state even when reporting fails, so the
            ' Continue button always appears.
            SetEnvironmentStop()

        End Try

    End Sub

    ''' <summary>
    ''' Changes the password of one box by message, run on the worker thread. It writes the resolved
    ''' new password through clsBoxFTP, then records it with SetDevicePassword over the shared UDP
    ''' object. It returns True only when both steps succeed. A missing MAC, an undefined address,
    ''' an empty resolved password or a missing data folder returns False without contacting the
    ''' box.
    ''' </summary>
    Private Function ChangeByMessage(ByRef myUDPComm As VIP102BTool.VoipComm.clsUDPComm, Item As clsChangeItem, EncryptKey As String, CurrentPasswd As String, NewPasswd As String) As Boolean

        Dim MacNum As String
        Dim IPAddr As String
        Dim DevType As Integer
        Dim PlatformTag As String
        Dim ChangedOk As Boolean
        Dim VersObj As Version
        Dim RealPasswd As String, FilesFolder As String
        Dim SecurityParams As VoipShell.SecureParams
        Dim RequireSecure As Boolean
        Dim DefinedUserPass As String, DefinedCurrentPass As String
        Dim Result As FTPResult
        Dim Passwds As List(Of clsPasswdItem) = Nothing
        Dim DevParams As DeviceParams

        Try

            ChangedOk = False

            MacNum = Item.MacNum
            IPAddr = Item.IPAddr
            DevType = Item.DevType
            PlatformTag = Item.PlatformTag
            VersObj = Item.VersObj

            If Len(MacNum) > 0 And IsDefinedAddress(IPAddr) Then

                ' RealPasswd is the value written to the box, derived by PASS_TRACK from the
                ' type's configured password setting and the new entry; an empty result means
                ' nothing is written.
                RealPasswd = PASS_TRACK.GetPasswdForced(DEVINFO(DevType).CommSettings.Passwd, NewPasswd)
                DefinedUserPass = PASS_TRACK.GetPasswdForced(DEVINFO(DevType).CommSettings.Passwd)
                DefinedCurrentPass = PASS_TRACK.GetPasswdForced(DEVINFO(DevType).CommSettings.Passwd, CurrentPasswd)

                If Len(RealPasswd) > 0 Then

                    '   get the folder to store device files...
                    FilesFolder = DataFiles.CreateDeviceDataDir(PATH_DATA, MacNum)
                    If FilesFolder <> "" Then

                        Dim myFTP As New clsBoxFTP(m_ShellOps)

                        ' Secure parameters come from the tracker per MAC. RequireSecure is set
                        ' when the device type always needs secure comms on this platform tag.
                        RequireSecure = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
                        SecurityParams = m_SecureTracker.GetSecureParams(MacNum, RequireSecure)

                        DevParams = New DeviceParams(MacNum, IPAddr, DevType, VersObj)
                        ' The candidate login passwords, built from the type setting and the
                        ' entered current password, are handed to the FTP session together with
                        ' the cancellation token and the local IP.
                        Passwds = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd, CurrentPasswd, True)
                        myFTP.Initialize(DevParams, SecurityParams, m_NetOps, Passwds, m_Token.Token, m_LocalIP)

                        Result = myFTP.WritePasswordToBox( _
                        FilesFolder, RealPasswd)

                        ' Every FTP result is recorded in the tracker before success is checked,
                        ' so failures are recorded as well.
                        m_SecureTracker.SetItemResult(MacNum, Result)
                        If Result.Success Then

                            '   update the database!
                            If myUDPComm.SetDevicePassword(MacNum, DevType, IPAddr, EncryptKey) Then
                                ChangedOk = True
                            End If
                        End If

                        myFTP.Dispose()
                    End If

                End If
            End If

            Return ChangedOk


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ChangedOk

        End Try

    End Function


    ''' <summary>
    ''' Changes the password of one box through a shell, run on a thread-pool thread via
    ''' ChangeByShellDelegate. It builds ShellSettings from the device type's comm settings, then
    ''' asks CommandShell.ChangePassword to set the resolved password. The shell result is both
    ''' returned and recorded in the tracker.
    ''' </summary>
    Private Function ChangeByShell(MacNum As String, IPAddr As String, DevType As Integer, PlatformTag As String, _
                                   CurrentPasswd As String, NewPasswd As String) As Boolean

        Dim ChangedOk As Boolean

        Try

            ChangedOk = False

            If IsDefinedAddress(IPAddr) Then

                Dim Settings As VoipShell.ShellSettings
                Dim ShellRslt As VoipShell.ShellResult
                Dim AskCurrPass As Boolean
                Dim SecurityParams As VoipShell.SecureParams
                Dim RequireSecure As Boolean
                Dim RealCurrPasswd As String

                RequireSecure = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)

                SecurityParams = m_SecureTracker.GetSecureParams(MacNum, RequireSecure)

                ' RealCurrPasswd is derived from NewPasswd and is passed to ChangePassword as the
                ' password to set. An empty value skips the box and returns False.
                RealCurrPasswd = PASS_TRACK.GetPasswdForced(DEVINFO(DevType).CommSettings.Passwd, NewPasswd)

                If Len(RealCurrPasswd) > 0 Then

                    Settings = New VoipShell.ShellSettings(m_ShellOps)

                    InitFromComm(Settings, DEVINFO(DevType).CommSettings)
                    Settings.IPAddr = IPAddr
                    Settings.Token = m_Token.Token
                    Settings.SecurityParams = SecurityParams
                    Settings.LocalIP = m_LocalIP
                    Settings.SetSecureTimeoutFromSecs(m_NetOps.SSHConnectSeconds)
                    ' PasswdList holds the logins the shell may try, built from the type setting
                    ' plus the entered current password.
                    Settings.PasswdList = PASS_TRACK.GetPasswdsAsStrings(DEVINFO(DevType).CommSettings.Passwd, CurrentPasswd, True)

                    Dim shell As New VoipShell.CommandShell
                    ' AskCurrPass comes from the device type and is passed through unchanged as
                    ' ChangePassword's third argument.
                    AskCurrPass = DEVINFO(DevType).PasswdAsksCurrent
                    ShellRslt = shell.ChangePassword(Settings, RealCurrPasswd, AskCurrPass)
                    ChangedOk = ShellRslt.Success
                    m_SecureTracker.SetItemResult(MacNum, ShellRslt)
                    shell.Dispose()

                End If
            End If

            Return ChangedOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ChangedOk

        End Try

    End Function

    ''' <summary>
    ''' The worker body, run on a thread-pool thread. Each round first launches shell calls, at most
    ''' MaxThreads at a time, drains them, then handles the message-path boxes one by one. Round two
    ''' touches only MACs returned by PromptForUnsecure. It returns False if any box failed, was
    ''' aborted or could not be started, and sets AnyStateChanged only after a committed rescan
    ''' flag.
    ''' </summary>
    Private Function ChangePasswords(BoxItems As List(Of clsChangeItem), CurrentPasswd As String, NewPasswd As String, _
                                     SetMain As Boolean, DoRemember As Boolean, ByRef AnyStateChanged As Boolean) As Boolean

        Dim j As Integer
        Dim MacNum As String
        Dim IPAddr As String, DevType As Integer, PlatType As String
        Dim ChangeOkay As Boolean
        Dim UseMsgs As Boolean
        Dim VersObj As Version
        Dim AllInvokes As HashSet(Of String)
        Dim CurrentItem As clsChangeItem = Nothing
        Dim ThreadDeleg As ChangeByShellDelegate = Nothing
        Dim IAsync As IAsyncResult
        Dim ThreadList As List(Of clsChangeItem)
        Dim DoneThreads As List(Of clsChangeItem)
        Dim msItemList As List(Of clsChangeItem)
        Dim FailItems As HashSet(Of String)
        Dim FailLoad As Boolean
        Dim sqlFail As Boolean
        Dim TransErrStr As String = ""
        Dim NsecTabled As Boolean
        Dim LastNumItems As Integer
        Dim XcrgsByMac As Dictionary(Of String, String) = Nothing
        Dim XcrgKey As String
        Dim ActiveKeySet As HashSet(Of String)

        Try

            FailLoad = False
            ChangeOkay = False
            ' AnyStateChanged is set up front, so every return path, including the exception path,
            ' leaves it defined.
            AnyStateChanged = False

            FailItems = New HashSet(Of String)
            AllInvokes = New HashSet(Of String)
            ThreadList = New List(Of clsChangeItem)
            msItemList = New List(Of clsChangeItem)
            DoneThreads = New List(Of clsChangeItem)
            '   clear any items marked for secure connect approval
            m_SecureTracker.ClearMacsForApproval()

            '   need the set of active "encryption keys" in use by devices...
            ActiveKeySet = New HashSet(Of String)
            ' XcrgsByMac maps each MAC to a key. ActiveKeySet holds its distinct values and is
            ' handed to the UDP object, while each message-path box gets its own key by MAC, or an
            ' empty key when its MAC is absent.
            If dbAccess.EncryptComms_GetActiveKeys(XcrgsByMac) Then
                If XcrgsByMac IsNot Nothing AndAlso XcrgsByMac.Count > 0 Then
                    '   populate the hash set with the discovered keys
                    '   (there may be dupes, but that's okay)
                    ActiveKeySet = New HashSet(Of String)(XcrgsByMac.Values)
                End If
            End If

            If BoxItems.Count > 0 Then

                '   allocate space for the threading delegate
                ThreadDeleg = AddressOf ChangeByShell
                ' j counts rounds: round 1 processes every box, and round 2 handles only retries.
                j = 1
                Do
                    ThreadList.Clear()
                    msItemList.Clear()
                    '   Load all boxes
                    m_LocalIP = clsNetInterface.GetLocalIPAddress

                    For Each Item In BoxItems

                        UseMsgs = False
                        NsecTabled = False

                        MacNum = Item.MacNum
                        VersObj = Item.VersObj

                        ' NsecTabled decides whether this box runs in this round: always in round
                        ' one, and in round two only if its MAC is in AllInvokes.
                        If j = 1 Then
                            '   first round
                            NsecTabled = True
                        Else
                            '   subsequent rounds
                            If AllInvokes.Contains(MacNum) Then
                                '   this box was not able to be contacted last time!
                                '   give it another kick in the nuggets
                                NsecTabled = True
                            End If
                        End If

                        If NsecTabled Then

                            ' Checked per box, so after Stop each remaining box is marked Aborted
                            ' and the run returns False.
                            If m_Token.IsCancellationRequested Then
                                '   give up
                                FailLoad = True
                                UpdateItemStatus(Item.lvItem, "Aborted", FAIL_COLOR)

                            Else

                                IPAddr = Item.IPAddr
                                DevType = Item.DevType
                                PlatType = Item.PlatformTag

                                ' The message path is used when the device's version has the
                                ' password-message feature, or when the type has no shell.
                                ' Otherwise the box goes to the shell pool; for example, a
                                ' shell-enabled type on a version without the feature takes the
                                ' shell path.
                                If DEVINFO(DevType).PasswdMsg.HasFeature(VersObj) Then
                                    '   if change password message exists, do timeout and oneway
                                    '   this is our primary method
                                    UseMsgs = True

                                ElseIf DEVINFO(DevType).ShellEnabled = False Then
                                    '   if no shell method exists, do everything else
                                    UseMsgs = True

                                End If

                                If UseMsgs Then
                                    msItemList.Add(Item)

                                Else

                                    '   thread queue could be full
                                    If ThreadList.Count >= m_NetOps.MaxThreads Then
                                        '   wait for UN-Successfully Launched Thread...
                                        CurrentItem = Nothing
                                        If WaitForAndProcessThread(ThreadDeleg, ThreadList, CurrentItem) Then
                                            '   on success, set flag
                                            ChangeOkay = True
                                            If CurrentItem IsNot Nothing Then
                                                DoneThreads.Add(CurrentItem)
                                                FailItems.Remove(CurrentItem.MacNum)
                                            End If
                                        Else
                                            '   failure
                                            If CurrentItem IsNot Nothing Then
                                                FailItems.Add(CurrentItem.MacNum)
                                            End If
                                        End If

                                    End If


                                    If m_Token.IsCancellationRequested Then
                                        '   give up
                                        FailLoad = True
                                        UpdateItemStatus(Item.lvItem, "Aborted", FAIL_COLOR)

                                    Else
                                        UpdateItemStatus(Item.lvItem, "Changing...", WORK_COLOR)

                                        IAsync = Nothing
                                        Try
                                            ' BeginInvoke queues ChangeByShell on the thread pool.
                                            ' IAsync stays Nothing only when the launch threw;
                                            ' that box is marked Failed without entering
                                            ' FailItems, and FailLoad still makes the run report
                                            ' failure.
                                            IAsync = ThreadDeleg.BeginInvoke(MacNum, IPAddr, DevType, PlatType, CurrentPasswd, NewPasswd, Nothing, Nothing)
                                        Catch ex As Exception
                                            Trace.WriteLine(ex.ToString)
                                        End Try

                                        If IAsync Is Nothing Then
                                            FailLoad = True
                                            UpdateItemStatus(Item.lvItem, "Failed", FAIL_COLOR)

                                        Else
                                            '   record the thread
                                            Item.IAsync = IAsync
                                            ThreadList.Add(Item)

                                            Milliseconds(125) '   give it a break...

                                        End If

                                    End If
                                End If

                            End If

                        End If

                    Next Item

                    '   loop until all are done
                    Do While ThreadList.Count > 0
                        '   block thread list
                        CurrentItem = Nothing
                        ' Drains the pool by one finished call per pass.
                        LastNumItems = ThreadList.Count
                        If WaitForAndProcessThread(ThreadDeleg, ThreadList, CurrentItem) Then
                            '   on success, set flag
                            ChangeOkay = True
                            If CurrentItem IsNot Nothing Then
                                DoneThreads.Add(CurrentItem)
                                FailItems.Remove(CurrentItem.MacNum)
                            End If
                        Else
                            '   failure
                            If CurrentItem IsNot Nothing Then
                                FailItems.Add(CurrentItem.MacNum)
                            End If
                        End If

                        '   check for infinite waites...
                        If ThreadList.Count > 0 AndAlso ThreadList.Count = LastNumItems Then
                            FailLoad = True
                            Exit Do
                        End If

                    Loop

                    '   done all threads -- do uded messages
                    If msItemList.Count > 0 Then

                        ' One UDP object built with the active key list serves every message-path
                        ' box of this round and is disposed in the Finally.
                        Dim myUDPComm As New VIP102BTool.VoipComm.clsUDPComm(ActiveKeySet.ToList)
                        Try
                            For Each Item In msItemList

                                XcrgKey = String.Empty
                                MacNum = Item.MacNum

                                If m_Token.IsCancellationRequested Then
                                    '   give up
                                    FailLoad = True
                                    UpdateItemStatus(Item.lvItem, "Aborted", FAIL_COLOR)

                                Else

                                    If XcrgsByMac IsNot Nothing AndAlso XcrgsByMac.ContainsKey(MacNum) Then
                                        XcrgKey = XcrgsByMac(MacNum)
                                    End If

                                    UpdateItemStatus(Item.lvItem, "Changing...", WORK_COLOR)

                                    ' A box that failed in round one and succeeds now is removed
                                    ' from FailItems, so only each MAC's final outcome counts.
                                    If ChangeByMessage(myUDPComm, Item, XcrgKey, CurrentPasswd, NewPasswd) Then
                                        '   succeeded by message!
                                        ChangeOkay = True
                                        UpdateItemStatus(Item.lvItem, SuccessStr, GOOD_COLOR)
                                        DoneThreads.Add(Item)
                                        '  this macnum may have previously failed and
                                        '  should now be removed from the failed list
                                        FailItems.Remove(MacNum)

                                    Else
                                        '   failed so far
                                        UpdateItemStatus(Item.lvItem, "Failed", FAIL_COLOR)

                                        '   record failed
                                        FailItems.Add(MacNum)

                                    End If

                                    Milliseconds(125) '   give it a break...

                                End If

                            Next Item
                        Finally
                            If myUDPComm IsNot Nothing Then
                                myUDPComm.Dispose()
                            End If
                        End Try

                    End If

                    ' Stops after round two, after Stop, or when shell calls are still pending;
                    ' ThreadList is non-empty only when the drain loop above gave up.
                    If j = 2 Or m_Token.IsCancellationRequested Or ThreadList.Count > 0 Then
                        '   if already second round OR user hits cancel OR something is
                        '   hanging around still DO NOT REPEAT
                        Exit Do

                    End If

                    '   get items to redo list
                    AllInvokes = m_SecureTracker.PromptForUnsecure

                    If AllInvokes.Count = 0 Then
                        Exit Do
                    End If

                    j += 1
                Loop Until j > 2

                ' Any MAC still in FailItems after the last round marks the run as failed, even if
                ' other boxes succeeded.
                If FailItems.Count > 0 Then
                    '   problems!
                    FailLoad = True
                End If

                ' This bookkeeping runs when at least one box changed, even if others failed.
                If ChangeOkay Then

                    sqlFail = False

                    '   update the main program password...
                    If SetMain Then
                        ' If updating the tool password fails, the database rescan flags are
                        ' skipped too.
                        If Not PASS_TRACK.UpdateToolPassword(NewPasswd, DoRemember, True) Then
                            sqlFail = True
                        End If
                    End If

                    If sqlFail = False Then

                        If DoneThreads.Count > 0 Then

                            Dim bRescanRequired As Boolean

                            '   start of transaction
                            Try

                                ' Inside the transaction, a changed box that was listed with a bad
                                ' password is flagged for rescan when the new password equals
                                ' PASS_TRACK.MainPasswd. A changed box that was not in the
                                ' bad-password state is never flagged.
                                If dbAccess.Transaction_Begin(TransErrStr) Then

                                    With dbAccess
                                        '   flag devices whose bad password is now the main password
                                        For Each Item In DoneThreads

                                            If Item.ScanState = ScanStates.StateBadPasswd Then
                                                If StrComp(NewPasswd, PASS_TRACK.MainPasswd) = 0 Then
                                                    .Boxes_SetRescanRequiredByMac(Item.MacNum)
                                                    bRescanRequired = True
                                                End If
                                            End If

                                        Next
                                    End With

                                End If

                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)

                            Finally
                                ' Commit is attempted in the Finally whatever happened above.
                                ' AnyStateChanged is raised only when the commit reports success
                                ' and a flag was written.
                                If dbAccess.Transaction_Commit(TransErrStr) Then

                                    If bRescanRequired Then
                                        AnyStateChanged = True
                                    End If

                                End If
                            End Try

                        End If

                    End If

                End If

            End If

            ' True only when nothing failed, was aborted or was left pending; an empty box list
            ' also gives True.
            Return Not FailLoad


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An unexpected exception reports failure, and AnyStateChanged keeps whatever was set
            ' before it.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reloads m_AllBoxes and the secure tracker from the database. It takes verified, non-sample
    ''' boxes in the change-password state set, minus bad-password boxes when PASS_TRACK hides them.
    ''' It returns False if the query fails, and either way the Finally rebuilds lv1.
    ''' </summary>
    Private Function LoadDevices() As Boolean

        Dim IsGood As Boolean
        Dim j As Integer
        Dim MacNum As String
        Dim Conditions As BoxConditions
        Dim AllBoxes As List(Of dbBox) = Nothing

        Try

            IsGood = False

            ' The dictionary and the tracker are cleared together and filled in the same loop
            ' below.
            If m_AllBoxes Is Nothing Then
                m_AllBoxes = New Dictionary(Of String, dbBox)
            Else
                m_AllBoxes.Clear()
            End If

            m_SecureTracker.ClearItems()

            '   build conditions
            Conditions = New BoxConditions
            Conditions.VerifiedOnly = True
            Conditions.ExcludeSample = True
            '   all but not installed and bad ip
            Conditions.StateCondition = StateConditionTypes.StateForChangePasswd

            If dbAccess.Boxes_GetAll(AllBoxes, Conditions) Then
                If AllBoxes.Count > 0 Then
                    For j = 0 To AllBoxes.Count - 1

                        If (PASS_TRACK.HideBadPasswd = False) Or _
                            (PASS_TRACK.HideBadPasswd = True And AllBoxes(j).ScanState <> ScanStates.StateBadPasswd) Then

                            '   NOT hiding or not a bad password...
                            MacNum = AllBoxes(j).MacNum
                            m_SecureTracker.AddItem(AllBoxes(j))
                            ' Dictionary.Add throws on a repeated MAC. The catch then ends the
                            ' load with False, and the list shows only the boxes added before it.
                            m_AllBoxes.Add(MacNum, AllBoxes(j))
                        End If

                    Next j
                End If

                IsGood = True
            End If

            Return IsGood

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsGood

        Finally
            '   force a redraw of the listview
            chkOnlyInvalid_CheckedChanged(Me, New System.EventArgs)

        End Try

    End Function

    ''' <summary>
    ''' The editing state, used after Load and Continue. It clears both run flags, stops the
    ''' flashing, re-enables the inputs and shows Change. SetupMainButtons then sets the enabled
    ''' state from the row count.
    ''' </summary>
    Private Sub SetEnvironmentNormal()

        Try


            m_AreChanging = False
            m_IgnoreChecks = False

            TimerFlash.Enabled = False

            cmdClose.Enabled = True

            chkOnlyInvalid.Enabled = True
            GroupBoxCurrent.Enabled = True
            GroupBoxNew.Enabled = True

            cmdStop.Visible = False
            cmdStop.Enabled = False

            cmdContinue.Visible = False
            cmdContinue.Enabled = False

            cmdChange.Visible = True
            SetupMainButtons()

            lblMsg.Visible = False


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Locks the form for a run: the flags gate the handlers and freeze the checks, the buttons are
    ''' disabled and the label starts flashing. DoEvents lets these changes paint before the worker
    ''' is started.
    ''' </summary>
    Private Sub SetEnvironmentStart()

        Try

            m_AreChanging = True
            m_IgnoreChecks = True

            cmdClose.Enabled = False
            cmdAll.Enabled = False
            cmdNone.Enabled = False

            ' The token that the workers poll is set up here, before ChangePasswords is started.
            InitCancelToken(m_Token)

            chkOnlyInvalid.Enabled = False
            GroupBoxCurrent.Enabled = False
            GroupBoxNew.Enabled = False

            cmdChange.Visible = False
            cmdChange.Enabled = False

            cmdStop.Visible = True
            cmdStop.Enabled = True

            cmdContinue.Visible = False
            cmdContinue.Enabled = False

            UpdateMsgText("Passwords are being changed.  Please wait...", WORK_COLOR)

            lblMsg.Visible = True
            TimerFlash.Interval = FlashOn
            TimerFlash.Enabled = True

            System.Windows.Forms.Application.DoEvents()


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Delegate Sub SetEnvStopDelegate()

    ''' <summary>
    ''' The stopped state after a run. It marshals itself onto the UI thread with a blocking Invoke,
    ''' then leaves the final message steady and shows only Continue. m_AreChanging and
    ''' m_IgnoreChecks stay set, so the rows, Close and sorting remain locked until Continue.
    ''' </summary>
    Private Sub SetEnvironmentStop()

        Try

            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentStop))

            Else
                '   I am the gui thread

                TimerFlash.Enabled = False

                lblMsg.Visible = True

                cmdChange.Enabled = False
                cmdChange.Visible = False
                cmdStop.Enabled = False
                cmdStop.Visible = False
                cmdContinue.Enabled = True
                cmdContinue.Visible = True

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Change, All and None are enabled only when the list has rows.
    ''' </summary>
    Private Sub SetupMainButtons()

        Try


            If lv1.Items.Count = 0 Then
                cmdChange.Enabled = False
                cmdAll.Enabled = False
                cmdNone.Enabled = False

            Else
                cmdChange.Enabled = True
                cmdAll.Enabled = True
                cmdNone.Enabled = True

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub


    Private Delegate Sub UpdateItemStatusDelegate(lvItem As ListViewItem, StatusText As String, StatusColor As Color)

    ''' <summary>
    ''' Can be called from any thread. From a worker it posts itself with BeginInvoke and returns
    ''' without waiting; on the UI thread it writes the result cell. A Nothing item is ignored.
    ''' </summary>
    Private Sub UpdateItemStatus(lvItem As ListViewItem, StatusText As String, StatusColor As Color)

        Try

            If lvItem IsNot Nothing Then

                If lv1.InvokeRequired Then
                    lv1.BeginInvoke(New UpdateItemStatusDelegate(AddressOf UpdateItemStatus), _
                                    lvItem, StatusText, StatusColor)
                Else
                    '   I am the gui thread
                    lvItem.SubItems(chResult.Index).Text = StatusText
                    lvItem.SubItems(chResult.Index).ForeColor = StatusColor
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub


    Private Delegate Sub UpdateMsgTextDelegate(MsgText As String, MsgColor As Color)
    ''' <summary>
    ''' Same pattern for the status label: from a worker the update is posted and not awaited.
    ''' </summary>
    Private Sub UpdateMsgText(MsgText As String, MsgColor As Color)

        Try

            If lblMsg.InvokeRequired Then
                lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)

            Else
                '   I am the gui thread
                lblMsg.ForeColor = MsgColor
                lblMsg.Text = MsgText

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Blocks until one pending ChangeByShell call ends, removes that item from currList, collects
    ''' its Boolean with EndInvoke and writes Successful or Failed into its row. DoneItem is the
    ''' finished item. When currList is empty, DoneItem is Nothing and the result is True.
    ''' </summary>
    Private Function WaitForAndProcessThread(ByRef deleg As ChangeByShellDelegate, ByRef currList As List(Of clsChangeItem), _
                                             ByRef DoneItem As clsChangeItem) As Boolean

        Dim j As Integer, DoneIdx As Integer
        Dim results As Boolean
        Dim BoxData As clsChangeItem
        Dim AsyncHandles() As Threading.WaitHandle

        Try

            results = False
            DoneItem = Nothing

            If currList.Count = 0 Then
                results = True

            Else
                '   there are some threads...

                '   create handle collection
                ReDim AsyncHandles(currList.Count - 1)
                ' The handle order matches currList, so the index returned by WaitForDoneHandle
                ' picks out the finished item.
                For j = 0 To currList.Count - 1
                    AsyncHandles(j) = currList(j).IAsync.AsyncWaitHandle
                Next j

                DoneIdx = WaitForDoneHandle(AsyncHandles)

                '   pull box info of the DONE thread
                BoxData = currList(DoneIdx)
                DoneItem = BoxData
                '   remove it
                currList.RemoveAt(DoneIdx)

                '   try to get exit code
                Try
                    '   may or may not succeed...  for example, if BeginInvoke is called
                    '   but then the EndInvoke happens before the function is returned,
                    '   the EndInvoke will fail with an unknown method call...
                    results = deleg.EndInvoke(BoxData.IAsync)

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try

                ' An EndInvoke exception leaves results False, so the row shows Failed.
                If results Then
                    UpdateItemStatus(BoxData.lvItem, SuccessStr, GOOD_COLOR)
                Else
                    UpdateItemStatus(BoxData.lvItem, "Failed", FAIL_COLOR)
                End If

            End If

            Return results

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return results

        End Try

    End Function


End Class
