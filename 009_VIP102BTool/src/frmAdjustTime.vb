' Shows a device's clock and lets the user set it from the date and time pickers or from the PC
' clock, or ask the device to synch with NTP, all over UDP through clsUDPComm. On load,
' StartTimeAdjustments reads the device's type, IP and key from the database, subscribes to
' date-time responses, sends a first get request, and starts a one-second local tick and a polling
' timer. A command click builds a ClockCommandData under m_CommandLock and runs
' ExecuteClockCommand on a pool thread, which sends the command and waits on the command's event.
' HandleDateTimeResponse matches the reply's CallID and sets that event, then ClockCommandComplete
' reports the result and SetEnvironmentNormal releases the command. While m_Active is True,
' closing and new commands are refused; for sample devices the clock shows PC time and no commands
' are sent.
Imports System.ComponentModel
Imports System.Threading
Imports VIP102BTool.VoipComm
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmAdjustTime
    Inherits System.Windows.Forms.Form

#Region "Classes"
    ''' <summary>
    ''' Holds the one outstanding command: its type, the CallID used to match the reply, the
    ''' date-time to send, and the event the worker waits on until HandleDateTimeResponse stores the
    ''' first matching response. Click handlers create it, and SetEnvironmentNormal disposes it.
    ''' </summary>
    Private Class ClockCommandData
        Implements IDisposable
        ''' <summary>
        ''' Set before releasing the event, so repeat Dispose calls do nothing.
        ''' </summary>
        Private m_Disposed As Boolean = False
        Public Property CommandType As CommandTypes = CommandTypes.None
        Public Property CallID As String = String.Empty
        Public Property DateTimeParam As Date
        Public Property ResponseSignal As ManualResetEvent
        Public Property ResponseArgs As DateTimeResponseArgs
        '
        Public Sub New(CmdType As CommandTypes)
            CommandType = CmdType
            ' The event starts unsignalled, so WaitOne in ExecuteClockCommand blocks until a
            ' matching response sets it or the timeout passes.
            ResponseSignal = New ManualResetEvent(False)
        End Sub
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            Try
                If Not m_Disposed Then
                    m_Disposed = True
                    If disposing Then
                        If ResponseSignal IsNot Nothing Then
                            ResponseSignal.Dispose()
                            ResponseSignal = Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
        End Sub
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Try
                Dispose(True)
                GC.SuppressFinalize(Me)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
        End Sub
    End Class
    Private Enum CommandTypes
        None
        SetDateTime
        SynchNTP
    End Enum
#End Region
#Region "Constants"
    ''' <summary>
    ''' Seconds after a command completes before the next device response clears its result message.
    ''' </summary>
    Private Const CLEAR_STATUS_SECS As Integer = 15
    ''' <summary>
    ''' Milliseconds per local tick; each tick moves the shown clock ahead one second between device
    ''' responses.
    ''' </summary>
    Private Const CLOCK_INTERVAL As Integer = 1000
    ''' <summary>
    ''' Polling interval in milliseconds until the device first answers with a date-time; after that
    ''' NORM_REFRESH_TIME is used.
    ''' </summary>
    Private Const INIT_REFRESH_TIME As Integer = 3000
    Private Const NORM_REFRESH_TIME As Integer = 10000
    ''' <summary>
    ''' Milliseconds ExecuteClockCommand waits for a reply to a set command; NTP synch gets the
    ''' longer SYNCH_NTP_TIMEOUT.
    ''' </summary>
    Private Const UPDATE_TIMEOUT As Integer = 5000
    Private Const SYNCH_NTP_TIMEOUT As Integer = 15000
#End Region
#Region "Fields"
    '
    ' State
    Private m_Active As Boolean
    ''' <summary>
    ''' True while adjustments are stopped; the tick, response and refresh handlers do nothing while
    ''' it is set.
    ''' </summary>
    Private m_Stopped As Boolean
    Private m_MacNum As String
    Private m_DevType As Integer
    Private m_IPAddr As String
    Private m_EncryptKey As String
    Private m_Show24 As Boolean
    '
    ' Clock
    Private m_ClockTime As Date
    ''' <summary>
    ''' Becomes True on the first response carrying a date-time, which slows polling to the normal
    ''' rate.
    ''' </summary>
    Private m_AnyResponse As Boolean
    ''' <summary>
    ''' True during Load, so setting chk24Hour from the registry does not write the value back.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    '
    ' GUI scaler
    Private m_Scaler As New GuiScaler()
    '
    ' UDP Command
    Private m_CommandLock As New Object
    ''' <summary>
    ''' Read and written from the UI, worker and response threads, always under m_CommandLock;
    ''' Nothing when no command is pending.
    ''' </summary>
    Private m_CommandData As ClockCommandData
    ''' <summary>
    ''' UTC time the last command completed; reset to Nothing once its result message has been
    ''' cleared.
    ''' </summary>
    Private m_CommandStamp As Date
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a pool thread, not the UI thread.
    ''' </summary>
    Private m_RefreshTimer As Timers.Timer
    Private m_UDPComm As clsUDPComm = Nothing
#End Region
#Region "Delegates"
    ''' <summary>
    ''' Runs ExecuteClockCommand through BeginInvoke; EndInvoke in ClockCommandComplete returns its
    ''' success flag.
    ''' </summary>
    Private Delegate Function ExecuteClockCommandDelegate() As Boolean
    Private Delegate Sub SetStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    Private Delegate Sub UpdateClockDelegate(ByVal ClockTime As Date)
#End Region
#Region "Form"
    ''' <summary>
    ''' Runs during WinForms autoscaling; after the scaler takes the new factor, the refresh button
    ''' image is chosen to suit it.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub frmAdjustTime_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Cleared in Finally, so clicks work again even if load throws.
            m_IgnoreClicks = True
            m_AnyResponse = False
            Icon = My.Resources.BoxGray
            TimerClock.Interval = CLOCK_INTERVAL
            InitializeTimeFormats()
            ' Starts with no command and m_Active False.
            SetEnvironmentNormal()
            SetStatusMsg(String.Empty, WORK_COLOR)
            ' On failure StartTimeAdjustments has already stopped everything; disabling the
            ' controls keeps the user from sending commands.
            If Not StartTimeAdjustments() Then
                GroupBox1.Enabled = False
                chk24Hour.Enabled = False
                SetStatusMsg("Time adjustments could not be initialized", FAIL_COLOR)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub
    '
    Private Sub frmAdjustTime_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' Closing is refused while a command runs, so the worker and the UDP object are not
            ' torn down mid-command; otherwise the timers stop and the UDP object is disposed.
            If m_Active Then
                e.Cancel = True
            Else
                StopTimeAdjustments()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property
#End Region
#Region "Handlers"
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Try
            If Not m_Active Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        Try
            ' Copies the last shown device clock into the pickers; an unset clock leaves them
            ' unchanged.
            Dim ClockTime As Date = m_ClockTime
            If ValidDateTime(ClockTime) Then
                dtpDate.Value = ClockTime
                dtpTime.Value = ClockTime
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdSynchNTP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSynchNTP.Click
        Dim ar As IAsyncResult = Nothing
        Try
            ' Needs no command running and a non-sample device. If m_UDPComm is Nothing,
            ' ComputeCallID throws, ar stays Nothing and the Finally reports failure.
            If Not m_Active AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                Try
                    ' m_Active is set first, so a second click or Close is refused while this
                    ' command is built and run.
                    SetEnvironmentActive()
                    SetStatusMsg("Performing NTP Synch...", WORK_COLOR)
                    ' Built under the lock because HandleDateTimeResponse reads m_CommandData on
                    ' another thread to compare CallIDs.
                    SyncLock m_CommandLock
                        m_CommandData = New ClockCommandData(CommandTypes.SynchNTP)
                        m_CommandData.CallID = m_UDPComm.ComputeCallID()
                    End SyncLock
                    ' Runs the send and the wait of up to 15 seconds on a pool thread so the UI
                    ' stays responsive; ClockCommandComplete is the callback.
                    ar = New ExecuteClockCommandDelegate(AddressOf ExecuteClockCommand).BeginInvoke(AddressOf ClockCommandComplete, Nothing)
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    ' ar is still Nothing only if something threw before or inside BeginInvoke;
                    ' the callback will never run, so state is reset here.
                    If ar Is Nothing Then
                        SetStatusMsg("NTP Synch could not be started", FAIL_COLOR)
                        SetEnvironmentNormal()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdSynchPC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSynchPC.Click
        Dim DateTimeNow As Date
        Dim ar As IAsyncResult = Nothing
        Try
            If Not m_Active AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                Try
                    SetEnvironmentActive()
                    SetStatusMsg("Performing update...", WORK_COLOR)
                    SyncLock m_CommandLock
                        m_CommandData = New ClockCommandData(CommandTypes.SetDateTime)
                        m_CommandData.CallID = m_UDPComm.ComputeCallID()
                        ' One timestamp serves both the command and the pickers, so they show the
                        ' same value.
                        DateTimeNow = Date.Now
                        m_CommandData.DateTimeParam = DateTimeNow
                    End SyncLock
                    ar = New ExecuteClockCommandDelegate(AddressOf ExecuteClockCommand).BeginInvoke(AddressOf ClockCommandComplete, Nothing)
                    dtpDate.Value = DateTimeNow
                    dtpTime.Value = DateTimeNow
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    If ar Is Nothing Then
                        SetStatusMsg("Update could not be started", FAIL_COLOR)
                        SetEnvironmentNormal()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        Dim DateNow As Date, TimeNow As Date, DateTimeNow As Date
        Dim ar As IAsyncResult = Nothing
        Try
            If Not m_Active AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                Try
                    SetEnvironmentActive()
                    SetStatusMsg("Performing update...", WORK_COLOR)
                    DateNow = dtpDate.Value
                    TimeNow = dtpTime.Value
                    ' Takes the day from dtpDate and the time from dtpTime and drops milliseconds;
                    ' a date picker day with a time picker reading 14:30:15 gives that day at
                    ' 14:30:15.000.
                    DateTimeNow = New Date(DateNow.Year, DateNow.Month, _
                                           DateNow.Day, TimeNow.Hour, TimeNow.Minute, _
                                           TimeNow.Second)
                    SyncLock m_CommandLock
                        m_CommandData = New ClockCommandData(CommandTypes.SetDateTime)
                        m_CommandData.CallID = m_UDPComm.ComputeCallID()
                        m_CommandData.DateTimeParam = DateTimeNow
                    End SyncLock
                    ar = New ExecuteClockCommandDelegate(AddressOf ExecuteClockCommand).BeginInvoke(AddressOf ClockCommandComplete, Nothing)
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    If ar Is Nothing Then
                        SetStatusMsg("Update could not be started", FAIL_COLOR)
                        SetEnvironmentNormal()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub chk24Hour_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk24Hour.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                ' The picker format changes now; lblClock picks up the new format on its next
                ' update.
                m_Show24 = chk24Hour.Checked
                SetTimeFormats()
                SaveBoolToReg(REG_KEY_TIME_ADJUST_24, m_Show24)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub TimerClock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerClock.Tick
        Try
            ' Each tick adds one second to the stored clock, and UpdateClockDisplay stores the
            ' result, so the display keeps running between device responses, which reset it to the
            ' device's value.
            If Not m_Stopped AndAlso ValidDateTime(m_ClockTime) Then
                Dim newTime As Date = DateAdd(DateInterval.Second, 1, m_ClockTime)
                UpdateClockDisplay(newTime)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region
#Region "Clock Command"
    ''' <summary>
    ''' Runs on the worker thread after ExecuteClockCommand returns; the AsyncResult cast recovers
    ''' the delegate so EndInvoke can return the command's result.
    ''' </summary>
    Private Sub ClockCommandComplete(ar As IAsyncResult)
        Dim StatusMsg As String = String.Empty
        Dim StatusColor As Color = WORK_COLOR
        Try
            If DirectCast(DirectCast(ar, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                          ExecuteClockCommandDelegate).EndInvoke(ar) Then
                StatusMsg = "Date and time have been updated"
                StatusColor = GOOD_COLOR
            Else
                StatusMsg = "Date and time could not be updated"
                StatusColor = FAIL_COLOR
            End If
            ' Records completion so TryClearOldStatus can blank the message after
            ' CLEAR_STATUS_SECS.
            SyncLock m_CommandLock
                m_CommandStamp = Date.UtcNow
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Always shows a message and releases the command, clearing m_Active even if EndInvoke
            ' throws; in that case the message is blank.
            SetStatusMsg(StatusMsg, StatusColor)
            SetEnvironmentNormal()
        End Try
    End Sub
    '
    Private Function ExecuteClockCommand() As Boolean
        Dim CmdSent As Boolean
        Dim Success As Boolean
        Try
            Dim TimeoutMS As Integer
            Dim CallID As String
            Dim CmdType As CommandTypes
            Dim CmdParam As Date
            Dim Signal As ManualResetEvent
            SyncLock m_CommandLock
                TimeoutMS = UPDATE_TIMEOUT
                CallID = m_CommandData.CallID
                CmdType = m_CommandData.CommandType
                CmdParam = m_CommandData.DateTimeParam
                Signal = m_CommandData.ResponseSignal
            End SyncLock
            Select Case CmdType
                Case CommandTypes.SetDateTime
                    TimeoutMS = UPDATE_TIMEOUT
                    CmdSent = m_UDPComm.SendSetDateTime(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey, CallID, CmdParam)
                Case CommandTypes.SynchNTP
                    TimeoutMS = SYNCH_NTP_TIMEOUT
                    CmdSent = m_UDPComm.SendNtpSynch(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey, CallID)
            End Select
            If CmdSent Then
                ' WaitOne returns False on timeout, leaving Success False.
                If Signal.WaitOne(TimeoutMS) Then
                    SyncLock m_CommandLock
                        If m_CommandData.ResponseArgs IsNot Nothing Then
                            If m_CommandData.ResponseArgs.ErrorFlag = eResponseErrors.NO_ERROR Then
                                Success = True
                            End If
                        End If
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Success
    End Function
#End Region
#Region "Handlers"
    ''' <summary>
    ''' Accepts only responses for this form's MacNum. Any response with a date-time updates the
    ''' clock; then a reply whose CallID matches the pending command completes it.
    ''' </summary>
    Private Sub HandleDateTimeResponse(ByVal sender As Object, ByVal e As DateTimeResponseArgs)
        Try
            If Not m_Stopped And (e.MacNum = m_MacNum) Then
                If e.HasDateTime Then
                    UpdateClockDisplay(e.CurrDateTime)
                    ' The first response with a date-time switches polling from INIT_REFRESH_TIME
                    ' to NORM_REFRESH_TIME; errors here are ignored.
                    If Not m_AnyResponse Then
                        m_AnyResponse = True
                        Try
                            If Not m_RefreshTimer Is Nothing Then
                                m_RefreshTimer.Interval = NORM_REFRESH_TIME
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
                SyncLock m_CommandLock
                    ' Old result messages are cleared only from here, so clearing waits for a
                    ' device response after the delay. SyncLock can be re-entered by the same
                    ' thread, so the nested lock inside is allowed.
                    TryClearOldStatus()
                    If m_CommandData IsNot Nothing AndAlso m_CommandData.CallID = e.CallID Then
                        ' Only the first matching response is stored, so later duplicates cannot
                        ' overwrite it and the event is set once.
                        If m_CommandData.ResponseArgs Is Nothing Then
                            m_CommandData.ResponseArgs = e
                            m_CommandData.ResponseSignal.Set()
                        End If
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub HandleRefreshTimerEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            If Not m_Stopped AndAlso (m_UDPComm IsNot Nothing) Then
                m_UDPComm.SendGetDateTime(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region
#Region "Helpers"
    ''' <summary>
    ''' Reads the 24-hour preference with its registry default; Load calls it while m_IgnoreClicks
    ''' is True, so setting Checked does not save it again.
    ''' </summary>
    Private Function InitializeTimeFormats() As Boolean
        Dim Success As Boolean
        Try
            m_Show24 = GetBoolFromReg(REG_KEY_TIME_ADJUST_24, REG_DEF_TIME_ADJUST_24)
            chk24Hour.Checked = m_Show24
            SetTimeFormats()
            Success = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Success = False
        End Try
        Return Success
    End Function
    '
    Private Sub SetEnvironmentActive()
        Try
            ' Only the flag changes; controls stay enabled and the handlers check m_Active
            ' instead.
            m_Active = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetEnvironmentNormal()
        Try
            SyncLock m_CommandLock
                If m_CommandData IsNot Nothing Then
                    m_CommandData.Dispose()
                    m_CommandData = Nothing
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_Active = False
        End Try
    End Sub
    '
    Private Sub SetStatusMsg(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            ' From a worker or timer thread, the update is posted to the UI thread without
            ' waiting. A blank or whitespace message shows as one space.
            If StatusStrip1.InvokeRequired Then
                StatusStrip1.BeginInvoke(New SetStatusMsgDelegate(AddressOf SetStatusMsg), _
                                         New Object() {msgStr, msgColor})
            Else
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
                StatusLabelMsg.ForeColor = msgColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetTimeFormats()
        Try
            ' Affects only the time picker; "tt" adds the AM/PM designator in 12-hour mode.
            If m_Show24 Then
                dtpTime.CustomFormat = "HH:mm:ss"
            Else
                dtpTime.CustomFormat = "hh:mm:ss tt"
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetupButtonImages()
        Try
            ' UseLargeImages reflects the factor just passed to AdjustCurrentFactor.
            If m_Scaler.UseLargeImages Then
                cmdRefresh.Image = My.Resources.VertRefreshLarge
            Else
                cmdRefresh.Image = My.Resources.VertRefreshSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub StartRefreshTimer()
        Try
            ' Created only once; AutoReset makes it fire repeatedly until StopRefreshTimer
            ' disposes it.
            If m_RefreshTimer Is Nothing Then
                m_RefreshTimer = New Timers.Timer
                m_RefreshTimer.Interval = INIT_REFRESH_TIME
                m_RefreshTimer.AutoReset = True
                AddHandler m_RefreshTimer.Elapsed, AddressOf HandleRefreshTimerEvent
                m_RefreshTimer.Start()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub StopRefreshTimer()
        Try
            ' Disables, unhooks and disposes the timer; HandleRefreshTimerEvent also checks
            ' m_Stopped and m_UDPComm before sending.
            If m_RefreshTimer IsNot Nothing Then
                m_RefreshTimer.Enabled = False
                RemoveHandler m_RefreshTimer.Elapsed, AddressOf HandleRefreshTimerEvent
                m_RefreshTimer.Dispose()
                m_RefreshTimer = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function StartTimeAdjustments() As Boolean
        ' Loads device type, IP and key by MacNum. A sample device only shows PC time and ticks
        ' locally. A real device needs a non-blank IP and a clsUDPComm whose StartDateTimeCommands
        ' succeeds with CmdActive False; if the database lookup fails, m_IPAddr stays empty and
        ' start fails. Every failed path runs StopTimeAdjustments in Finally.
        Dim Success As Boolean
        Dim CmdActive As Boolean
        Dim Bx As dbBox = Nothing
        Try
            m_Stopped = False
            If dbAccess.Boxes_GetItem(Bx, m_MacNum) Then
                m_DevType = Bx.DevType
                m_IPAddr = Bx.IPAddr
                m_EncryptKey = dbAccess.EncryptComms_GetActiveKey(m_MacNum)
            End If
            If DeviceInfo.IsSampleDevice(m_MacNum) Then
                UpdateClockDisplay(Date.Now)
                TimerClock.Enabled = True
                Success = True
            ElseIf Not String.IsNullOrWhiteSpace(m_IPAddr) Then
                If m_UDPComm Is Nothing Then m_UDPComm = New clsUDPComm(m_EncryptKey)
                ' CmdActive is an output; when it comes back True, Success stays False and
                ' adjustments are stopped.
                If m_UDPComm.StartDateTimeCommands(CmdActive) Then
                    If Not CmdActive Then
                        ' The handler is attached before the first get, so its reply is not
                        ' missed.
                        AddHandler m_UDPComm.GotDateTimeResponse, AddressOf HandleDateTimeResponse
                        m_UDPComm.SendGetDateTime(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey)
                        TimerClock.Enabled = True
                        StartRefreshTimer()
                        Success = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            If Not Success Then
                StopTimeAdjustments()
            End If
        End Try
        Return Success
    End Function
    '
    Private Sub StopTimeAdjustments()
        ' m_Stopped is set first so handlers on other threads ignore events during teardown; two
        ' Try blocks let the UDP object be disposed even if stopping the timers fails.
        Try
            m_Stopped = True
            StopRefreshTimer()
            TimerClock.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Try
            If m_UDPComm IsNot Nothing Then
                RemoveHandler m_UDPComm.GotDateTimeResponse, AddressOf HandleDateTimeResponse
                m_UDPComm.Dispose()
                m_UDPComm = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub TryClearOldStatus()
        ' Clears the result message once more than CLEAR_STATUS_SECS have passed since
        ' m_CommandStamp and no command is pending. Finished at 12:00:00 UTC, with a response at
        ' 12:00:16: 16 > 15, so it clears, and resetting the stamp to Nothing keeps it from
        ' clearing again.
        Try
            SyncLock m_CommandLock
                If ValidDateTime(m_CommandStamp) AndAlso _
                    Math.Abs(DateDiff(DateInterval.Second, m_CommandStamp, Date.UtcNow)) > CLEAR_STATUS_SECS _
                    AndAlso (Not m_Active) And (m_CommandData Is Nothing) Then
                    m_CommandStamp = Nothing
                    SetStatusMsg(String.Empty, WORK_COLOR)
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub UpdateClockDisplay(ByVal ClockTime As Date)
        ' Re-posts itself to the UI thread, so m_ClockTime is only stored there. Escaped slashes
        ' and colons print as literals, not as culture separators.
        Try
            If ValidDateTime(ClockTime) Then
                If lblClock.InvokeRequired Then
                    lblClock.BeginInvoke(New UpdateClockDelegate(AddressOf UpdateClockDisplay), ClockTime)
                Else
                    m_ClockTime = ClockTime
                    If m_Show24 Then
                        lblClock.Text = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", ClockTime)
                    Else
                        lblClock.Text = String.Format("{0:MM\/dd\/yyyy hh\:mm\:ss tt}", ClockTime)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function ValidDateTime(ByVal DateTimeValue As Date) As Boolean
        ' A Date equal to Nothing, which is DateTime.MinValue, counts as unset.
        Return If(DateTimeValue <> Nothing, True, False)
    End Function
#End Region
End Class
