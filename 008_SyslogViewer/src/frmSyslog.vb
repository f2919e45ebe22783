Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

''' <summary>
''' Main window. It receives syslog datagrams on a background thread, shows them, and can append
''' them to a file.
''' </summary>
Friend Class frmSyslog

#Region " Class Variables "

    'Defines how long to wait for a stop flag until aborting a thread
    Private Const STOP_TIMEOUT As Integer = 2000
    'Used to define a IOControl modification that allows us to suppress an aborted connection
    Private Const SIO_UDP_CONNRESET As Int32 = -1744830452
    ''' <summary>
    ''' Standard syslog UDP port.
    ''' </summary>
    Private Const SYSLOG_PORT As Integer = 514

    'Defines how many lines to display in the Syslog Status window before aging items out
    Private Const MAX_NUM_ITEMS As Integer = 1500

    'Registry Constants
    Private Const REG_KEY_LOGPATH As String = "LogPath"
    Private Const REG_KEY_MAIN_LEFT As String = "MainLeft"
    Private Const REG_KEY_MAIN_TOP As String = "MainTop"
    Private Const REG_KEY_MAIN_WIDTH As String = "MainWidth"
    Private Const REG_KEY_MAIN_HEIGHT As String = "MainHeight"
    Private Const REG_KEY_MAIN_STATE As String = "MainWinState"

    'Tracks the location of the Log File
    Private m_LogFile As String = ""
    ''' <summary>
    ''' Guards m_LogFile and the log file between the UI thread and the receive thread.
    ''' </summary>
    Private ReadOnly m_FileLock As Object = New Object

    'Locking variable used to ensure thread-safe access to the text box
    Private ReadOnly m_TextLock As Object = New Object

    'Delegate definition used to update the Status Text Box safely
    Private Delegate Sub AddMsgItemDelegate(ByVal msgStr As String)

    'Form location/size tracker object
    Private m_FormTracker As clsFormTracker

    ''' <summary>
    ''' Set by the UI thread and read by the receive thread to end its loop.
    ''' </summary>
    Private m_StopFlag As Boolean = False
    Private m_Client As UdpClient = Nothing
    Private m_ReceiveThread As Thread = Nothing

#End Region

#Region " Form Events "

    Private Sub frmSyslog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            Me.Text = My.Application.Info.Title

            'Restore the form size from the registry
            SizeFromRegistry()

            'Connect to the Syslog port
            If ConnectToSyslog() = False Then DisplayConnectionError()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub frmSyslog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            ' Stops the receive thread and releases the port before the form goes away.
            DisconnectFromSyslog()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub frmSyslog_FormClosed(sender As Object,
                                     e As FormClosedEventArgs) Handles MyBase.FormClosed

        Try

            ' Settings are saved only if the tracker was initialized at load, so a failed load
            ' does not overwrite the stored values.
            If Not m_FormTracker Is Nothing Then
                If m_FormTracker.Initialized Then

                    Dim AppName As String = My.Application.Info.Title

                    SaveSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_WIDTH, CStr(m_FormTracker.Width))
                    SaveSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_HEIGHT, CStr(m_FormTracker.Height))
                    SaveSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_LEFT, CStr(m_FormTracker.Left))
                    SaveSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_TOP, CStr(m_FormTracker.Top))
                    SaveSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_STATE, CStr(CInt(m_FormTracker.WindowState)))
                    m_FormTracker.HaltTracker()
                End If
            End If

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

#End Region

#Region " Menu Item Handlers "

    Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click

        Try

            'Display the About form
            Dim MyAboutForm As frmAbout = New frmAbout
            MyAboutForm.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes.
            MyAboutForm.Dispose()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuClearScreen_Click(sender As Object, e As EventArgs) Handles mnuClearScreen.Click

        Try

            SyncLock (m_TextLock)
                rtb1.Clear()
            End SyncLock

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuConnect_Click(sender As Object, e As EventArgs) Handles mnuConnect.Click

        Try

            'Connect to the selected Syslog Port
            If ConnectToSyslog() = False Then DisplayConnectionError()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuCopy_Click(sender As Object, e As EventArgs) Handles mnuCopy.Click

        Try

            ' Copies only when something is selected.
            If rtb1.SelectionLength > 0 Then
                rtb1.Copy()
            End If

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuDisconnect_Click(sender As Object, e As EventArgs) Handles mnuDisconnect.Click

        Try

            'Disconnect the Syslog
            DisconnectFromSyslog()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click

        Try

            'Close the Form
            Me.Close()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuLog_Click(sender As Object, e As EventArgs) Handles mnuLog.Click

        Try

            Dim ans As Integer
            Dim MsgStr As String = String.Empty
            Dim NewLogFile As String = String.Empty
            Dim BoxTitle As String = String.Empty
            Dim TempPath As String
            Dim ResetFlag As Boolean
            Dim ShortFile As String

            'Check to see if logging target is being updated
            If Not mnuLog.Checked Then
                'User has requested to add a logging target -- display dialog for user to select appropriate file
                TempPath = GetFilePathFromReg(REG_KEY_LOGPATH, PATH_DOCS)
                If Len(TempPath) > 0 Then SFD1.InitialDirectory = TempPath
                ' The overwrite question is asked separately below, where the user can also choose
                ' to append.
                SFD1.OverwritePrompt = False
                SFD1.Filter = "Log Files (*.log)|*.log"
                SFD1.FilterIndex = 0

                ' Repeats until a usable file is chosen or the dialog is cancelled.
                Do While NewLogFile.Length = 0
                    SFD1.FileName = ""
                    If SFD1.ShowDialog <> DialogResult.OK Then
                        'Cancel selected
                        Exit Do
                    Else
                        If SFD1.FileName = ErrorLog.LogFile.Replace("\"c, Path.DirectorySeparatorChar) Then
                            SFD1.InitialDirectory = ""
                            MsgStr = "The selected file is used by the tool and cannot be overwritten.  " _
                                & "Please select a different file."
                            MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Invalid File")
                        Else
                            'User has selected a file that can be used
                            NewLogFile = SFD1.FileName
                        End If
                    End If
                Loop

                'Confirm with user if selected file should be overwritten vs. new text appended onto the end
                If NewLogFile.Length > 0 Then
                    If File.Exists(NewLogFile) Then
                        MsgStr = "The selected file already exists.  Do you want to append all new logging " _
                                    & "information onto the end of this file?" & vbCrLf & vbCrLf _
                                    & "Note:  Clicking 'No' will overwrite the selected file with new messages."
                        ' Yes appends, No deletes the file first, and Cancel leaves logging off.
                        ans = CInt(MsgBox(MsgStr, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel, "Append To File"))
                        If ans = vbNo Then
                            ResetFlag = True
                        ElseIf ans = vbCancel Then
                            NewLogFile = ""
                        End If
                    End If
                End If
            End If
            MsgStr = String.Empty
            BoxTitle = String.Empty

            'Update the logging configuration and write to the User's Registry area
            SyncLock (m_FileLock)
                If NewLogFile.Length > 0 Then
                    'User has either selected a file to overwrite or to append data onto
                    If ResetFlag = True Then
                        ' On failure, logging is left off rather than appending to the old file.
                        If Not RemoveFile(NewLogFile) Then
                            'Reset failed -- leave logging off
                            NewLogFile = ""
                            MsgStr = "The selected file is locked and cannot be overwritten at this time."
                            BoxTitle = "File Error"
                        End If
                    End If
                End If
                If NewLogFile = "" Then
                    'User's requested reset of logging
                    m_LogFile = ""
                    mnuLog.Checked = False
                    StatusFile.Text = ""
                Else
                    'User's requested enable logging
                    m_LogFile = NewLogFile
                    mnuLog.Checked = True
                    ShortFile = ExtractFileName(NewLogFile)
                    If Len(ShortFile) = 0 Then
                        StatusFile.Text = "Logging To File"
                    Else
                        StatusFile.Text = "Logging To : " & ShortFile
                    End If
                    SaveFilePathToReg(REG_KEY_LOGPATH, NewLogFile)
                End If
            End SyncLock

            'Display any required error message
            If Len(MsgStr) > 0 Then MsgBox(MsgStr, MsgBoxStyle.Exclamation, BoxTitle)

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs) Handles mnuSelectAll.Click

        Try

            SyncLock (m_TextLock)
                rtb1.SelectionStart = 0
                rtb1.SelectionLength = rtb1.Text.Length
            End SyncLock

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

#End Region

#Region " Text Box Handlers "

    Private Sub rtb1_KeyDown(sender As Object,
                             e As KeyEventArgs) Handles rtb1.KeyDown

        Try

            'Validates if a keyboard entry should be processed or blocked from being parsed by the window
            Dim AllowKey As Boolean = True

            If e.KeyCode = Keys.Menu Then
                AllowKey = False
            ElseIf (e.Control = True) And (e.KeyCode = Keys.C) Then
                If rtb1.SelectionLength > 0 Then AllowKey = False
            End If

            ' Every key except Alt (which opens the menu) and Ctrl+C with a selection is
            ' suppressed, so the log text cannot be edited from the keyboard.
            If AllowKey = True Then e.SuppressKeyPress = True

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

#End Region

#Region " Class Functions and Procedures "

    Private Sub AddMsgItem(ByVal msgStr As String)

        Try

            'Check to see if being invoked by the main thread vs. another thread (safer)
            If rtb1.InvokeRequired = True Then
                rtb1.Invoke(New AddMsgItemDelegate(AddressOf AddMsgItem), msgStr)
                Exit Sub
            End If
            SyncLock (m_TextLock)
                ' AppendText ends each message with a line break, so Lines holds one trailing
                ' empty entry. With 1500 messages shown, Lines has 1501 entries, so the oldest
                ' line is removed before the new one is added, and at most 1500 messages stay
                ' visible.
                If rtb1.Lines.GetLength(0) > MAX_NUM_ITEMS Then
                    'Remove the first line from the text box
                    ' Mono keeps the length of the last selection and applies it again when
                    ' SelectionStart is set, so it is cleared first.
                    rtb1.SelectionLength = 0
                    rtb1.SelectionStart = 0
                    ' Up to the start of the second line, so the line break after the first line
                    ' (LF on Windows, CR+LF under Mono) goes along with its text.
                    rtb1.SelectionLength = rtb1.GetFirstCharIndexFromLine(1)
                    rtb1.SelectedText = ""
                End If
                rtb1.AppendText(msgStr & vbCrLf)
                rtb1.ScrollToCaret()
            End SyncLock

        Catch ex As ThreadAbortException
            'Abort occurred due to form closing
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Binds the UDP client and starts the receive thread. Returns True only if both succeed.
    ''' </summary>
    Private Function ConnectToSyslog() As Boolean

        Dim IO_MODIFICATION As Byte() = New Byte(3) {}
        Dim IO_RESULT As Byte() = New Byte(3) {}
        Dim ConnectSuccess As Boolean = False

        Try

            'Reset Stop Status
            m_StopFlag = False

            'Default Cursor to Wait
            Me.Cursor = Cursors.WaitCursor

            'Create a client and update the UDP IOControl function to suppress the connection reset messages
            m_Client = New UdpClient(New IPEndPoint(IPAddress.Any, SYSLOG_PORT))
            Try
                ' If this fails, the error is only logged and the listener still starts.
                m_Client.Client.IOControl(SIO_UDP_CONNRESET, IO_MODIFICATION, IO_RESULT)
            Catch ex As Exception
                ErrorLog.WriteException(ex)
            End Try

            'Create and start the receive thread
            m_ReceiveThread = New Thread(AddressOf ReceivePackets)
            ' A new Thread is a foreground thread, so the process cannot exit until this thread
            ' ends. That is why the form stops it on closing.
            m_ReceiveThread.Start()
            ConnectSuccess = True

            'Successful
            Return ConnectSuccess

        Catch ex As SocketException
            '10048 error occurs if we cannot establish a connection (i.e. already active on port)
            If ex.ErrorCode <> 10048 Then ErrorLog.WriteException(ex)
            Return ConnectSuccess
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return ConnectSuccess
        Finally

            ' This also runs after the Return statements above. On failure, the partly created
            ' client and thread are torn down and the menus are reset to the disconnected state.
            If ConnectSuccess = True Then
                SetConnectedState(True)
            Else
                DisconnectFromSyslog()
            End If

            Me.Cursor = Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Closes the client and stops the receive thread. Returns True when both are cleared.
    ''' </summary>
    Private Function DisconnectFromSyslog() As Boolean

        Dim ThreadSuccess As Boolean

        Try

            ' The flag must be set before the client is closed. Closing makes the blocked Receive
            ' throw, and the receive loop only exits on that exception when the flag is already
            ' set.
            m_StopFlag = True

            'Disconnect the UDP client
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not m_Client Is Nothing Then m_Client.Close()
            Catch ex As Exception
                ErrorLog.WriteException(ex)
            End Try

            'Wait for the Receive Thread to finish.  If it is blocked, then forcibly stop the thread
            Try
                If Not m_ReceiveThread Is Nothing Then
                    If m_ReceiveThread.IsAlive Then
                        ' Waits up to STOP_TIMEOUT (2000 ms). AddMsgItem waits on the UI thread
                        ' through Invoke, so a receive thread caught there while the UI thread is
                        ' joining can only end through Abort. The abort is caught quietly in
                        ' AddMsgItem, ProcessPacket and ReceivePackets.
                        If Not m_ReceiveThread.Join(STOP_TIMEOUT) Then m_ReceiveThread.Abort()
                    End If
                    m_ReceiveThread = Nothing
                End If
            Catch ex As Exception
                ErrorLog.WriteException(ex)
            End Try

            'Destroy the client
            Try
                m_Client = Nothing
            Catch ex As Exception
                ErrorLog.WriteException(ex)
            End Try

            'Validate if both the client and receive thread were stopped
            If m_ReceiveThread Is Nothing And m_Client Is Nothing Then ThreadSuccess = True

            'Successful
            Return ThreadSuccess

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return ThreadSuccess
        Finally

            ' The menus show connected only if stopping failed, meaning the thread or the client
            ' is still set.
            SetConnectedState(Not ThreadSuccess)

            Me.Cursor = Cursors.Default

        End Try

    End Function

    Private Sub DisplayConnectionError()

        Try

            Me.Cursor = Cursors.Default
            MsgBox("Unable to connect to the Syslog port at this time.  Please ensure that another Syslog " _
                   & "viewer on this PC is not currently connected.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                   "Connection Error")

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Cleans up one datagram and shows and logs it. Empty or null packets are ignored, and the
    ''' function still returns True for them.
    ''' </summary>
    Private Function ProcessPacket(ByVal NetPacket As Byte()) As Boolean

        Try

            If Not NetPacket Is Nothing Then
                If NetPacket.GetLength(0) > 0 Then
                    'Parse the packet and convert it to a string
                    Dim MsgStr As String = Encoding.ASCII.GetString(NetPacket)
                    Dim Index As Integer

                    'Some devices are reporting with a null character at the end of messages.  Strip this out
                    Index = InStr(MsgStr, vbNullChar, CompareMethod.Binary)
                    If Index = 1 Then
                        'Entire message is a null string
                        MsgStr = ""
                    ElseIf Index > 1 Then
                        MsgStr = Mid(MsgStr, 1, Index - 1)
                    End If

                    'Strip any linefeed and/or carriage returns out of the text
                    MsgStr = Replace(MsgStr, vbCr, "", 1, -1, vbBinaryCompare)
                    MsgStr = Replace(MsgStr, vbLf, "", 1, -1, vbBinaryCompare)

                    'Display the message, if any
                    If MsgStr.Length > 0 Then
                        AddMsgItem(MsgStr)
                        WriteMsgToLog(MsgStr)
                    End If

                End If
            End If

            'Successful
            Return True

        Catch ex As ThreadAbortException
            'Abort occurred due to the form closing -- do nothing
            Return False
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs on the receive thread until m_StopFlag is set.
    ''' </summary>
    Private Sub ReceivePackets()

        Try

            Dim Packet As Byte()
            Dim RemoteEndpoint As New IPEndPoint(IPAddress.Any, SYSLOG_PORT)

            'Keep trying to read Syslog data from the UDP client
            Do Until m_StopFlag = True
                Packet = Nothing
                Try
                    ' Receive overwrites RemoteEndpoint with the sender's address on every call.
                    Packet = m_Client.Receive(RemoteEndpoint)
                Catch ex As SocketException
                    ' Packet stays Nothing here, so the loop just tries again. A receive error
                    ' during shutdown is not treated as a reset, because the flag is checked
                    ' first.
                    If m_StopFlag = False Then
                        'This is a call in response to a suppressed connection being aborted -- wait a bit
                        Thread.Sleep(1)
                    End If
                End Try

                'Validate if a packet was read and process if required
                If (m_StopFlag = False) And (Not Packet Is Nothing) Then
                    'Packet was read.  Process it
                    ProcessPacket(Packet)
                End If
            Loop

        Catch ex As ThreadAbortException
            'Abort occurred due the GUI closing
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub SetConnectedState(ByVal ConnectedState As Boolean)

        Try

            If ConnectedState Then
                mnuConnect.Enabled = False
                mnuDisconnect.Enabled = True
                StatusConnect.ForeColor = Color.ForestGreen
                StatusConnect.Text = "Connected to Syslog Port"
            Else
                mnuConnect.Enabled = True
                mnuDisconnect.Enabled = False
                StatusConnect.ForeColor = Color.Firebrick
                StatusConnect.Text = "Disconnected from Syslog Port"
            End If

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False if the tracker cannot apply the values or a stored value is not numeric.
    ''' </summary>
    Private Function SizeFromRegistry() As Boolean

        Try

            Dim ConfigState As Boolean = True
            Dim AppName As String = My.Application.Info.Title

            'Create the form tracker object
            m_FormTracker = New clsFormTracker

            'Retrieve the form size from the registry and assign its values to the tracker object
            m_FormTracker.Width = CInt(GetSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_WIDTH, CStr(Me.Width)))
            m_FormTracker.Height = CInt(GetSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_HEIGHT, CStr(Me.Height)))
            ' The default centers the form on the primary working area. For example, a 1920-pixel
            ' width and a 600-pixel form give (1920 - 600) / 2 = 660.
            m_FormTracker.Left = CInt(GetSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_LEFT,
                                        CStr((Screen.PrimaryScreen.WorkingArea.Width - m_FormTracker.Width) / 2)))
            m_FormTracker.Top = CInt(GetSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_TOP,
                                        CStr((Screen.PrimaryScreen.WorkingArea.Height - m_FormTracker.Height) / 2)))
            ' The state is stored as its integer value. The default of 0 is
            ' FormWindowState.Normal.
            m_FormTracker.WindowState = CType(CInt(GetSetting(AppName, REG_KEY_SETTINGS, REG_KEY_MAIN_STATE, CStr(0))), FormWindowState)

            'Reset the form to the last position and state
            If m_FormTracker.InitializeForm(Me) = False Then ConfigState = False

            'Successful
            Return ConfigState

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends one line to the log file. Returns False when logging is off or the write fails.
    ''' </summary>
    Private Function WriteMsgToLog(ByVal msgStr As String) As Boolean

        Dim WriteSuccess As Boolean = False
        Dim LogFile As StreamWriter = Nothing

        Try

            SyncLock (m_FileLock)

                ' Logging needs both the menu check and a non-empty path.
                If mnuLog.Checked = True And Len(m_LogFile) > 0 Then
                    'Open the file in append mode -- avoid locking the file for other users
                    LogFile = New StreamWriter(m_LogFile, True)

                    'Write the message
                    LogFile.WriteLine(msgStr)

                    'Flush any buffered data and close the file
                    LogFile.Flush()
                    LogFile.Close()
                    LogFile = Nothing

                    'Successful
                    WriteSuccess = True
                End If

            End SyncLock

            'Successful
            Return WriteSuccess

        Catch ex As ThreadAbortException
            'Abort occurred due to the form being closed
            Return False
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return WriteSuccess
        Finally

            ' Reached only if WriteLine or Flush threw before the writer was closed.
            If Not LogFile Is Nothing Then
                SyncLock (m_FileLock)

                    Try
                        LogFile.Close()
                        LogFile = Nothing
                    Catch ex As Exception
                        'Error occurs when closing a file that is already closed
                    End Try

                End SyncLock
            End If

        End Try

    End Function

#End Region

End Class
