Option Explicit On
Option Infer Off

Imports Microsoft.Win32

Partial Friend Class frmMain

    '----- Private type for a single network diagnostic item -----
    Private Class clsNetDiagItem

        ''' <summary>
        ''' Number of remaining TimerBeaconCheck ticks before the Broadcast channel is shown as
        ''' silent.
        ''' </summary>
        Private _BroadCount As Integer
        Private _MultiCount As Integer
        Private _BeaconItem As VIPComm.clsBeaconItem
        ''' <summary>
        ''' The device grid row this item owns. It is read and written under m_DeviceLock.
        ''' </summary>
        Private _GridRow As DataGridViewRow

        Public Sub New()
            BroadCount = 0
            MultiCount = 0
            BeaconItem = Nothing
            GridRow = Nothing
        End Sub

        Public Property BroadCount As Integer
            Get
                Return _BroadCount
            End Get
            Set(value As Integer)
                _BroadCount = value
            End Set
        End Property

        Public Property MultiCount As Integer
            Get
                Return _MultiCount
            End Get
            Set(value As Integer)
                _MultiCount = value
            End Set
        End Property

        Public Property BeaconItem As VIPComm.clsBeaconItem
            Get
                Return _BeaconItem
            End Get
            Set(value As VIPComm.clsBeaconItem)
                _BeaconItem = value
            End Set
        End Property

        Public Property GridRow As DataGridViewRow
            Get
                Return _GridRow
            End Get
            Set(value As DataGridViewRow)
                _GridRow = value
            End Set
        End Property

    End Class

    '----- Private enum for the different debugging setup commands -----
    Private Enum DEBUG_SEND_TYPE

        SendStart = 0       'Sends to just the check device with the check box filled in
        SendStop = 1        'Sends to just the check device with the check box filled in if debug IP = local IP
        SendStopAll = 2     'Sends to all devices if debug IP is defined

    End Enum

    '----- Private constants -----
    Private Const TIME_OFF_SECS As Integer = 30             'Number of seconds before capture times deemed out of sync
    Private Const BEACON_COUNT As Integer = 6               'Number of Beacon checks before counters zeroed
    ''' <summary>
    ''' This matches the designer interval, and StartCommunications sets it again on every restart.
    ''' </summary>
    Private Const BEACON_CHECK_INTERVAL As Integer = 4000   'This interval is slow enough that it won't post errors while the form loads

    '----- Private member variables -----
    Private m_LocalIP As String         'Local IP Address
    Private m_CommInit As Boolean       'True if Communications have been initialized
    Private m_NeedsSave As Boolean      'True if the Capture needs to be saved
    Private m_CaptureActive As Boolean  'True if communications are active and the capture is ON
    Private m_CommandActive As Boolean  'True if a command is active

    '----- Private member variables for owner-drawn icons -----
    Private m_BallRed As Icon
    Private m_BallGreen As Icon
    Private m_BallWhite As Icon
    Private m_BallYellow As Icon

    '----- Private member variables for High Contrast settings -----
    Private m_RenderHC As Boolean
    Private ReadOnly m_RenderLock As New Object

    '----- Private locks -----
    Private ReadOnly m_LogLock As New Object
    Private ReadOnly m_DeviceLock As New Object

    '----- Private grid view styles -----
    Private m_ErrorStyle As DataGridViewCellStyle
    Private m_WarningStyle As DataGridViewCellStyle

    '----- Private member objects -----
    Private m_Syslog As Syslog.clsSyslog = Nothing
    Private m_UDPComm As VIPComm.clsUDPComm = Nothing
    Private m_FormTracker As clsFormTracker = Nothing
    Private m_DeviceInfo As clsDeviceInfo
    Private m_LogItems As List(Of String) = Nothing
    Private m_NetItems As Dictionary(Of String, clsNetDiagItem) = Nothing

    '----- Private delegates -----
    Private Delegate Sub ProcessSyslogDelegate(sender As Object, e As Syslog.SyslogEventArgs)
    Private Delegate Sub ProcessBeaconItemDelegate(sender As Object, e As VIPComm.BeaconEventArgs)

    '----- Private constants for status message colors -----
    Private ReadOnly FAIL_COLOR As Color = Color.Firebrick
    Private ReadOnly GOOD_COLOR As Color = Color.ForestGreen
    Private ReadOnly WORK_COLOR As Color = Color.RoyalBlue

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub UserPreferenceChanged(sender As Object, e As UserPreferenceChangedEventArgs)
        Try
            '----- Trap for Accessibility changes -----
            If e.Category = UserPreferenceCategory.Accessibility Then
                SetupRenderModes()
            End If
        Catch ex As Exception
            'Suppress exceptions
        End Try
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_CommInit = False
            m_NeedsSave = False
            m_CaptureActive = False
            m_CommandActive = False
            m_DeviceInfo = New clsDeviceInfo
            m_LogItems = New List(Of String)

            CacheIcons()
            Me.Icon = My.Resources.AppIcon
            Me.Text = My.Application.Info.Title
            SizeFromRegistry()
            AddStaticEventHandlers()
            SetupRenderModes()
            SetupDeviceGrid()
            SetupLogGrid()
            ' Communications start last, because beacon and Syslog handlers use the grids and
            ' styles set up above.
            RestartCommunications(False)

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Closing is refused while a command holds m_CommandActive, because that command
            ' re-enables controls in its own Finally block.
            If m_CommandActive Then
                e.Cancel = True
            Else
                '----- Stop the Capture and close the program -----
                If m_CaptureActive Then StopDebugging(DEBUG_SEND_TYPE.SendStop)

                '----- Confirm Cancel Close if a save operation is canceled, otherwise fall through -----
                If CheckSaveBeforeContinue() = False Then
                    ' Returning False means the user cancelled or refused to continue after a
                    ' failed save, so the form stays open.
                    e.Cancel = True
                End If

            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            '----- Make sure documents are closed -----
            TimerBeaconCheck.Enabled = False
            ' Handlers are removed before each object is disposed, so no further event is
            ' marshalled to a closing form.
            If m_Syslog IsNot Nothing Then
                RemoveHandler m_Syslog.SyslogPresent, AddressOf ProcessSyslogMsg
                m_Syslog.Dispose()
                m_Syslog = Nothing
            End If
            If m_UDPComm IsNot Nothing Then
                RemoveHandler m_UDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                m_UDPComm.Dispose()
                m_UDPComm = Nothing
            End If

            '----- Save the window state and sizing info before closing -----
            If (m_FormTracker IsNot Nothing) AndAlso
               m_FormTracker.Initialized Then

                '----- Save the window state and sizing info before closing -----
                SaveStringToReg(REG_KEY_MAIN_WIDTH, CStr(m_FormTracker.Width))
                SaveStringToReg(REG_KEY_MAIN_HEIGHT, CStr(m_FormTracker.Height))
                SaveStringToReg(REG_KEY_MAIN_LEFT, CStr(m_FormTracker.Left))
                SaveStringToReg(REG_KEY_MAIN_TOP, CStr(m_FormTracker.Top))
                SaveStringToReg(REG_KEY_MAIN_STATE, CStr(CInt(m_FormTracker.WindowState)))

                '----- Stop tracking changes -----
                m_FormTracker.HaltTracker()

                '----- Save the window splitter settings -----
                If (Me.WindowState <> FormWindowState.Minimized) AndAlso
                   (SCMain.SplitterDistance > 0 And SCMain.SplitterDistance < Me.Height) Then
                    SaveStringToReg(REG_KEY_MAIN_SPLIT_DIST, CStr(SCMain.SplitterDistance))
                End If

            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        Finally
            ' SystemEvents is static and keeps a reference to any subscribed handler, so this must
            ' run even when saving the layout throws.
            RemoveStaticEventHandlers()
        End Try

    End Sub

    Private Sub AddStaticEventHandlers()
        Try
            AddHandler SystemEvents.UserPreferenceChanged, AddressOf UserPreferenceChanged
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub RemoveStaticEventHandlers()
        Try
            RemoveHandler SystemEvents.UserPreferenceChanged, AddressOf UserPreferenceChanged
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dgDevice_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dgDevice.SortCompare
        Try
            Dim ColIndex As Integer = e.Column.Index
            Dim Value1 As String
            Dim Value2 As String

            ' The IP and debug destination columns sort by their tags; every other column uses the
            ' grid's default text sort.
            If ColIndex = dgcDevIP.Index Or ColIndex = dgcDevDest.Index Then

                '----- Sort the tagged values, not the text values -----
                SyncLock m_DeviceLock
                    Value1 = CStr(dgDevice.Rows(e.RowIndex1).Cells(ColIndex).Tag)
                    Value2 = CStr(dgDevice.Rows(e.RowIndex2).Cells(ColIndex).Tag)
                    ' If reading a tag throws, Handled stays False and the grid falls back to its
                    ' default comparison.
                    e.SortResult = String.Compare(Value1, Value2)
                    e.Handled = True
                End SyncLock

            End If
        Catch ex As Exception
            'Suppress any exceptions during sort if values not comparable
        End Try
    End Sub

    Private Sub dgDevice_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgDevice.CellFormatting
        ' Image cells that take only images (Mono's ignore ValuesAreIcons) get the icon as a bitmap.
        If TypeOf e.Value Is Icon AndAlso e.DesiredType Is GetType(Image) Then
            e.Value = DirectCast(e.Value, Icon).ToBitmap
            e.FormattingApplied = True
        End If
    End Sub

    Private Sub dgLog_LostFocus(sender As Object, e As EventArgs) Handles dgLog.LostFocus
        Try
            ' Clearing the current cell when the grid loses focus keeps no row highlighted.
            dgLog.CurrentCell = Nothing
        Catch ex As Exception
            'Suppress any errors
        End Try
    End Sub

    Private Sub dgLog_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dgLog.SortCompare
        Try
            Dim ColIndex As Integer = e.Column.Index
            Dim DTTime1 As Date
            Dim DTTime2 As Date
            Dim StrIPTag1 As String
            Dim StrIPTag2 As String

            '----- For date fields, compare the date field values -----
            Select Case ColIndex
                Case dgcLogTime.Index
                    ' Time sorts by the Date stored in the tag, since the displayed timestamp text
                    ' would not sort in time order.
                    DTTime1 = CDate(dgLog.Rows(e.RowIndex1).Cells(ColIndex).Tag)
                    DTTime2 = CDate(dgLog.Rows(e.RowIndex2).Cells(ColIndex).Tag)
                    e.SortResult = Date.Compare(DTTime1, DTTime2)
                    e.Handled = True

                Case dgcLogIP.Index
                    '----- Sort the tagged values, not the text values -----
                    StrIPTag1 = CStr(dgLog.Rows(e.RowIndex1).Cells(ColIndex).Tag)
                    StrIPTag2 = CStr(dgLog.Rows(e.RowIndex2).Cells(ColIndex).Tag)
                    e.SortResult = String.Compare(StrIPTag1, StrIPTag2)
                    e.Handled = True

            End Select
        Catch ex As Exception
            'Suppress exceptions during sort if values not comparable
        End Try
    End Sub

    Private Sub TimerBeaconCheck_Tick(sender As Object, e As EventArgs) Handles TimerBeaconCheck.Tick
        Try
            Dim IntStop As Integer
            Dim BroadNone As Boolean
            Dim MultiNone As Boolean
            Dim NetItem As clsNetDiagItem

            SyncLock m_DeviceLock
                For Each KVPNet As KeyValuePair(Of String, clsNetDiagItem) In m_NetItems
                    BroadNone = False
                    MultiNone = False
                    NetItem = KVPNet.Value

                    '----- Decrement the counter for this Beacon item -----
                    IntStop = NetItem.BroadCount
                    ' Counts are only decremented while above zero, so they never go negative. A
                    ' channel that never sent a beacon stays at 0 and shows red.
                    If IntStop > 0 Then NetItem.BroadCount = IntStop - 1

                    IntStop = NetItem.MultiCount
                    If IntStop > 0 Then NetItem.MultiCount = IntStop - 1

                    '----- If any counters exceed the stop, zero them, remove completely if needed -----
                    If NetItem.BroadCount <= 0 Then
                        ' With the 4000 ms interval and a count of 6, a channel turns red 20 to 24
                        ' seconds after its last beacon, depending on when that beacon fell
                        ' between ticks.
                        NetItem.GridRow.Cells(dgcDevBroad.Index).Value = m_BallRed
                        BroadNone = True
                    End If

                    If NetItem.MultiCount <= 0 Then
                        NetItem.GridRow.Cells(dgcDevMulti.Index).Value = m_BallRed
                        MultiNone = True
                    End If

                    '----- Clear out the debugging status if both Broadcast and multicast disappears -----
                    If BroadNone And MultiNone Then
                        ' The debug icon turns red only when both channels are silent and the last
                        ' beacon reported a debug destination.
                        If IsDefinedIP(NetItem.BeaconItem.DebugIP) Then
                            NetItem.GridRow.Cells(dgcDevDebug.Index).Value = m_BallRed
                        End If
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Private Sub tsbAbout_Click(sender As Object, e As EventArgs) Handles tsbAbout.Click
        Try
            Dim FormAbout As frmAbout = New frmAbout

            FormAbout.ShowDialog(Me)
            FormAbout.Dispose()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Private Sub tsbCaptureAll_Click(sender As Object, e As EventArgs) Handles tsbCaptureAll.Click
        Try
            SetupForCaptureAllState()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Private Sub tsbChangeDevices_Click(sender As Object, e As EventArgs) Handles tsbChangeDevices.Click

        Try
            If m_CommandActive = False Then StartDebugging(False)
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbNew_Click(sender As Object, e As EventArgs) Handles tsbNew.Click

        Try
            If m_CommandActive = False Then

                '----- Confirm Cancel New if a save operation is canceled, otherwise fall through -----
                If CheckSaveBeforeContinue() Then

                    '----- Clear the grid and log items -----
                    SyncLock m_LogLock
                        ' Grid rows and raw log lines are cleared together under m_LogLock,
                        ' keeping them in step with ProcessSyslogMsg.
                        dgLog.Rows.Clear()
                        m_LogItems.Clear()
                        tsbNew.Enabled = False
                        tsbSave.Enabled = False
                        m_NeedsSave = False
                    End SyncLock

                    '----- Restart the debug if communications already activated -----
                    If m_CommInit Then
                        If m_CaptureActive Then
                            ' A running capture is unpaused and resent without clearing the Syslog
                            ' queue. Otherwise a fresh start clears the queue first.
                            tsbPause.CheckState = CheckState.Unchecked
                            SetupForPauseState()
                            StartDebugging(False)
                        Else
                            StartDebugging(True)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbPause_Click(sender As Object, e As EventArgs) Handles tsbPause.Click
        Try
            SetupForPauseState()
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Private Sub tsbRestart_Click(sender As Object, e As EventArgs) Handles tsbRestart.Click

        Try
            If m_CommandActive = False Then RestartCommunications(True)
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbSave_Click(sender As Object, e As EventArgs) Handles tsbSave.Click
        Dim SaveCanceled As Boolean

        Try
            If m_CommandActive = False Then
                ' An error is shown only when the save failed, not when the user cancelled the
                ' dialog.
                If (PerformSaveCapture(SaveCanceled) = False) _
                   And (SaveCanceled = False) Then
                    MsgBox("Unable to save the current capture.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Save Error")
                End If
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbSettings_Click(sender As Object, e As EventArgs) Handles tsbSettings.Click
        Dim DlgResult As DialogResult
        Dim FormSettings As frmSettings
        Dim SettingsChanged As Boolean
        Dim CommChanged As Boolean
        Dim IntStoredPort As Integer
        Dim IntCurrPort As Integer
        Dim StrStoredAddress As String
        Dim StrCurrAddress As String

        Try
            If m_CommandActive = False Then
                FormSettings = New frmSettings
                DlgResult = FormSettings.ShowDialog(Me)
                ' SettingsChanged is read before Dispose, since the form is not used afterwards.
                SettingsChanged = FormSettings.SettingsChanged
                FormSettings.Dispose()

                If DlgResult = DialogResult.OK Then
                    If SettingsChanged Then

                        '----- Multicast settings for the debug may have changed, test for reset -----
                        If m_UDPComm Is Nothing Then
                            CommChanged = True
                        ElseIf m_UDPComm.CommunicationsOpen = False Then
                            CommChanged = True
                        Else
                            IntCurrPort = m_UDPComm.LocalPort
                            StrCurrAddress = m_UDPComm.MulticastAddress
                            ' These defaults must match those in StartCommunications, or a missing
                            ' registry value would look like a changed setting.
                            IntStoredPort = CInt(GetStringFromReg(REG_KEY_DEBUG_PORT, CStr(DEF_NET_DEBUG_PORT)))
                            StrStoredAddress = GetStringFromReg(REG_KEY_DEBUG_MCAST, DEF_NET_DEBUG_MCAST)

                            '----- Mark if communications have changed -----
                            If IntCurrPort <> IntStoredPort Then CommChanged = True
                            ' StrComp is non-zero, and therefore True, when the stored address
                            ' differs from the open one.
                            If StrComp(StrCurrAddress, StrStoredAddress) Then CommChanged = True
                        End If

                        '----- Restart communications if needed -----
                        If (CommChanged) Then RestartCommunications(True)
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbStart_Click(sender As Object, e As EventArgs) Handles tsbStart.Click

        Try
            If m_CommandActive = False Then StartDebugging(True)
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbStop_Click(sender As Object, e As EventArgs) Handles tsbStop.Click

        Try
            If m_CommandActive = False Then StopDebugging(DEBUG_SEND_TYPE.SendStop)
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub tsbStopAll_Click(sender As Object, e As EventArgs) Handles tsbStopAll.Click

        Try
            ' Nothing is sent when no device has been seen yet.
            If (m_CommandActive = False) AndAlso
               (dgDevice.RowCount > 0) Then

                If MsgBox("Debugging for ALL devices will be stopped, regardless of their current destination. Do you want to continue?", _
                                  MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Stop ALL Debugging") = MsgBoxResult.Yes Then
                    StopDebugging(DEBUG_SEND_TYPE.SendStopAll)
                End If

            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The four icons are loaded once here, so every grid cell reuses the same Icon instances.
    ''' </summary>
    Private Function CacheIcons() As Boolean
        'Cache the icons needed for owner draw for later use

        Try
            m_BallRed = My.Resources.BallRed
            m_BallGreen = My.Resources.BallGreen
            m_BallWhite = My.Resources.BallWhite
            m_BallYellow = My.Resources.BallYellow
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function CheckSaveBeforeContinue() As Boolean
        Dim BoolSuccess As Boolean
        Dim IntReturn As Integer
        Dim SaveCanceled As Boolean

        Try
            ' True means the caller may go on and discard the current capture. False means stop.
            BoolSuccess = False

            '----- See if save is required -----
            If m_NeedsSave = False Then
                '----- Nothing to save -----
                BoolSuccess = True

            Else

                '----- Check if save is desired -----
                IntReturn = MsgBox("Save the current capture before continuing?", _
                                   MsgBoxStyle.Exclamation + MsgBoxStyle.YesNoCancel, _
                                   "Save Capture")

                '----- Decide what to do with the document -----
                Select Case IntReturn
                    Case MsgBoxResult.No
                        '----- Do not save, but continue -----
                        BoolSuccess = True

                    ' If the user cancels the file dialog, neither branch sets success, so the
                    ' caller stops rather than discarding the capture.
                    Case MsgBoxResult.Yes
                        '----- Try to save the document, cancel option if problems -----
                        If PerformSaveCapture(SaveCanceled) Then
                            '----- Successful save -----
                            BoolSuccess = True

                        ElseIf SaveCanceled = False Then
                            '----- Error in save, give one last chance to cancel -----
                            IntReturn = MsgBox("Unable to save the current capture.  Do you want to continue?", _
                                               MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, _
                                               "Save Error")
                            If IntReturn = MsgBoxResult.Yes Then BoolSuccess = True
                        End If

                End Select

            End If

            '----- Return the proper value -----
            Return BoolSuccess

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function GetBoxMessageItems(SendType As DEBUG_SEND_TYPE,
                                        ByRef BoxItems As Dictionary(Of String, VIPComm.clsBoxMessage)) As Boolean
        Dim BoolSuccess As Boolean
        Dim StrMac As String
        Dim StrNewDebugIP As String
        Dim BoxMsg As VIPComm.clsBoxMessage
        Dim BeaconItem As VIPComm.clsBeaconItem
        Dim NetItem As clsNetDiagItem
        Dim IntRemotePort As Integer

        Try
            BoolSuccess = True

            '----- Build a dictionary of MAC items to set debug IP for -----
            BoxItems = New Dictionary(Of String, VIPComm.clsBoxMessage)

            '----- Get Primary Setup Port to send to, at least for now -----
            IntRemotePort = CInt(GetStringFromReg(REG_KEY_SETUP_PORT, CStr(DEF_NET_SETUP_PORT)))

            '----- Build list of devices to set depending on current diagnostic settings -----
            SyncLock m_DeviceLock
                ' Moving the current cell off the grid ends any open edit, so a check box the user
                ' has just clicked is committed before its value is read below.
                dgDevice.CurrentCell = Nothing

                '----- Loop through all of the devices present in the grid -----
                For Each KVPNet As KeyValuePair(Of String, clsNetDiagItem) In m_NetItems
                    StrNewDebugIP = ""
                    NetItem = KVPNet.Value
                    BeaconItem = NetItem.BeaconItem
                    StrMac = BeaconItem.MacNum
                    Select Case SendType

                        Case DEBUG_SEND_TYPE.SendStart
                            ' Only a cell holding True counts as selected; a check cell that was
                            ' never set on a new row is not True, so that device is skipped here.
                            If NetItem.GridRow.Cells(dgcDevCheck.Index).Value = True Then
                                '----- If selected, rebuild the debug address -----
                                StrNewDebugIP = m_LocalIP
                            ElseIf BeaconItem.DebugIP = m_LocalIP Then
                                '----- If not selected but set to a current address, clear it -----
                                StrNewDebugIP = EMPTY_IP
                            End If

                        Case DEBUG_SEND_TYPE.SendStop
                            '----- If set to our address, clear the debug -----
                            If BeaconItem.DebugIP = m_LocalIP Then StrNewDebugIP = EMPTY_IP

                        Case DEBUG_SEND_TYPE.SendStopAll
                            '----- If set to anything other than zero, set new zero -----
                            If IsDefinedIP(BeaconItem.DebugIP) Then StrNewDebugIP = EMPTY_IP

                    End Select

                    '----- If a new IP address is set, add the item to the list -----
                    If Len(StrNewDebugIP) > 0 Then
                        BoxMsg = New VIPComm.clsBoxMessage
                        BoxMsg.MacNum = StrMac
                        BoxMsg.IPAddr = BeaconItem.IPAddr
                        BoxMsg.RemotePort = IntRemotePort
                        BoxMsg.SetParameter(VIPComm.VIP_MSG_PARAMS.DebugIP, StrNewDebugIP)
                        ' Keyed by MAC, so two net items with the same MacNum make Add throw; the
                        ' whole build then fails and the caller gets Nothing.
                        BoxItems.Add(StrMac, BoxMsg)
                    End If
                Next
            End SyncLock

            '----- Return the list -----
            Return BoolSuccess

        Catch ex As Exception
            BoolSuccess = False
            ErrorLog.WriteException(ex)
            Return False

        Finally
            ' On any failure the caller gets Nothing rather than a partly built dictionary.
            If BoolSuccess = False Then BoxItems = Nothing
        End Try

    End Function

    Private Function GetDebugIcon(DebugIP As String) As Icon
    'Returns an appropriate debug Icon based on the debug IP that's been set

        Try
            ' The icon is white when no debug IP is defined, green when it is this PC, and yellow
            ' when it is another address.
            Dim ImgItem As Icon = m_BallWhite

            '----- Set the appropriate image -----
            If IsDefinedIP(DebugIP) Then
                If DebugIP = m_LocalIP Then
                    ImgItem = m_BallGreen
                Else
                    ImgItem = m_BallYellow
                End If
            End If

            '----- Return the generated image -----
            Return ImgItem
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return m_BallWhite
        End Try

    End Function

    Private Function PerformSaveCapture(ByRef SaveCanceled As Boolean) As Boolean
        Dim BoolSuccess As Boolean
        Dim StrLogItem As String
        Dim StrPathName As String
        Dim StreamWrite As IO.StreamWriter = Nothing

        Try
            BoolSuccess = False
            SaveCanceled = False

            '----- Prepare the file save box -----
            SFD1.Title = "Save As"
            SFD1.Filter = "Text File (*.txt)|*.txt"
            SFD1.FileName = ""

            '----- Get the new file location -----
            If SFD1.ShowDialog <> DialogResult.OK Then
                SaveCanceled = True
            Else

                '----- Save the capture log out -----
                StrPathName = SFD1.FileName
                ' An empty file name returns False with SaveCanceled left False, so callers report
                ' it as a save error.
                If Len(StrPathName) > 0 Then

                    Try
                        '----- Disable most functions for now -----
                        Me.Enabled = False
                        SetCursors(Cursors.WaitCursor)
                        ' False means an existing file is overwritten. An empty capture writes an
                        ' empty file.
                        StreamWrite = New IO.StreamWriter(StrPathName, False)

                        '----- Write out the log contents -----
                        SyncLock m_LogLock
                            For Each StrLogItem In m_LogItems
                                StreamWrite.WriteLine(StrLogItem)
                            Next
                            StreamWrite.Flush()
                            StreamWrite.Close()
                            ' The writer is set to Nothing here so the Finally block does not
                            ' close it a second time.
                            StreamWrite = Nothing
                            ' The capture is marked as saved only after every line has been
                            ' written and the file closed.
                            m_NeedsSave = False
                            BoolSuccess = True
                        End SyncLock

                    Catch ex As Exception
                        ErrorLog.WriteException(ex)

                    Finally
                        Me.Enabled = True
                        SetCursors(Cursors.Default)
                        If StreamWrite IsNot Nothing Then
                            StreamWrite.Close()
                            StreamWrite = Nothing
                        End If

                    End Try
                End If
            End If

            '----- Return the outcome -----
            Return BoolSuccess
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return BoolSuccess
        End Try

    End Function

    Private Sub ProcessBeaconItem(sender As Object, e As VIPComm.BeaconEventArgs)

        Try
            '----- Call a delegate if not in same thread handle -----
            If dgDevice.InvokeRequired Then
                ' The beacon arrives on a non-UI thread. BeginInvoke queues this same method, with
                ' the same arguments, on the grid's thread and returns at once.
                dgDevice.BeginInvoke(New ProcessBeaconItemDelegate(AddressOf ProcessBeaconItem), New Object() {sender, e})
            Else

                Dim StrKey As String
                Dim StrSortOrder As String
                Dim StrBoxMac As String
                Dim StrDebugIP As String
                Dim StrTag As String
                Dim BoolResort As Boolean
                Dim BeaconItem As VIPComm.clsBeaconItem

                '----- See if the resort flag is needed -----
                BoolResort = False

                '----- Get the Box Info -----
                BeaconItem = e.BeaconItem
                ' An item with an empty key is ignored, and no row or dictionary entry is created
                ' for it.
                StrKey = BeaconItem.ItemKey

                '----- Null Key means we need to exit -----
                If Len(StrKey) > 0 Then

                    '----- Store info in a netinfo object -----
                    Dim ObjNet As clsNetDiagItem

                    '----- Critical section -----
                    SyncLock m_DeviceLock

                        '----- Tie together the network values and grid rows -----
                        If m_NetItems.ContainsKey(StrKey) Then
                            ObjNet = m_NetItems(StrKey)
                            With ObjNet.GridRow

                                '----- Set items based on Beacon commtype -----
                                If BeaconItem.CommType = VIPComm.BeaconCommTypes.Broadcast Then
                                    .Cells(dgcDevBroad.Index).Value = m_BallGreen
                                    ' Each beacon refills its channel counter. TimerBeaconCheck
                                    ' counts it down, so the channel stays green only while
                                    ' beacons keep arriving.
                                    ObjNet.BroadCount = BEACON_COUNT
                                End If

                                If BeaconItem.CommType = VIPComm.BeaconCommTypes.Multicast Then
                                    .Cells(dgcDevMulti.Index).Value = m_BallGreen
                                    ObjNet.MultiCount = BEACON_COUNT
                                End If

                                '----- Set the Debug column -----
                                StrDebugIP = CStr(.Cells(dgcDevDest.Index).Value)
                                StrDebugIP = If(Len(StrDebugIP) > 0, StrDebugIP, EMPTY_IP)
                                StrTag = If(Len(BeaconItem.DebugIP) > 0, BeaconItem.DebugIP, EMPTY_IP)
                                .Cells(dgcDevDebug.Index).Value = GetDebugIcon(StrTag)

                                ' StrComp returns -1, 0 or 1, and any non-zero value converts to
                                ' True, so this branch runs only when the two strings differ.
                                If StrComp(StrDebugIP, StrTag) Then
                                    '----- Perform IP segment building -----
                                    StrSortOrder = BuildIPSeq(StrTag)

                                    '----- Update the debug IP -----
                                    .Cells(dgcDevDest.Index).Value = If(StrTag = EMPTY_IP, "", StrTag)
                                    ' The sort handler compares this tag, not the cell text. If
                                    ' BuildIPSeq returns nothing, the raw address is used so the
                                    ' tag is never empty.
                                    .Cells(dgcDevDest.Index).Tag = If(Len(StrSortOrder) > 0, StrSortOrder, StrTag)

                                    '----- Set the resort flag if this column was sorted -----
                                    If dgDevice.SortedColumn.Index = dgcDevDest.Index Then BoolResort = True
                                End If

                                '----- Compare the MAC Address -----
                                StrBoxMac = CStr(.Cells(dgcDevMac.Index).Value)
                                If StrComp(StrBoxMac, BeaconItem.MacNum) Then
                                    .Cells(dgcDevMac.Index).Value = BeaconItem.MacNum
                                    '----- Set the resort flag if this column was sorted -----
                                    If dgDevice.SortedColumn.Index = dgcDevMac.Index Then BoolResort = True
                                End If

                                '----- Compare the Name -----
                                StrBoxMac = CStr(.Cells(dgcDevName.Index).Value)
                                If StrComp(StrBoxMac, BeaconItem.BoxName) Then
                                    .Cells(dgcDevName.Index).Value = BeaconItem.BoxName
                                    '----- Set the resort flag if this column was sorted -----
                                    If dgDevice.SortedColumn.Index = dgcDevName.Index Then BoolResort = True
                                End If

                                '----- Compare the IP Address -----
                                StrBoxMac = CStr(.Cells(dgcDevIP.Index).Value)
                                If StrComp(StrBoxMac, BeaconItem.IPAddr) Then
                                    StrSortOrder = BuildIPSeq(BeaconItem.IPAddr)
                                    .Cells(dgcDevIP.Index).Value = BeaconItem.IPAddr
                                    .Cells(dgcDevIP.Index).Tag = If(Len(StrSortOrder) > 0, StrSortOrder, BeaconItem.IPAddr)
                                    '----- Set the resort flag if this column was sorted -----
                                    If dgDevice.SortedColumn.Index = dgcDevIP.Index Then BoolResort = True
                                End If

                                '----- Compare the DevType -----
                                If (ObjNet.BeaconItem.DevType <> BeaconItem.DevType) Then
                                    '----- Set the display to a descriptive text -----
                                    .Cells(dgcDevType.Index).Value = m_DeviceInfo.GetDevTypeDesc(CType(BeaconItem.DevType, VoipDeviceInfo.DeviceEnums.DeviceTypes))
                                    '----- Set the resort flag if this column was sorted -----
                                    If dgDevice.SortedColumn.Index = dgcDevType.Index Then BoolResort = True
                                End If
                            End With
                            ' This must follow the DevType comparison above, which reads the
                            ' previous beacon item stored on ObjNet.
                            ObjNet.BeaconItem = BeaconItem

                        Else
                            '----- The item was not located, so add a new object -----
                            ObjNet = New clsNetDiagItem
                            ObjNet.BeaconItem = BeaconItem

                            '----- Setup a new row -----
                            ObjNet.GridRow = New DataGridViewRow
                            With ObjNet.GridRow

                                '----- Build the row contents -----
                                .CreateCells(dgDevice)
                                .Cells(dgcDevKey.Index).Value = StrKey

                                '----- Set items based on Beacon commtype -----
                                If BeaconItem.CommType = VIPComm.BeaconCommTypes.Broadcast Then
                                    .Cells(dgcDevBroad.Index).Value = m_BallGreen
                                    ObjNet.BroadCount = BEACON_COUNT
                                Else
                                    .Cells(dgcDevBroad.Index).Value = m_BallRed
                                End If

                                If BeaconItem.CommType = VIPComm.BeaconCommTypes.Multicast Then
                                    .Cells(dgcDevMulti.Index).Value = m_BallGreen
                                    ObjNet.MultiCount = BEACON_COUNT
                                Else
                                    .Cells(dgcDevMulti.Index).Value = m_BallRed
                                End If

                                '----- Set the debug destination value -----
                                StrTag = If(Len(BeaconItem.DebugIP) > 0, BeaconItem.DebugIP, EMPTY_IP)
                                StrSortOrder = BuildIPSeq(StrTag)
                                .Cells(dgcDevDest.Index).Value = If(StrTag = EMPTY_IP, "", StrTag)
                                .Cells(dgcDevDest.Index).Tag = If(Len(StrSortOrder) > 0, StrSortOrder, StrTag)
                                .Cells(dgcDevDebug.Index).Value = GetDebugIcon(StrTag)

                                '----- Update the MAC Address -----
                                .Cells(dgcDevMac.Index).Value = BeaconItem.MacNum

                                '----- Update the Name -----
                                .Cells(dgcDevName.Index).Value = BeaconItem.BoxName

                                '----- Update the Type -----
                                .Cells(dgcDevType.Index).Value = m_DeviceInfo.GetDevTypeDesc(CType(BeaconItem.DevType, VoipDeviceInfo.DeviceEnums.DeviceTypes))

                                '----- Set the IP Address -----
                                StrSortOrder = BuildIPSeq(BeaconItem.IPAddr)
                                .Cells(dgcDevIP.Index).Value = BeaconItem.IPAddr
                                .Cells(dgcDevIP.Index).Tag = If(Len(StrSortOrder) > 0, StrSortOrder, BeaconItem.IPAddr)

                                '----- If the debug address matches, flag the item -----
                                If IsDefinedIP(StrTag) Then
                                    If StrTag = m_LocalIP Then
                                        .Cells(dgcDevCheck.Index).Value = True
                                    End If
                                End If
                            End With  'ObjNet.GridRow

                            '----- Add the row to the grid -----
                            dgDevice.Rows.Add(ObjNet.GridRow)

                            '----- Add the object to the dictionary -----
                            m_NetItems.Add(StrKey, ObjNet)

                            '----- Start the item timer -----
                            TimerBeaconCheck.Enabled = True
                            ' A new row is always added at the end, so the grid is always
                            ' re-sorted to move it into place.
                            BoolResort = True
                        End If

                        '----- Resort if needed -----
                        If BoolResort Then

                            '----- Refresh sort mode for new values -----
                            If dgDevice.SortOrder = SortOrder.Descending Then
                                ' Sorting again on the same column and direction places the
                                ' changed or added rows without changing the user's chosen order.
                                dgDevice.Sort(dgDevice.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
                            Else
                                dgDevice.Sort(dgDevice.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
                            End If
                        End If
                    End SyncLock            'm_DeviceLock
                End If                      '(Len(StrKey) > 0)
            End If                          'dgDevice.InvokeRequired

        Catch ex As System.Threading.ThreadAbortException
            'Do nothing if canceled

        Catch ex As Exception
            '----- Trap any other errors -----
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Private Sub ProcessSyslogMsg(sender As Object, e As Syslog.SyslogEventArgs)

        Try
            '----- Only process if active -----
            If m_CaptureActive Then

                '----- Call a delegate if not in same thread handle -----
                If dgLog.InvokeRequired Then
                    ' m_CaptureActive is checked on both threads, so a message queued before a
                    ' stop is dropped if capture has ended by the time it runs on the UI thread.
                    dgLog.BeginInvoke(New ProcessSyslogDelegate(AddressOf ProcessSyslogMsg), New Object() {sender, e})
                Else

                    Dim SyslogMsg As Syslog.clsSyslogMsg
                    Dim GridRow As DataGridViewRow
                    Dim StrSrcIP As String
                    Dim StrSortOrder As String

                    '----- Get the message -----
                    SyslogMsg = e.SyslogMsg

                    '----- Build the log line -----
                    GridRow = New DataGridViewRow
                    With GridRow
                        .CreateCells(dgLog)

                        '----- Set the Time value, with sort order as a tag -----
                        .Cells(dgcLogTime.Index).Value = SyslogMsg.TimeStamp
                        ' The tag holds the Date value that dgLog_SortCompare reads with CDate,
                        ' while the cell shows the message's own timestamp text.
                        .Cells(dgcLogTime.Index).Tag = SyslogMsg.TimeValue

                        '----- Set the Host name -----
                        .Cells(dgcLogHost.Index).Value = SyslogMsg.Hostname

                        '----- Test the IP Address, substitute all zeros if needed -----
                        StrSrcIP = SyslogMsg.SourceIP
                        If Len(StrSrcIP) = 0 Then
                            StrSortOrder = BuildIPSeq(EMPTY_IP)
                        Else
                            StrSortOrder = BuildIPSeq(StrSrcIP)
                        End If
                        .Cells(dgcLogIP.Index).Value = StrSrcIP
                        .Cells(dgcLogIP.Index).Tag = StrSortOrder

                        '----- Set the CAP Identifier -----
                        .Cells(dgcLogCapID.Index).Value = SyslogMsg.ShortCapID
                        .Cells(dgcLogCapID.Index).ToolTipText = SyslogMsg.CapID

                        '----- Display the Message ID, if present -----
                        If SyslogMsg.MessageID > 0 Then
                            .Cells(dgcLogMsgID.Index).Value = SyslogMsg.MessageID
                        End If

                        '----- Set the Message Text -----
                        .Cells(dgcLogMsg.Index).Value = SyslogMsg.MessageText

                        '----- Set the row color based on the severity -----
                        Select Case SyslogMsg.Severity
                            Case Syslog.SEVERITY_TYPES.[Error]
                                GridRow.DefaultCellStyle = m_ErrorStyle
                            Case Syslog.SEVERITY_TYPES.Warning
                                GridRow.DefaultCellStyle = m_WarningStyle
                        End Select

                        '----- If the timestamps are off, mark the value in red -----
                        If TimeOffByThreshold(SyslogMsg.TimeValue, SyslogMsg.RecDateTime) Then
                            .Cells(dgcLogTime.Index).Style.ForeColor = Color.Red
                        End If

                    End With

                    '----- Critical section -----
                    SyncLock m_LogLock

                        '----- Set the correct line value -----
                        GridRow.Cells(dgcLogNum.Index).Value = dgLog.RowCount + 1

                        '----- Add the row and raw message -----
                        dgLog.Rows.Add(GridRow)
                        ' The raw message list and the grid rows are added under the same lock, so
                        ' they stay in step. The saved file holds these raw messages, not the grid
                        ' text.
                        m_LogItems.Add(SyslogMsg.RawMessage)

                        '----- Scroll to the appropriate row -----
                        dgLog.FirstDisplayedScrollingRowIndex = GridRow.Index
                        ' Clearing the current cell keeps a highlighted row from sitting in the
                        ' stream.
                        dgLog.CurrentCell = Nothing

                        '----- Mark document as dirty, enable New and Save -----
                        m_NeedsSave = True
                        tsbNew.Enabled = True
                        tsbSave.Enabled = True
                    End SyncLock

                    '----- Log to the console if active -----
                    Console.WriteLine(SyslogMsg.RawMessage)

                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
            'Do nothing if canceled

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub RestartCommunications(IsRestart As Boolean)

        Try
            '----- Flag activity and redraw screen -----
            m_CommandActive = True
            ToolStrip1.Enabled = False
            SetCursors(Cursors.WaitCursor)

            '----- Handle restart messaging -----
            Dim Action As String = If(IsRestart, "restarting", "starting")
            ' ProperCase turns the action into "Starting" or "Restarting" for the status text.
            SetStatusMessage(StrConv(Action, VbStrConv.ProperCase) & " Communications...", WORK_COLOR)

            '----- Restart the communications -----
            If StartCommunications() = False Then
                ' The status, cursor and toolbar are restored before the message box, so the form
                ' is usable while it is shown. Finally repeats these steps.
                SetStatusMessage("", WORK_COLOR)
                SetCursors(Cursors.Default)
                ToolStrip1.Enabled = True
                MsgBox("Errors occurred while " & Action & " communications.  Please verify network connectivity and ensure that other tools using the same shared resources are not running.", _
                       MsgBoxStyle.Exclamation, _
                       "Communication Errors")
            End If

        Catch ex As Exception
            ErrorLog.WriteException(ex)

        Finally
            SetStatusMessage("", WORK_COLOR)
            SetCursors(Cursors.Default)
            ToolStrip1.Enabled = True
            m_CommandActive = False
        End Try

    End Sub

    Private Sub SetCursors(CursorType As Cursor)

        Try
            Me.Cursor = CursorType
            dgDevice.Cursor = CursorType
            dgLog.Cursor = CursorType
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub SetStatusMessage(msgText As String, msgColor As Color)

        Try
            StatusMsg.Text = msgText
            StatusMsg.ForeColor = msgColor
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Function SetToolBarStates() As Boolean
        'Sets the toolbar buttons greyed depending on the state
        'Returns true if successful

        Try
            If dgLog.RowCount > 0 Then
                tsbNew.Enabled = True
                tsbSave.Enabled = True
            Else
                tsbNew.Enabled = False
                tsbSave.Enabled = False
            End If

            If m_CommInit Then
                Dim BoolView As Boolean = m_CaptureActive

                tsbStart.Enabled = Not (BoolView)
                tsbStop.Enabled = BoolView
                tsbPause.Enabled = BoolView
                tsbCaptureAll.Enabled = True
                tsbChangeDevices.Enabled = BoolView
                tsbStopAll.Enabled = True
                tsbSettings.Enabled = Not (BoolView)
                tsbRestart.Enabled = Not (BoolView)
                ' Restart is shown in coral only while communications are not initialised, to draw
                ' the user to it.
                tsbRestart.BackColor = SystemColors.Control
                ' Pause cannot stay checked when no capture is running.
                If BoolView = False Then
                    tsbPause.CheckState = CheckState.Unchecked
                End If
            Else
                tsbStart.Enabled = False
                tsbStop.Enabled = False
                tsbPause.Enabled = False
                tsbCaptureAll.Enabled = False
                tsbChangeDevices.Enabled = False
                tsbStopAll.Enabled = False

                tsbSettings.Enabled = True
                tsbRestart.Enabled = True
                tsbRestart.BackColor = Color.LightCoral
                tsbPause.CheckState = CheckState.Unchecked
                tsbCaptureAll.CheckState = CheckState.Unchecked
            End If

            '----- Set the sub-button states -----
            SetupForCaptureAllState()
            SetupForPauseState()

            '----- Success -----
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function SetupDeviceGrid() As Boolean
        'Sets the properties in the device grid so columns are centered, defines proper fill column, etc.

        Try
            Dim GridCellStyle As DataGridViewCellStyle
            Dim IntCtr As Integer

            '----- Center the icon columns -----
            GridCellStyle = New DataGridViewCellStyle
            GridCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            '----- Set the header alignment to match column format -----
            dgcDevBroad.HeaderCell.Style = GridCellStyle
            dgcDevMulti.HeaderCell.Style = GridCellStyle
            dgcDevDebug.HeaderCell.Style = GridCellStyle

            '----- Define all the columns as Icon columns -----
            dgcDevBroad.ValuesAreIcons = True
            dgcDevMulti.ValuesAreIcons = True
            dgcDevDebug.ValuesAreIcons = True

            '----- Fill in any remaining space not claimed by the last column -----
            For IntCtr = 0 To dgDevice.ColumnCount - 1
                ' Only the last column fills the remaining width; the others keep their designer
                ' widths.
                If IntCtr = dgDevice.ColumnCount - 1 Then
                    dgDevice.Columns(IntCtr).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Else
                    dgDevice.Columns(IntCtr).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                End If
            Next

            '----- Sort by the Type column, ascending as a default for now -----
            dgDevice.Sort(dgcDevType, System.ComponentModel.ListSortDirection.Ascending)
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Sub SetupForCaptureAllState()

        Try
            If m_Syslog IsNot Nothing Then
                Dim BoolCaptureAll As Boolean = False

                If m_Syslog.CommunicationsOpen Then
                    ' Filters are used only while Syslog is open and Capture ALL is unchecked.
                    ' Checking Capture ALL turns them off.
                    If tsbCaptureAll.CheckState = CheckState.Unchecked Then
                        BoolCaptureAll = True
                    End If
                End If
                m_Syslog.UseFilters = BoolCaptureAll
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub SetupForPauseState()

        Try
            If m_Syslog IsNot Nothing Then
                Dim BoolBufferData As Boolean = False
                If m_CaptureActive Then
                    If m_Syslog.CommunicationsOpen Then
                        ' Packets are buffered only while capturing, with Syslog open and Pause
                        ' unchecked. Every other state stops buffering.
                        If tsbPause.CheckState = CheckState.Unchecked Then
                            BoolBufferData = True
                        End If
                    End If
                End If
                m_Syslog.BufferPackets = BoolBufferData
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Function SetupLogGrid() As Boolean
        'Sets the properties for the log grid, including styles and columns

        Try
            '----- Error columns highlighted by back color -----
            m_ErrorStyle = New DataGridViewCellStyle
            m_ErrorStyle.ForeColor = Color.Black
            m_ErrorStyle.BackColor = Color.FromArgb(250, 200, 200)

            '----- Warning columns highlighted by back color -----
            m_WarningStyle = New DataGridViewCellStyle
            m_WarningStyle.ForeColor = Color.Black
            m_WarningStyle.BackColor = Color.Moccasin

            '----- Main grid columns -----
            dgcLogNum.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgcLogTime.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgcLogHost.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgcLogIP.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgcLogCapID.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgcLogMsgID.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

            '----- Expand the message column to autofill the sheet -----
            dgcLogMsg.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            '----- Blank column has a minimum width and autofills -----
            dgcLogBlank.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Return True

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Sub SetupRenderModes()
        'Checks for high contrast and system display types and changes icons as appropriate

        Try
            Dim HCTSRenderer As HCToolStripRenderer

            SyncLock m_RenderLock
                If SystemInformation.HighContrast Then

                    ' The high contrast renderer is created only on the change into high contrast,
                    ' not on every preference event.
                    If m_RenderHC = False Then
                        '----- Setting as HighContrast -----
                        HCTSRenderer = New HCToolStripRenderer
                        ToolStrip1.Renderer = HCTSRenderer
                        m_RenderHC = True
                    End If
                Else

                    '----- Setting as standard system -----
                    ToolStrip1.RenderMode = ToolStripRenderMode.System
                    m_RenderHC = False
                End If
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function SizeFromRegistry() As Boolean
        'Sizes the form based on the information stored in the Registry
        'Returns true if successful

        Try
            Dim IntTempVal As Integer
            Dim BoolSuccess As Boolean

            '----- Set the default return to true -----
            BoolSuccess = True

            m_FormTracker = New clsFormTracker
            With m_FormTracker

                '----- Set the initial default values -----
                .Width = CInt(GetStringFromReg(REG_KEY_MAIN_WIDTH, CStr(Me.Width)))
                .Height = CInt(GetStringFromReg(REG_KEY_MAIN_HEIGHT, CStr(Me.Height)))
                ' The default centres the form in the primary working area. For example, a
                ' 1920-wide area and a 900-wide form give (1920 - 900) / 2 = 510.
                .Left = CInt(GetStringFromReg(REG_KEY_MAIN_LEFT, CStr((Screen.PrimaryScreen.WorkingArea.Width - .Width) / 2)))
                .Top = CInt(GetStringFromReg(REG_KEY_MAIN_TOP, CStr((Screen.PrimaryScreen.WorkingArea.Height - .Height) / 2)))
                .WindowState = CInt(GetStringFromReg(REG_KEY_MAIN_STATE, "0"))

                '----- Initialize the form-specific settings -----
                If .InitializeForm(Me) = False Then BoolSuccess = False

                '----- Get the splitter distance -----
                IntTempVal = CInt(GetStringFromReg(REG_KEY_MAIN_SPLIT_DIST, CStr(SCMain.SplitterDistance)))
                ' A stored distance of 0 or less, or one not smaller than the form height, is
                ' ignored and the designer value is kept.
                If (IntTempVal > 0 And IntTempVal < Me.Height) Then SCMain.SplitterDistance = IntTempVal

                '----- Return the success of this process -----
                Return BoolSuccess
            End With
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function StartCommunications() As Boolean
        'Reinitializes and starts the "master" diagnostic and syslog socket connections

        Dim BoolSuccess As Boolean
        Dim BoolWarnings As Boolean
        Dim StrDebugAddr As String
        Dim IntExpDebugPort As Integer
        Dim HashTags As HashSet(Of String) = Nothing
        Dim HashTypes As HashSet(Of Integer) = Nothing
        Dim HashFacility As HashSet(Of Syslog.FACILITY_TYPES) = Nothing

        Try
            '----- Init success as true -----
            BoolSuccess = True

            '----- Disable timers and clear out grids -----
            TimerBeaconCheck.Enabled = False

            '----- Close provider and/or create a new object -----
            If m_UDPComm Is Nothing Then
                m_UDPComm = New VIPComm.clsUDPComm

            Else
                RemoveHandler m_UDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                ' The handler is removed before closing because it is added again below. Without
                ' this, a restart would deliver each beacon twice.
                m_UDPComm.CloseCommunications()

            End If

            '----- Close provider and/or create a new object -----
            If m_Syslog Is Nothing Then
                m_Syslog = New Syslog.clsSyslog

            Else
                ' This handler is removed for the same reason; it is re-added once Syslog init
                ' succeeds.
                RemoveHandler m_Syslog.SyslogPresent, AddressOf ProcessSyslogMsg
                m_Syslog.CloseCommunications()

            End If
            '----- Process pending closes -----
            Application.DoEvents()

            '----- Reset the beacon check interval -----
            TimerBeaconCheck.Enabled = False
            TimerBeaconCheck.Interval = BEACON_CHECK_INTERVAL

            '----- Clear out the grid and dictionary -----
            SyncLock m_DeviceLock
                ' All rows and net items are discarded, so after a restart the device list
                ' rebuilds only from new beacons.
                dgDevice.Rows.Clear()
                If m_NetItems IsNot Nothing Then
                    m_NetItems.Clear()
                Else
                    m_NetItems = New Dictionary(Of String, clsNetDiagItem)
                End If
            End SyncLock

            '----- Update the local IP Address -----
            If UpdateLocalIP() = False Then
                ' A failure here does not stop the rest of the setup. It only clears BoolSuccess,
                ' which becomes m_CommInit in the Finally block.
                BoolSuccess = False
                ErrorLog.WriteMessage("Start Communications - Unable to update local IP Address")

            ElseIf Len(m_LocalIP) = 0 Then
                BoolSuccess = False
                ErrorLog.WriteMessage("Start Communications - Local IP Address is undefined")
            End If

            '----- Open the proper ports based on settings -----
            IntExpDebugPort = CInt(GetStringFromReg(REG_KEY_DEBUG_PORT, CStr(DEF_NET_DEBUG_PORT)))
            ' These registry defaults must match those in tsbSettings_Click, or the settings
            ' dialog will see a change and restart communications when nothing changed.
            StrDebugAddr = GetStringFromReg(REG_KEY_DEBUG_MCAST, DEF_NET_DEBUG_MCAST)

            '----- Test checking the return value -----
            If Len(StrDebugAddr) = 0 Or IntExpDebugPort = 0 Then
                BoolSuccess = False
                ErrorLog.WriteMessage("Start Communications - Invalid Address or Port, Address=" & StrDebugAddr &
                                      ", Port=" & CStr(IntExpDebugPort))

            Else
                '----- Get a list of device types and register them for UDP -----
                HashTypes = m_DeviceInfo.GetAllDeviceTypes
                HashTags = m_DeviceInfo.GetAllSyslogTags

                HashFacility = New HashSet(Of Syslog.FACILITY_TYPES)
                ' Only the LocalUse4 facility is passed to the Syslog init.
                HashFacility.Add(Syslog.FACILITY_TYPES.LocalUse4)

                '----- UDP Communications -----
                If m_UDPComm.InitCommunications(StrDebugAddr, IntExpDebugPort, BoolWarnings) = False Then
                    BoolSuccess = False
                    ErrorLog.WriteMessage("Start Communications - Unable to initialize UDP Communications")
                Else

                    '----- Log a warning if any non-fatal error occurred during init -----
                    If BoolWarnings Then
                        ' A non-fatal UDP init warning still counts as a failure, which leaves the
                        ' capture buttons disabled.
                        BoolSuccess = False
                        ErrorLog.WriteMessage("Start Communications - UDP Initialized, but Init Errors occurred")
                    End If

                    If m_UDPComm.StartNetworkDiag(HashTypes) = False Then
                        BoolSuccess = False
                        ErrorLog.WriteMessage("Start Communications - Unable to start Network Diagnostics")
                    Else
                        AddHandler m_UDPComm.BeaconPresent, AddressOf ProcessBeaconItem

                    End If
                End If

                '----- Syslog Communications -----
                If m_Syslog.InitCommunications(False, HashTags, HashFacility) = False Then
                    BoolSuccess = False
                    ErrorLog.WriteMessage("Start Communications - Unable to initialize Syslog Communications")
                Else
                    AddHandler m_Syslog.SyslogPresent, AddressOf ProcessSyslogMsg

                End If
            End If

            '----- Return the success of initializing the communications -----
            Return BoolSuccess

        Catch ex As Exception
            BoolSuccess = False
            ErrorLog.WriteException(ex)
            Return False

        Finally
            ' This runs even after an exception, so m_CommInit and the toolbar always reflect the
            ' outcome of this attempt.
            m_CommInit = BoolSuccess
            SetToolBarStates()

        End Try

    End Function

    Private Function StartDebugging(IsFirstStart As Boolean) As Boolean
        'Activates the debug for all device diag checkmarks selected

        Try
            Dim BoolSuccess As Boolean = True

            '----- See if a command is still running -----
            If m_CommandActive Then
                BoolSuccess = False
            Else
                '----- Initialize the status messages -----
                Dim StrTxt As String = ""
                Dim ColColor As Color = WORK_COLOR
                Dim CurrBoxItems As Dictionary(Of String, VIPComm.clsBoxMessage) = Nothing

                Try
                    '----- Show status and disable for now -----
                    m_CommandActive = True
                    ToolStrip1.Enabled = False
                    SetCursors(Cursors.WaitCursor)
                    SetStatusMessage("Initializing debugging for selected devices...", WORK_COLOR)

                    '----- Verify correct setup -----
                    If m_CommInit = False Then
                        BoolSuccess = False
                        ColColor = FAIL_COLOR
                        StrTxt = "Errors occurred and debugging could not be initialized at this time."

                    Else
                        '----- Set flag to indicate first item added -----
                        m_CaptureActive = True

                        '----- Refresh the ToolBar to disable Pause and LogStart -----
                        If IsFirstStart Then m_Syslog.ClearMessageQueue()
                        ' The toolbar is refreshed before the send, so the buttons show the
                        ' capture state while the devices are being set.
                        SetToolBarStates()

                        If (GetBoxMessageItems(DEBUG_SEND_TYPE.SendStart, CurrBoxItems) = False) Then
                            BoolSuccess = False
                        ElseIf m_UDPComm.SendMessageToDevices(VIPComm.VIP_MSG_TYPES.SetDebugIP, CurrBoxItems) = False Then
                            '----- Failure to set the Debug on all devices -----
                            BoolSuccess = False
                        End If

                        If BoolSuccess Then
                            ColColor = GOOD_COLOR
                            StrTxt = "Debugging in progress"
                        Else
                            ColColor = FAIL_COLOR
                            StrTxt = "Errors occurred during debugging initialization"
                        End If
                    End If

                Catch ex As Exception
                    BoolSuccess = False
                    ErrorLog.WriteException(ex)
                    ColColor = FAIL_COLOR
                    StrTxt = "Errors occurred during debugging initialization"

                Finally
                    SetStatusMessage(StrTxt, ColColor)
                    SetCursors(Cursors.Default)
                    ToolStrip1.Enabled = True
                    m_CommandActive = False

                End Try
            End If

            '----- Return success or failure of this process -----
            Return BoolSuccess

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function StopDebugging(SendType As DEBUG_SEND_TYPE) As Boolean
        'Stops the debug for all devices with checkmarks selected

        Try
            Dim BoolSuccess As Boolean
            Dim CurrBoxItems As Dictionary(Of String, VIPComm.clsBoxMessage) = Nothing

            '----- Init the return -----
            BoolSuccess = True

            '----- See if a command is still running -----
            If m_CommandActive Then
                BoolSuccess = False

            ElseIf (SendType <> DEBUG_SEND_TYPE.SendStop) And (SendType <> DEBUG_SEND_TYPE.SendStopAll) Then
                '----- Bad SendType, nothing to stop -----
                BoolSuccess = True

            Else

                Try
                    m_CommandActive = True
                    ToolStrip1.Enabled = False
                    SetCursors(Cursors.WaitCursor)
                    SetStatusMessage("Debugging is being stopped...", WORK_COLOR)

                    '----- Verify correct setup -----
                    If m_CommInit = False Then
                        BoolSuccess = False
                    ElseIf (GetBoxMessageItems(SendType, CurrBoxItems) = False) Then
                        BoolSuccess = False
                    Else

                        '----- Failure to send messages will occur if item unchecked yet had debugging set -----
                        If (m_UDPComm.SendMessageToDevices(VIPComm.VIP_MSG_TYPES.SetDebugIP, CurrBoxItems) = False) Then
                            BoolSuccess = False
                        End If

                        '----- If there were boxes to stop debug from, pause for 1 second to allow change to take effect -----
                        If (CurrBoxItems IsNot Nothing) AndAlso
                           (CurrBoxItems.Count > 0) Then milliseconds(1000)
                    End If

                    '----- Clear out transmit queue to ensure nothing being logged -----
                    If m_Syslog IsNot Nothing Then
                        ' Buffering is switched off and the queue emptied after the devices are
                        ' told to stop, so messages still queued are discarded rather than logged.
                        m_Syslog.BufferPackets = False
                        m_Syslog.ClearMessageQueue()
                    End If

                Catch ex As Exception
                    BoolSuccess = False
                    ErrorLog.WriteException(ex)

                Finally
                    ' The capture is marked inactive even when sending fails or throws, so the
                    ' toolbar always returns to the stopped state.
                    m_CaptureActive = False
                    SetToolBarStates()
                    SetStatusMessage("", WORK_COLOR)
                    SetCursors(Cursors.Default)
                    ToolStrip1.Enabled = True
                    m_CommandActive = False
                End Try
            End If

            '----- Return success or failure of this process -----
            Return BoolSuccess

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Private Function TimeOffByThreshold(TimeValue As Date, RecDateTime As Date) As Boolean
        'Returns true if the timestamps are off enough to be worth noting

        Try
            Dim BoolRet As Boolean

            ' For example, a device time of 10:00:00 received at 10:00:31 is off by 31 seconds and
            ' is flagged. A gap of exactly 30 seconds is also flagged, in either direction.
            If Math.Abs(DateDiff(DateInterval.Second, TimeValue, RecDateTime)) >= TIME_OFF_SECS Then
                BoolRet = True
            Else
                BoolRet = False
            End If
            Return BoolRet

        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function UpdateLocalIP() As Boolean
        'Updates the local IP variable based on current settings
        'Returns TRUE if successful

        Try
            Dim StrIP As String

            '----- Get the local IP Address -----
            StrIP = GetLocalIPAddress()
            m_LocalIP = StrIP
            StatusIP.Text = "Local IP Address:  " & StrIP
            Return True

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

End Class
