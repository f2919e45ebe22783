' Validates the time settings on the form before they are used: the NTP server addresses, the
' daily synchronization options, and either a POSIX time zone string or the DST start and stop
' selections. VerifyData runs these checks in order, and each later group runs only when no
' earlier group recorded an error. As it goes, it writes normalized IP addresses and trimmed text
' back into their controls. Any error is shown in one message box, and focus then moves to the
' offending control when one is known.
Imports VoipSearch
Imports VoipDeviceInfo
Imports Nortavio.Common
Imports Nortavio.LogWriters

Partial Friend Class frmTime
    Inherits System.Windows.Forms.Form

#Region "Class Defined Structures and Enums"
    ''' <summary>
    ''' Numbered from 1 so that each member's value equals its calendar month number, e.g. March = 3
    ''' and December = 12.
    ''' </summary>
    Private Enum MonthsOfYear As Integer
        January = 1
        February
        March
        April
        May
        June
        July
        August
        September
        October
        November
        December
    End Enum

    ''' <summary>
    ''' Describes one clock format option: the format, the styles it applies to (all styles unless
    ''' set), a display text, and a supported flag that starts as False.
    ''' </summary>
    Private Class ClockFormatInfo
        Public Property ClockFormat As DeviceEnums.ClockFormats
        Public Property ClockStyle As DeviceEnums.ClockStyles = DeviceEnums.ClockStyles.All
        Public Property Description As String = ""
        Public Property IsSupported As Boolean = False

        Sub New(ByVal FormatVal As DeviceEnums.ClockFormats)
            Me.ClockFormat = FormatVal
        End Sub
    End Class
#End Region

#Region "Class Level Variables"
#End Region

    ''' <summary>
    ''' Returns True only when no check failed. MsgShown is reset to False on entry and set to True
    ''' when this method displays its error box, which tells the caller a message was already shown.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim ErrMsg As String
        Dim Status As Boolean
        Dim CtlFocus As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            Status = False
            MsgShown = False
            ErrMsg = ""
            dgServers.ClearSelection()

            If ErrMsg = "" And Not MsgShown Then
                ' Server and synchronization checks are skipped when m_ICTime is set. ServerList
                ' collects only the addresses that passed validation.
                If Not m_ICTime Then
                    Dim ServerList As New List(Of String)

                    If Not m_HasMultiNtp Then
                        Dim ValidIP As Boolean = False
                        Dim Addr As String = Trim(txtTimeServer.Text)

                        ' A blank entry is allowed and adds nothing to ServerList. It fails only
                        ' later, if daily synchronization requires a server.
                        If Not String.IsNullOrWhiteSpace(Addr) Then
                            Dim NetAddrType As modUtility.IPHOST_TYPE
                            ' An IP address is accepted and replaced by the form FixIP returns,
                            ' which is written back to the text box. A host name is accepted only
                            ' when ServerIPOnly is False.
                            If modUtility.ValidNetAddress(Addr, m_AddrStyle, NetAddrType) Then
                                If NetAddrType = modUtility.IPHOST_TYPE.IPAddr Then
                                    ValidIP = True
                                    Addr = modUtility.FixIP(Addr)
                                ElseIf NetAddrType = modUtility.IPHOST_TYPE.HostName And Not ServerIPOnly Then
                                    ValidIP = True
                                End If
                            End If
                            If ValidIP Then
                                ServerList.Add(Addr)
                                txtTimeServer.Text = Addr
                            Else
                                If ServerIPOnly Then
                                    ErrMsg = "The NTP Time Server must be a valid IP Address or left blank."
                                Else
                                    ErrMsg = "The NTP Time Server must be a valid IP Address or Host Name or left blank."
                                End If
                                CtlFocus = txtTimeServer
                            End If
                        End If
                    Else
                        ' Every grid row is checked, and the loop does not stop at an invalid row.
                        ' Later valid rows are still added to ServerList, and ErrMsg keeps the
                        ' message set by the last invalid row. No focus control is set for grid
                        ' errors.
                        For Each xrow As DataGridViewRow In dgServers.Rows
                            Dim ValidIP As Boolean = False
                            Dim OrigAddr As String = CStr(xrow.Cells(Me.colServer.Index).Value)
                            Dim Addr As String = Trim(OrigAddr)

                            If Not String.IsNullOrWhiteSpace(Addr) Then
                                Dim NetAddrType As modUtility.IPHOST_TYPE
                                If modUtility.ValidNetAddress(Addr, m_AddrStyle, NetAddrType) Then
                                    If NetAddrType = modUtility.IPHOST_TYPE.IPAddr Then
                                        ValidIP = True
                                        Addr = modUtility.FixIP(Addr)
                                    ElseIf NetAddrType = modUtility.IPHOST_TYPE.HostName And Not ServerIPOnly Then
                                        ValidIP = True
                                    End If
                                End If
                                If ValidIP Then
                                    ServerList.Add(Addr)
                                    If StrComp(OrigAddr, Addr, CompareMethod.Binary) <> 0 Then
                                        xrow.Cells(Me.colServer.Index).Value = Addr
                                    End If
                                Else
                                    If ServerIPOnly Then
                                        ErrMsg = "NTP Time Servers must be a valid IP Address or left blank."
                                    Else
                                        ErrMsg = "NTP Time Servers must be a valid IP Address or Host Name or left blank."
                                    End If
                                End If
                            End If
                        Next
                    End If

                    If ErrMsg = "" And Not MsgShown Then
                        ' A server is required only when the device supports NTP correction and
                        ' the box is checked. The Interval type also requires an entry chosen in
                        ' cboNTPSynchInt.
                        If m_NtpCorrectType <> DeviceEnums.NtpCorrectTypes.None And chkNTPCorrect.Checked Then
                            If ServerList.Count = 0 Then
                                ErrMsg = "A NTP Server is required when daily synchronization is enabled."
                            ElseIf m_NtpCorrectType = DeviceEnums.NtpCorrectTypes.Interval Then
                                If cboNTPSynchInt.SelectedItem Is Nothing Then
                                    ErrMsg = "A Daily Synchronization Interval must be selected."
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If ErrMsg = "" And Not MsgShown Then
                ' POSIX and DST checks apply only to Offsets devices that do not use IC time.
                If Not m_ICTime And m_TimeLevel = DeviceEnums.TimeLevels.Offsets Then
                    ' When POSIX is allowed and selected, the POSIX string is checked instead of
                    ' the DST combo boxes.
                    If m_PosixAllowed And rbPosix.Checked Then
                        Dim PosixVal As String = Trim(txtPosix.Text)
                        ' The trimmed value is written back only if trimming changed it, so a
                        ' string of only spaces becomes empty and fails the next check.
                        If StrComp(PosixVal, txtPosix.Text, CompareMethod.Binary) <> 0 Then
                            txtPosix.Text = PosixVal
                        End If

                        If PosixVal.Length = 0 Then
                            ErrMsg = "A valid POSIX string must be entered."
                            CtlFocus = txtPosix
                        End If
                    ElseIf HasGatewayValues() Then
                        ' Or evaluates all three tests, so any unselected start day, month or week
                        ' is reported before the stop group is examined.
                        If cboStartDay.SelectedItem Is Nothing Or cboStartMonth.SelectedItem Is Nothing Or cboStartWeek.SelectedItem Is Nothing Then
                            ErrMsg = "Valid settings are required for the DST Start Time."
                        ElseIf cboStopDay.SelectedItem Is Nothing Or cboStopMonth.SelectedItem Is Nothing Or cboStopWeek.SelectedItem Is Nothing Then
                            ErrMsg = "Valid settings are required for the DST Stop Time."
                        End If
                    End If
                End If
            End If

            If ErrMsg = "" And Not MsgShown Then
                Status = True
            Else
                ' The cursor is restored before MsgBox so the dialog does not appear under the
                ' wait cursor.
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If CtlFocus IsNot Nothing Then
                    ' Focus moves only to an enabled control, because a disabled one cannot take
                    ' focus.
                    If CtlFocus.Enabled Then
                        CtlFocus.Focus()
                    End If
                End If
            End If

            Return Status
        Catch ex As Exception
            ' An exception is written to the trace output and the method returns Status. Status is
            ' still False here, because it is set True only just before the normal return, and no
            ' message box is shown.
            Trace.WriteLine(ex.ToString)
            Return Status
        Finally
            ' Restores the default cursor on every path, including returns and exceptions.
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
