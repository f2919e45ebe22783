Option Explicit On
Imports System.Net
Imports System.Threading
Imports VoipDataAccess.DataItems

''' <summary>
''' Settings form for one device, keyed by MacNum. MacNum must be set before the form loads, because
''' Load reads the device record and key for that MAC.
''' </summary>
Friend Class frmSyslogHistory


    ''' <summary>
    ''' Delegate BeginInvoke and EndInvoke work only on .NET Framework. Both Perform functions run
    ''' on a thread-pool thread through these delegates.
    ''' </summary>
    Private Delegate Function PerformClearDelegate() As Boolean
    Private Delegate Function PerformSendDelegate(ByVal DestAddr As String) As Boolean

    ''' <summary>
    ''' Used to marshal the completion back to the GUI thread.
    ''' </summary>
    Private Delegate Sub SetNotActiveDelegate()
    Private Delegate Sub UpdateStatusDelegate(ByVal msgStr As String, ByVal msgColor As Color)

    Private m_IPAddr As String = ""
    Private m_DevType As Integer = -1
    Private m_MacNum As String = ""

    Private m_EncryptKey As String = ""

    ''' <summary>
    ''' True while a background clear or send request is running. Every button and the close path
    ''' check it, and only SetNotActive clears it.
    ''' </summary>
    Private m_Active As Boolean = False

    Private Sub frmSyslogHistory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.Resources.BoxGray
            UpdateStatus("", WORK_COLOR)

            InitDeviceSettings()
            InitSpecificAddress()

            ' This starts the form idle with the default cursor, even if the device settings
            ' failed to load.
            SetNotActive()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSyslogHistory_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If m_Active Then
                ' Closing is refused while a request is pending, because its completion callback
                ' still updates this form's status line and cursor.
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Access the MAC address that this form is tied to.
    ''' </summary>
    ''' <value>The MAC address (in xx:xx:xx:xx:xx:xx format) for this form.</value>
    ''' <returns>The MAC address (in xx:xx:xx:xx:xx:xx format) for this form.</returns>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Provide the ability to close the form, if not active.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">Arguments specific to this event.</param>
    ''' <remarks>This method is called if the Close button is clicked.</remarks>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            If m_Active = False Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Provide the ability to start the process of clearing messages.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">Arguments specific to this event.</param>
    ''' <remarks>This method is called if the Clear button is clicked.</remarks>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Dim ar As IAsyncResult = Nothing

        Try
            If m_Active = False Then
                UpdateStatus("", WORK_COLOR)

                ' DefaultButton2 makes No the default, so pressing Enter does not clear the device
                ' history.
                If MsgBox("Clear all saved syslog messages from the device?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Clear History") = MsgBoxResult.Yes Then
                    Try
                        SetActive()

                        UpdateStatus("Clearing syslog history from the device...", WORK_COLOR)

                        Dim delClear As New PerformClearDelegate(AddressOf PerformClear)
                        ' The delegate's BeginInvoke runs PerformClear on a thread-pool thread.
                        ' FinishClear then runs on that same worker thread, not on the GUI thread.
                        ar = delClear.BeginInvoke(AddressOf FinishClear, Nothing)

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)

                    Finally
                        ' ar is still Nothing only if starting the request failed. Resetting the
                        ' state here keeps the form from being stuck active with no callback to
                        ' end it.
                        If ar Is Nothing Then
                            UpdateStatus("Failed to initialize the clear request", FAIL_COLOR)
                            SetNotActive()
                        End If

                    End Try
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initiate the process of sending the syslog history to the requested specific destination address.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">Arguments specific to this event.</param>
    ''' <remarks>This method is called if the Send to Specific Address button is clicked.</remarks>
    Private Sub cmdSendAddr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendAddr.Click
        Dim ValidAddress As Boolean
        Dim DestIP As String = ""

        Try
            If m_Active = False Then
                ValidAddress = False

                UpdateStatus("", WORK_COLOR)

                DestIP = Trim(Me.txtAddr.Text)

                ' The broadcast address skips ValidIPString. It is accepted only when the device
                ' type allows full syslog. Otherwise it falls through to the invalid-address
                ' message.
                If DestIP = System.Net.IPAddress.Broadcast.ToString Then
                    'allow the full syslog when broadcasting
                    If DEVINFO(m_DevType).AllowFullSyslog Then
                        ValidAddress = True
                    End If

                ElseIf ValidMulticast(DestIP) Then
                    'allow the full syslog when using multicast
                    If DEVINFO(m_DevType).AllowFullSyslog Then
                        ValidAddress = True
                    End If

                ElseIf ValidIPString(DestIP) Then
                    ' The value returned by FixIP is written back to the box, so the user sees the
                    ' address that is actually sent.
                    DestIP = FixIP(DestIP)

                    Me.txtAddr.Text = DestIP

                    ValidAddress = True

                End If

                ' If all of the settings checkout...

                If ValidAddress Then
                    'Initiate the the sending request
                    LaunchSendRequest(DestIP)

                Else
                    MsgBox("A valid IP address is required for the history.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Invalid Address")
                    Me.txtAddr.Focus()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initiate the process of sending the syslog history to a programmed destination address.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">Arguments specific to this event.</param>
    ''' <remarks>This method is called if the Send to Programmed Address button is clicked.</remarks>
    Private Sub cmdSendProg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendProg.Click
        Try
            If m_Active = False Then
                LaunchSendRequest("0.0.0.0")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Provide the ability to load the syslog viewer for the background database.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">Arguments specific to this event.</param>
    ''' <remarks>This method is called if the Launch Viewer button is clicked.</remarks>
    Private Sub cmdViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewer.Click
        Try
            If m_Active = False Then
                LaunchSyslogViewer()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddr.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(KeyAscii)
            ' The key is swallowed when KeyAscii comes back as zero. The Catch also swallows the
            ' key if the filter throws.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Process the result of the background thread that is clearing the messages.
    ''' </summary>
    ''' <param name="ar">The AsyncResult class for the background thread.</param>
    Private Sub FinishClear(ByVal ar As IAsyncResult)
        Dim Success As Boolean

        Try
            ' Casting to AsyncResult recovers the delegate so EndInvoke can be called. EndInvoke
            ' rethrows any exception raised inside PerformClear.
            Success = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, PerformClearDelegate).EndInvoke(ar)

            If Success Then
                UpdateStatus("Syslog history has been cleared", GOOD_COLOR)
            Else
                UpdateStatus("Syslog history could not be cleared", FAIL_COLOR)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' This runs on the worker thread. SetNotActive marshals itself to the GUI thread.
            SetNotActive()
        End Try
    End Sub

    ''' <summary>
    ''' Process the result of the background thread that is sending the messages to the destination.
    ''' </summary>
    ''' <param name="ar">The AsyncResult class for the background thread.</param>
    Private Sub FinishSend(ByVal ar As IAsyncResult)
        Dim Success As Boolean

        Try
            ' EndInvoke rethrows any exception from PerformSend. The Finally still resets the
            ' active state.
            Success = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, PerformSendDelegate).EndInvoke(ar)

            If Success Then
                UpdateStatus("Syslog history has been requested", GOOD_COLOR)
            Else
                UpdateStatus("Syslog history could not be requested", FAIL_COLOR)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            SetNotActive()
        End Try
    End Sub

    ''' <summary>
    ''' Retrieve the current IP address and device type of the base station.
    ''' </summary>
    ''' <returns>True, if the information is successfully retrieved.  False if there is a problem.</returns>
    Private Function InitDeviceSettings() As Boolean
        Dim Success As Boolean = False
        Dim bxInfo As dbBox = Nothing

        Try
            ' If the lookup fails, the send and clear controls are disabled and m_DevType stays
            ' -1. Viewer and Close stay usable.
            If dbAccess.Boxes_GetItem(bxInfo, m_MacNum) Then
                m_IPAddr = bxInfo.IPAddr
                m_DevType = bxInfo.DevType

                ' The key is read once, at load. Both the comm object and each request use this
                ' value.
                m_EncryptKey = dbAccess.EncryptComms_GetActiveKey(m_MacNum)

                Success = True
            Else
                Me.gbControls.Enabled = False
                UpdateStatus("Failed to initialize settings for communications", FAIL_COLOR)
            End If


            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Attempt to provide the current computer's local IP address as the default destination to allow some quick, LAN-based testing.
    ''' </summary>
    ''' <returns>True, if the computer's local IP address is not 0.0.0.0.  False, otherwise.</returns>
    Private Function InitSpecificAddress() As Boolean
        Dim Success As Boolean = False
        Dim localAddr As IPAddress = Nothing

        Try
            'Prep the user entry textbox.
            Me.txtAddr.MaxLength = 15

            'Setup the specific address...
            localAddr = clsNetInterface.GetLocalIPAddress()

            If localAddr Is Nothing Then
                Me.txtAddr.Text = ""
            ElseIf localAddr.ToString = IPAddress.Any.ToString Then
                Me.txtAddr.Text = ""
            Else
                Me.txtAddr.Text = localAddr.ToString
                Success = True
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    Private Function LaunchSendRequest(ByVal DestAddr As String) As Boolean
        Dim Success As Boolean = False

        Try
            ' An empty destination starts nothing. It returns False, and the Finally reports the
            ' failure.
            If DestAddr.Length > 0 Then
                SetActive()

                UpdateStatus("Requesting syslog history from the device...", WORK_COLOR)

                Dim delSend As New PerformSendDelegate(AddressOf PerformSend)
                ' Completion is handled in FinishSend, so ar is not kept.
                Dim ar As IAsyncResult = delSend.BeginInvoke(DestAddr, AddressOf FinishSend, Nothing)

                Success = True

            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success

        Finally
            ' The Finally also runs after the Return above. Any failure before the request starts
            ' shows a message and clears the active state.
            If Success = False Then
                UpdateStatus("Failed to initialize the history request", FAIL_COLOR)
                SetNotActive()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Execute an instance of the clsUDPComm wrapper to communicate to the device wanting the active syslog history to be cleared.
    ''' </summary>
    ''' <returns>True, if the request is successful.  False, if not.</returns>
    ''' <remarks>Run this function in a background thread to avoid dead-locks that can happen with BeginInvoke issues.</remarks>
    Private Function PerformClear() As Boolean
        Try
            Using comm As New VoipComm.clsUDPComm(m_EncryptKey)

                ' Return inside Using disposes comm after the call. If an exception is caught, the
                ' function falls through and returns False.
                Return comm.SendSyslogClear(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey)
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Execute an instance of the clsUDPComm wrapper to communicate to the device wanting the active syslog history to be received by the requested destination.
    ''' </summary>
    ''' <param name="DestAddr">The string for the IP address that will be given ownership of tracking the active history.</param>
    ''' <returns>True, if the request is successful.  False, if not.</returns>
    ''' <remarks>Run this function in a background thread to avoid dead-locks that can happen with BeginInvoke issues.</remarks>
    Private Function PerformSend(ByVal DestAddr As String) As Boolean
        Try
            Using comm As New VoipComm.clsUDPComm(m_EncryptKey)

                ' Same as PerformClear: comm is disposed on return, and a caught exception yields
                ' False.
                Return comm.SendSyslogHistory(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey, DestAddr)
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Sub SetActive()
        Try
            m_Active = True

            ' This sets the state directly, without marshalling. In this form it is only called
            ' from click handlers on the GUI thread.
            Me.Cursor = Cursors.WaitCursor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reset the state of the form items to readily accept menu commands.
    ''' </summary>
    ''' <remarks>This method is designed to always run on the GUI thread.</remarks>
    Private Sub SetNotActive()
        Try
            If Me.InvokeRequired Then
                ' Invoke is synchronous, so the worker thread waits until the state is reset on
                ' the GUI thread.
                Me.Invoke(New SetNotActiveDelegate(AddressOf SetNotActive))
            Else
                m_Active = False

                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Change the message in the StatusStrip1.
    ''' </summary>
    ''' <remarks>This method will invoke itself if it is not executing on the same thread as StatusStrip1.</remarks>
    Private Sub UpdateStatus(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            If StatusStrip1.InvokeRequired Then
                ' BeginInvoke does not block the worker. A status posted before SetNotActive's
                ' Invoke is queued ahead of it.
                StatusStrip1.BeginInvoke(New UpdateStatusDelegate(AddressOf UpdateStatus), New Object() {msgStr, msgColor})
            Else
                StatusLabelMsg.ForeColor = msgColor
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
