' Saves the time settings shown on this form to the database, and holds the helpers that load
' stored values into its controls and show, hide or enable those controls. SaveData reads the
' controls into properties, gateway, clock info, sign and time server records. It writes them in
' one transaction, skips the remaining writes after the first failure, and commits only when every
' write succeeded. The select and setup routines fill and pick combo items from stored records and
' set control visibility from member flags such as m_TimeLevel, m_PosixAllowed, m_HasMultiNtp and
' m_ICTime. SetChangedState keeps the pending-change flag, the Apply/Cancel buttons and the main
' form in step after a save.
Imports System.Text
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipShell

Partial Friend Class frmTime
    Inherits System.Windows.Forms.Form

#Region "Private Members"

#End Region

#Region "Private Properties"
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns True when there was nothing to save or when the commit succeeded, and False on every
    ''' other path. MsgShown is reset to False and passed to VerifyData. It is set True when the
    ''' identical DST start/stop message box is shown, so the caller can tell whether the user has
    ''' already been told.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Const cAutoDstErrMsg As String = "DST Start and Stop times cannot be identical."
        Const cErrTitle As String = "Invalid Data"

        Dim Success As Boolean
        Dim PropsOK As Boolean
        Dim DefaultStr As String

        ' The 02:45 default is kept whenever the correction type is not TimeBased, and it is still
        ' written to the gateway record. For IC time boxes the flag also stays False, because the
        ' NTP correction values are only read in the non-IC branch.
        Const cDefaultHour As Integer = 2
        Const cDefaultMinute As Integer = 45
        Dim NTPNumCorrHour As Integer
        Dim NTPNumCorrMinutes As Integer

        Dim AccessErrLbl As String = ""
        Dim Is24Hour As Boolean
        Dim DbResult As Boolean
        Dim NTPCorrStat As Boolean
        Dim DstStartTime As DateTime
        Dim SyncInterval As Integer
        Dim DefaultNtpOrder As DeviceEnums.NtpOrders
        Dim ntpValue As DateTime

        Try

            'Assume we will not succeed
            Success = False
            'No messages have yet been shown
            MsgShown = False
            PropsOK = True
            NTPCorrStat = False
            NTPNumCorrHour = cDefaultHour
            NTPNumCorrMinutes = cDefaultMinute
            ' The interval stays 1 unless the Interval correction type has a selected item.
            SyncInterval = 1

            ' Starts from the stored order, so a device without the order combo keeps its current
            ' value when the network record is updated.
            DefaultNtpOrder = Me.m_DefaultNtpOrder

            DefaultStr = String.Empty

            'If there are no changes pending or the tab is not enabled, then there is nothing to save and the function is successful
            If Not m_InfoChanged Or (m_ICTime And Not HasClockValues() And Not HasGatewayValues()) Then
                ' There is nothing to write either when no change is pending or for an IC time box
                ' that has neither clock nor gateway values, so both cases count as a successful
                ' save.
                Success = True
                'There are no changes to save
                SetChangedState(False)
            Else
                'Call routine to verify data before saving it
                If Not VerifyData(MsgShown) Then Exit Function

                ' The Finally block restores the default cursor on every exit, including the early
                ' Exit Function above.
                Me.Cursor = Cursors.WaitCursor

                ' Is24Hour stays False when the 24-hour option is hidden, so the properties record
                ' is only given a real value when m_Show24Hour is set.
                Is24Hour = False
                If m_Show24Hour Then
                    Is24Hour = chkFmt24Hour.Checked
                End If

                Dim ActiveServer As String
                ' Removes duplicate server entries. The grid loop checks membership with an
                ' ordinal case-insensitive comparison, so "ntp.a" and "NTP.A" count as one server.
                Dim ActiveServers As New HashSet(Of String)
                Dim TimeServersList As New List(Of dbTimeServer)
                Dim ServerRec As dbTimeServer
                Dim ServerCount As Integer
                Dim PropsRec As dbProperties = Nothing
                Dim ClockInfoRec As dbClockInfo = Nothing
                Dim GatewayRec As dbClockGateway = Nothing
                Dim SignsRec As dbSign = Nothing
                Dim ClockFormat As DeviceEnums.ClockFormats

                'IPV only saves data from Properties and Gateway records
                If Not m_ICTime Then

                    'Get default NTP order value
                    If m_HasNtpOrder AndAlso cboNtpOrder.SelectedItem IsNot Nothing Then
                        ' ItemVal of the selected list item holds the numeric NtpOrders value.
                        DefaultNtpOrder = CType(DirectCast(cboNtpOrder.SelectedItem, clsItemForList).ItemVal, DeviceEnums.NtpOrders)
                    End If

                    If Not m_HasMultiNtp Then

                        ' With a single server, the text box value becomes the default server, and
                        ' TimeServersList stays empty.
                        ActiveServer = txtTimeServer.Text
                        If Not String.IsNullOrWhiteSpace(ActiveServer) Then
                            DefaultStr = ActiveServer
                            ActiveServers.Add(ActiveServer)
                        End If

                    Else

                        ' The first distinct non-blank grid entry becomes DefaultStr, which is
                        ' saved to the network record. Each later distinct entry becomes a
                        ' dbTimeServer numbered from 0. Example: rows "a", "b", "A", "c" give
                        ' DefaultStr "a", then ServerID 0 for "b" and 1 for "c", while "A" is
                        ' skipped as a repeat of "a".
                        For Each row As DataGridViewRow In dgServers.Rows
                            ActiveServer = CStr(row.Cells(Me.colServer.Index).Value)
                            If Not String.IsNullOrWhiteSpace(ActiveServer) AndAlso Not ActiveServers.Contains(ActiveServer, System.StringComparer.OrdinalIgnoreCase) Then
                                If String.IsNullOrWhiteSpace(DefaultStr) Then
                                    DefaultStr = ActiveServer
                                    ActiveServers.Add(ActiveServer)
                                Else
                                    ServerRec = New dbTimeServer
                                    ServerRec.MacNum = Me.m_MacNum
                                    ServerRec.ServerAddress = ActiveServer
                                    ServerRec.ServerID = ServerCount
                                    TimeServersList.Add(ServerRec)
                                    ActiveServers.Add(ActiveServer)
                                    ServerCount += 1
                                End If
                            End If
                        Next
                    End If


                    ' The properties record is built new rather than read back, so any field not
                    ' assigned below keeps whatever InitDefaults gives it.
                    PropsRec = New dbProperties
                    InitDefaults(PropsRec)
                    PropsRec.MacNum = Me.m_MacNum

                    If Me.m_TimeLevel = DeviceEnums.TimeLevels.NamedZones Then

                        ' With no selection, BoxTimeZone keeps its default value.
                        If cboBoxTimeZone.SelectedIndex >= 0 Then
                            PropsRec.BoxTimeZone = CInt(DirectCast(cboBoxTimeZone.SelectedItem, clsItemForList).ItemVal)
                        End If

                    ElseIf Me.m_TimeLevel = DeviceEnums.TimeLevels.Offsets Then

                        ' In POSIX mode the POSIX string carries the zone, so all three offset
                        ' fields are zeroed and UseDST is left at its default.
                        If m_PosixAllowed And rbPosix.Checked Then
                            PropsRec.PosixString = txtPosix.Text
                            PropsRec.HoursOffset = 0
                            PropsRec.MinsOffset = 0
                            PropsRec.TimeOffset = 0
                        Else

                            PropsRec.PosixString = ""
                            PropsRec.UseDST = chkDST.Checked
                            ' TimeOffset is stored in minutes as hours*60 + minutes. For example,
                            ' 5 and 30 give 330, and -3 and -30 give -210. If either combo has no
                            ' selection, all three offset fields keep their defaults.
                            If cboHoursOffset.SelectedIndex >= 0 AndAlso cboMinsOffset.SelectedIndex >= 0 Then
                                PropsRec.HoursOffset = CInt(DirectCast(cboHoursOffset.SelectedItem, clsItemForList).ItemVal)
                                PropsRec.MinsOffset = CInt(DirectCast(cboMinsOffset.SelectedItem, clsItemForList).ItemVal)
                                PropsRec.TimeOffset = (PropsRec.HoursOffset * 60) + PropsRec.MinsOffset
                            End If

                        End If
                    End If

                    ' Fmt24Hour is only assigned when the option is visible.
                    If m_Show24Hour Then
                        PropsRec.Fmt24Hour = Is24Hour
                    End If

                    'NTP correction values depend on the correction type of the device
                    If m_NtpCorrectType <> DeviceEnums.NtpCorrectTypes.None Then

                        ' With no default server, the correction flag is saved as off whatever the
                        ' check box shows.
                        If String.IsNullOrWhiteSpace(DefaultStr) Then
                            NTPCorrStat = False
                        Else
                            NTPCorrStat = chkNTPCorrect.Checked
                        End If
                        ' TimeBased takes only the hour and minute of dtp1, ignoring its date.
                        ' Interval takes the selected sync interval. Any other type keeps the
                        ' 02:45 and interval-1 defaults.
                        Select Case m_NtpCorrectType
                            Case DeviceEnums.NtpCorrectTypes.TimeBased
                                ntpValue = dtp1.Value
                                NTPNumCorrHour = ntpValue.Hour
                                NTPNumCorrMinutes = ntpValue.Minute
                            Case DeviceEnums.NtpCorrectTypes.Interval
                                If cboNTPSynchInt.SelectedItem IsNot Nothing Then
                                    SyncInterval = CInt(DirectCast(cboNTPSynchInt.SelectedItem, clsItemForList).ItemVal)
                                End If
                        End Select

                    End If

                    If m_ShowRateValues Then
                        ' Loading the existing clock info record keeps its other fields unchanged.
                        ' Only the two rates are overwritten, and a default record for this MAC is
                        ' created when none exists.
                        If Not dbAccess.ClockInfo_GetItem(Me.m_MacNum, ClockInfoRec) Then
                            ClockInfoRec = New dbClockInfo
                            InitDefaults(ClockInfoRec)
                            ClockInfoRec.MacNum = m_MacNum
                        End If

                        ClockInfoRec.NTPRate = dpNTPRate.Duration
                        ClockInfoRec.NTPErrorRate = dpNTPErrorRate.Duration
                    End If
                End If

                ' Colour and format share one sign record. It is loaded or created once for both
                ' IC and non-IC time boxes, whenever either option is shown.
                If m_ShowClockColor Or m_ShowClockFormat Then
                    If Not dbAccess.Signs_GetItem(Me.m_MacNum, SignsRec) Then
                        SignsRec = New dbSign
                        InitDefaults(SignsRec, m_MaxBrightAllowed)
                        SignsRec.MacNum = Me.m_MacNum
                    End If
                    If m_ShowClockColor AndAlso cboClockColor.SelectedItem IsNot Nothing Then
                        SignsRec.ClockColor = CInt(DirectCast(cboClockColor.SelectedItem, clsItemForList).ItemVal)
                    End If
                    If m_ShowClockFormat Then
                        ClockFormat = GetActiveClockFormat()
                        ' A format of zero or below leaves the stored ClockFormat unchanged.
                        If ClockFormat > 0 Then SignsRec.ClockFormat = CInt(ClockFormat)
                    End If
                End If

                'Gateway options may be saved by both IC- and IPF time options
                If HasGatewayValues() Then
                    ' The gateway record is loaded, or created with defaults, so that gateway
                    ' fields not set below survive the save.
                    If Not dbAccess.ClockGateway_GetItem(Me.m_MacNum, GatewayRec) Then
                        GatewayRec = New dbClockGateway
                        InitDefaults(GatewayRec)
                        GatewayRec.MacNum = Me.m_MacNum
                    End If

                    GatewayRec.NTPCorrect = NTPCorrStat
                    GatewayRec.NTPHour = NTPNumCorrHour
                    GatewayRec.NTPMinutes = NTPNumCorrMinutes

                    GatewayRec.NTPDaemon = chkNTPDaemon.Checked
                    GatewayRec.DaytimeDaemon = chkDaytimeDaemon.Checked

                    GatewayRec.BCDEnable = chkBCDEnable.Checked
                    GatewayRec.RS485Enable = chkRS485Enable.Checked

                    GatewayRec.BCDInterval = dpBCDInterval.Duration
                    GatewayRec.RS485Interval = dpRS485Interval.Duration

                    ' DST rules are only written for non-IC boxes at the Offsets level. PropsRec
                    ' exists only when the non-IC branch above has run.
                    If Not m_ICTime And m_TimeLevel = DeviceEnums.TimeLevels.Offsets AndAlso PropsRec IsNot Nothing Then
                        'DST rules
                        'Only record DST rules in boxes which do not use POSIX settings

                        If Not String.IsNullOrWhiteSpace(PropsRec.PosixString) Then
                            ' When a POSIX string is in use, a fixed rule is stored in the same
                            ' month.week.day and HHMM forms that the manual branch builds.
                            GatewayRec.DSTStartDate = "3.2.0" ' Mar 2nd Sunday
                            GatewayRec.DSTStartTime = "0200"  ' 02:00
                            GatewayRec.DSTEndDate = "11.1.0"  ' Nov 1st Sunday
                            GatewayRec.DSTEndTime = "0200"
                        Else
                            ' Each date is built as month.week.day from the ItemVal of three
                            ' combos. An empty selection in any of them raises an exception, which
                            ' the Catch block turns into a False result.
                            Dim sb As New StringBuilder(10)

                            'Start date
                            sb.Clear()
                            sb.Append(DirectCast(cboStartMonth.SelectedItem, clsItemForList).ItemVal)
                            sb.Append(".")
                            sb.Append(DirectCast(cboStartWeek.SelectedItem, clsItemForList).ItemVal)
                            sb.Append(".")
                            sb.Append(DirectCast(cboStartDay.SelectedItem, clsItemForList).ItemVal)
                            GatewayRec.DSTStartDate = sb.ToString

                            'End date
                            sb.Clear()
                            sb.Append(DirectCast(cboStopMonth.SelectedItem, clsItemForList).ItemVal)
                            sb.Append(".")
                            sb.Append(DirectCast(cboStopWeek.SelectedItem, clsItemForList).ItemVal)
                            sb.Append(".")
                            sb.Append(DirectCast(cboStopDay.SelectedItem, clsItemForList).ItemVal)
                            GatewayRec.DSTEndDate = sb.ToString

                            'Start time
                            sb.Clear()
                            DstStartTime = dtpStartTime.Value
                            ' Hour and minute are each padded to two digits to give the four-digit
                            ' HHMM form used above, so 2:05 becomes "0205".
                            sb.Append(LeadingZeros(CStr(DstStartTime.Hour), 2))
                            sb.Append(LeadingZeros(CStr(DstStartTime.Minute), 2))
                            GatewayRec.DSTStartTime = sb.ToString

                            'End time
                            sb.Clear()
                            ' The same DateTime variable is reused for the stop time.
                            DstStartTime = dtpStopTime.Value
                            sb.Append(LeadingZeros(CStr(DstStartTime.Hour), 2))
                            sb.Append(LeadingZeros(CStr(DstStartTime.Minute), 2))
                            GatewayRec.DSTEndTime = sb.ToString

                            ' A rule is rejected only when both date and time match. Setting
                            ' PropsOK False skips the whole transaction, so SaveData returns False
                            ' with MsgShown True.
                            If GatewayRec.DSTStartDate = GatewayRec.DSTEndDate And GatewayRec.DSTStartTime = GatewayRec.DSTEndTime Then
                                PropsOK = False
                                MsgShown = True
                                MsgBox(cAutoDstErrMsg, MsgBoxStyle.Exclamation, cErrTitle)
                            End If
                        End If
                    End If
                End If

                If PropsOK Then
                    ' AccessErrLbl is filled here and passed again to the rollback in the Catch
                    ' block.
                    If Not dbAccess.Transaction_Begin(AccessErrLbl) Then
                        PropsOK = False
                    Else

                        'Update Properties record
                        If PropsOK Then

                            'IC boxes store the 24hr setting in clock properties
                            If m_ICTime Then
                                ' IC time boxes only write the 24-hour flag to properties, because
                                ' the full PropsRec is built only for non-IC boxes.
                                If m_Show24Hour Then
                                    If Not dbAccess.Properties_SetFmt24Hour(Me.m_MacNum, Is24Hour, DbResult) Then PropsOK = False
                                End If
                            Else
                                ' Device type and version object are passed so the update can
                                ' depend on what this device supports.
                                If Not dbAccess.Properties_UpdateTimeVals(PropsRec, m_DevType, m_VersObj) Then PropsOK = False
                            End If

                        End If

                        ' The gateway write shares the same HasGatewayValues test that decided
                        ' whether GatewayRec was filled, so it is never written while Nothing.
                        If PropsOK AndAlso HasGatewayValues() Then
                            If Not dbAccess.ClockGateway_AddEdit(GatewayRec) Then PropsOK = False
                        End If

                        'Update Network record
                        If Not m_ICTime Then

                            If PropsOK Then
                                ' DefaultStr is saved even when empty, which clears the stored
                                ' server when no server was entered.
                                If Not dbAccess.Network_UpdateTimeServer(Me.m_MacNum, DefaultStr) Then PropsOK = False
                            End If

                            If PropsOK Then
                                If Not dbAccess.Network_UpdateNtpOrder(m_MacNum, CInt(DefaultNtpOrder), DbResult) Then PropsOK = False
                            End If

                            ' Deleting and then adding replaces the whole failover list for this
                            ' MAC. An empty TimeServersList leaves no extra servers stored.
                            If PropsOK AndAlso m_HasMultiNtp Then

                                If PropsOK Then
                                    If Not dbAccess.TimeServers_Delete(m_MacNum, DbResult) Then PropsOK = False
                                End If
                                If PropsOK Then
                                    If Not dbAccess.TimeServers_Add(TimeServersList) Then PropsOK = False
                                End If
                            End If

                            ' Devices with gateway values get all correction values, including
                            ' SyncInterval, in the gateway record. Others get them only in the
                            ' hybrid properties record when DEVINFO says the device uses one, and
                            ' that record takes no interval. Otherwise nothing is written.
                            If PropsOK AndAlso m_NtpCorrectType <> DeviceEnums.NtpCorrectTypes.None Then
                                If HasGatewayValues() Then
                                    If Not dbAccess.ClockGateway_SetNTPCorrectVals(Me.m_MacNum, NTPCorrStat, NTPNumCorrHour, NTPNumCorrMinutes, SyncInterval) Then PropsOK = False
                                Else
                                    If DEVINFO(m_DevType).UseHybridPropsRec Then
                                        If Not dbAccess.HybridProps_SetNTPCorrectVals(Me.m_MacNum, NTPCorrStat, NTPNumCorrHour, NTPNumCorrMinutes) Then PropsOK = False
                                    End If
                                End If
                            End If

                            If PropsOK AndAlso m_ShowRateValues Then
                                ' ClockInfoRec is only filled in the non-IC branch under
                                ' m_ShowRateValues, which matches the guards around this write.
                                If Not dbAccess.ClockInfo_AddEdit(ClockInfoRec) Then PropsOK = False
                            End If

                        End If

                        ' Sign settings are written for both IC and non-IC boxes, using the same
                        ' condition that filled SignsRec.
                        If PropsOK And (m_ShowClockColor Or m_ShowClockFormat) Then
                            If Not dbAccess.Signs_AddEdit(SignsRec) Then PropsOK = False
                        End If

                        If PropsOK Then
                            ' The update-required flag is part of the transaction, so it rolls
                            ' back together with the data if any later step fails.
                            If Not dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum) Then PropsOK = False
                        End If

                        ' Rolling back undoes every write already made in this transaction, so a
                        ' partial save is never kept.
                        If Not PropsOK Then
                            dbAccess.Transaction_Rollback()
                        Else
                            'All data saved successfully, so commit the changes
                            Success = dbAccess.Transaction_Commit()
                            ' The changed state is cleared and the main form is told only after a
                            ' successful commit.
                            If Success Then
                                SetChangedState(False)
                                frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)
                                ' m_CurrFormat tracks the format just saved, or -1 when the format
                                ' option is hidden.
                                If m_ShowClockFormat And SignsRec IsNot Nothing Then
                                    m_CurrFormat = CType(SignsRec.ClockFormat, DeviceEnums.ClockFormats)
                                Else
                                    m_CurrFormat = CType(-1, DeviceEnums.ClockFormats)
                                End If

                            End If
                        End If

                    End If

                End If

            End If

            SaveData = Success

        Catch Ex As Exception
            ' Success still holds False here unless the commit had already succeeded, so an
            ' exception normally returns False after rolling back.
            dbAccess.Transaction_Rollback(AccessErrLbl)
            Trace.WriteLine(Ex.ToString)
            SaveData = Success
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Picks the style combo entry for the given format, refills the format list for that style,
    ''' and checks the matching list item. Returns True only when m_ListTracker finds the item by
    ''' its key.
    ''' </summary>
    Private Function SelectClockFormat(ClockFormat As DeviceEnums.ClockFormats) As Boolean
        Try
            Dim ClockKey As String
            Dim ClockStyle As DeviceEnums.ClockStyles
            Dim ClockInfo As ClockFormatInfo
            Dim Item As ListViewItem

            SelectClockFormat = False

            ClockStyle = GetActiveClockStyle()
            ClockInfo = GetClockFormatInfo(ClockFormat)

            ' For an unknown or unsupported format, the style stays at the current selection.
            If ClockInfo IsNot Nothing AndAlso ClockInfo.IsSupported Then
                ' With all clocks shown, the All style is kept so the format is chosen from
                ' the full list rather than from its own style.
                If ClockStyle = DeviceEnums.ClockStyles.All And m_ShowAllClocks Then
                    If SelectComboByValue(Me.cboClockStyle, DeviceEnums.ClockStyles.All) Then
                        ClockStyle = DeviceEnums.ClockStyles.All
                    End If
                Else
                    If SelectComboByValue(Me.cboClockStyle, CInt(ClockInfo.ClockStyle)) Then
                        ClockStyle = ClockInfo.ClockStyle
                    End If
                End If
            End If

            ' The format list is refilled in every case, so it always matches the style chosen
            ' above.
            Me.FillClockFormat(ClockStyle, ClockFormat)

            ClockKey = BuildClockFormatKey(ClockFormat)

            Item = Me.m_ListTracker.GetItem(ClockKey)
            If Item IsNot Nothing Then
                Item.Checked = True
                SelectClockFormat = True
            End If

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Loads the stored offset into the hours and minutes combos, repairing values that do not
    ''' agree with each other. Returns False only when an exception occurs.
    ''' </summary>
    Private Function SelectTimeOffset(PropsRec As dbProperties) As Boolean

        Dim MissingOffsetStr As String
        Dim Index As Integer
        Dim TimeOffset As Integer
        Dim HoursOffset As Integer, MinsOffset As Integer
        Dim BadOffset As Boolean

        Try

            BadOffset = False

            'Get the time offset value (1 hour is stored as 60)
            TimeOffset = PropsRec.TimeOffset

            'Load the hours and minutes offset selections from database values
            HoursOffset = PropsRec.HoursOffset
            MinsOffset = PropsRec.MinsOffset

            'Validate offset
            If HoursOffset < -12 Or HoursOffset > 14 Then
                ' Stored values are accepted only when hours are in -12..14, minutes are strictly
                ' between -60 and 60, and hours*60 + minutes equals TimeOffset. Otherwise the
                ' values are rebuilt from TimeOffset alone.
                BadOffset = True
            ElseIf MinsOffset <= -60 Or MinsOffset >= 60 Then
                BadOffset = True
            ElseIf (HoursOffset * 60) + MinsOffset <> TimeOffset Then
                BadOffset = True
            End If

            'If the offset values are bad, attempt to reconstruct from a
            'sanitized offset value specified in minutes
            If BadOffset Then
                'Calculate minutes offset value from std offset minutes, assuming it is incorrect
                HoursOffset = TimeOffset \ 60 'Integer quotient
                ' Integer division truncates toward zero and Mod keeps the sign of the dividend.
                ' So 345 gives 5 and 45, and -210 gives -3 and -30.
                MinsOffset = TimeOffset Mod 60 'Remainder
                'Special check to cancel unwanted sanitize process for valid minute vals other than +/-30 mins
                'unless minutes have the special value of 45 mins applied to a few time zones
                If (Math.Abs(MinsOffset) > 30) And (Math.Abs(MinsOffset) < 60) Then
                    ' Only minute parts with a size from 31 to 59 are shifted. A positive 45 is
                    ' kept when hours are 5, 8, 12 or 13. A negative 45 is always shifted: -285
                    ' gives -4 and -45, which becomes -5 and 15.
                    BadOffset = True

                    If MinsOffset = 45 Then
                        If {5, 8, 12, 13}.Contains(HoursOffset) Then
                            BadOffset = False
                        End If
                    End If

                    If BadOffset Then
                        'Finally, sanitize the offset value by transferring any unwanted minutes offset to the hours value
                        'Check cases where transfers should be avoided (special cases)
                        If MinsOffset > 0 Then
                            ' Positive minutes move up one hour, so 340 gives 5 and 40, then 6 and
                            ' -20, and the total stays 340. The move is skipped at the 14 or -12
                            ' hour limits.
                            If HoursOffset < 14 Then
                                HoursOffset += 1
                                MinsOffset -= 60
                            End If
                        ElseIf HoursOffset > -12 Then
                            HoursOffset -= 1
                            MinsOffset += 60
                        End If
                    End If
                End If
            End If

            'Select the offset minutes
            SelectComboByValue(Me.cboMinsOffset, MinsOffset)

            'If a prior missing offset exists, remove it first before adjusting hours
            If Me.m_MissingOffset >= 0 Then
                ' Any placeholder item added on an earlier call is removed first, so placeholders
                ' never pile up in the hours list.
                Me.cboHoursOffset.Items.RemoveAt(Me.m_MissingOffset)
                Me.m_MissingOffset = -1
            End If

            'Select the offset hours
            If SelectComboByValue(Me.cboHoursOffset, HoursOffset) = False Then
                'manually add the missing offset to the list
                MissingOffsetStr = FormatTimeOffset(HoursOffset * 60)
                MissingOffsetStr = "( UTC " & MissingOffsetStr & " ) : Unrecognized Hours Offset"
                Index = Me.cboHoursOffset.Items.Add(New clsItemForList(HoursOffset, MissingOffsetStr))
                Me.m_MissingOffset = Index
                Me.cboHoursOffset.SelectedIndex = Index
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Private Sub SelectPosixLookup()
        Try
            If Me.cboLookup.SelectedItem IsNot Nothing Then
                ' Copies the POSIX string of the selected lookup entry into the text box.
                Me.txtPosix.Text = DirectCast(Me.cboLookup.SelectedItem, clsItemForStrList).ItemVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps m_InfoChanged, the Apply/Cancel buttons and the main form's pending flag in step.
    ''' SaveData calls this with False after a commit, or when there is nothing to save.
    ''' </summary>
    Private Function SetChangedState(ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            Me.cmdApply.Enabled = ChangedState
            Me.cmdCancel.Enabled = ChangedState
            Me.m_InfoChanged = ChangedState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The sync interval combo and the correction time picker are enabled only when the correction
    ''' check box is checked.
    ''' </summary>
    Private Sub SetCorrectState()
        'enable or disable ntp correct config item controls depending on whether the correct option is enabled
        Dim Enabled As Boolean
        Try
            Enabled = Me.chkNTPCorrect.Checked
            Me.cboNTPSynchInt.Enabled = Enabled
            Me.dtp1.Enabled = Enabled
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' An hour outside 0..23 or a minute outside 0..59 is replaced by 02:45, the same default
    ''' SaveData uses, and the method returns False. For example, 24:10 shows 02:45 and returns
    ''' False.
    ''' </summary>
    Private Function SetNTPCorrectTime(NTPHour As Integer, NTPMinutes As Integer) As Boolean
        'Sets the time displayed in the NTP correct time Datetime Picker control

        Dim CorrStr As Boolean
        Dim ProcessedTime As DateTime

        Try
            CorrStr = True
            If NTPHour < 0 Or NTPHour > 23 Then
                CorrStr = False
                NTPHour = 2
                NTPMinutes = 45
            ElseIf NTPMinutes < 0 Or NTPMinutes > 59 Then
                CorrStr = False
                NTPHour = 2
                NTPMinutes = 45
            End If

            ' The picker value is today's date plus the hour and minute; SaveData reads back only
            ' the hour and minute.
            ProcessedTime = DateTime.Now.Date()
            ProcessedTime = DateAdd(DateInterval.Hour, NTPHour, ProcessedTime)
            ProcessedTime = DateAdd(DateInterval.Minute, NTPMinutes, ProcessedTime)

            Me.dtp1.Checked = True
            Me.dtp1.Value = ProcessedTime

            Return CorrStr

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Every flag starts False, so time levels other than NamedZones and Offsets hide all of these
    ''' controls. The DST panel shows only under the same conditions SaveData uses to build DST
    ''' dates: gateway values, manual mode and a non-IC box.
    ''' </summary>
    Private Sub SetupAdjustmentCtrls()

        Dim ShowBoxZone As Boolean
        Dim ShowOffset As Boolean
        Dim ShowPosix As Boolean
        Dim PosixEnabled As Boolean
        Dim ManualEnabled As Boolean
        Dim ShowLookup As Boolean
        Dim PosixNotSupported As Boolean
        Dim ShowDST As Boolean

        Try
            'Properties selector section
            'Shows different time controls depending on the time level type
            Select Case Me.m_TimeLevel
                Case DeviceEnums.TimeLevels.NamedZones
                    ShowBoxZone = True
                Case DeviceEnums.TimeLevels.Offsets
                    ShowPosix = Me.m_PosixAllowed
                    PosixEnabled = Me.m_PosixAllowed And Me.rbPosix.Checked
                    ManualEnabled = Not PosixEnabled
                    ' The lookup controls show only in POSIX mode and only when the lookup list
                    ' has entries.
                    ShowLookup = PosixEnabled And Me.cboLookup.Items.Count > 0
                    ' The warning icon marks a POSIX setting chosen for a device without POSIX
                    ' support.
                    PosixNotSupported = PosixEnabled And Not Me.m_PosixSupport
                    If HasGatewayValues() AndAlso ManualEnabled AndAlso Not m_ICTime Then
                        ShowDST = True
                    End If
            End Select

            Me.lblBoxTimeZone.Visible = ShowBoxZone
            Me.cboBoxTimeZone.Visible = ShowBoxZone

            Me.lblMethod.Visible = ShowPosix
            Me.rbManual.Visible = ShowPosix
            Me.rbPosix.Visible = ShowPosix

            Me.lblPosix.Visible = PosixEnabled
            Me.txtPosix.Visible = PosixEnabled

            Me.lblLookup.Visible = ShowLookup
            Me.cboLookup.Visible = ShowLookup
            Me.cmdRefresh.Visible = ShowLookup
            Me.pbPosixWarn.Visible = PosixNotSupported

            Me.lblHoursOffset.Visible = ManualEnabled
            Me.cboHoursOffset.Visible = ManualEnabled
            Me.lblMinsOffset.Visible = ManualEnabled
            Me.cboMinsOffset.Visible = ManualEnabled
            Me.chkDST.Visible = ManualEnabled

            Me.PanelDSTDates.Visible = ShowDST


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs in Finally, so the Refresh button state is updated even if setting visibility
            ' failed.
            SetupRefreshPosix()
        End Try

    End Sub

    Private Sub SetupButtonImages()

        'Setup images based on resolution
        Try
            ' The resolution scaler decides between the large and small sets of the same five
            ' images.
            If Me.m_Scaler.UseLargeImages Then
                Me.cmdApply.Image = My.Resources.ApplyLarge
                Me.cmdCancel.Image = My.Resources.CancelLarge
                Me.cmdRefresh.Image = My.Resources.VertRefreshLarge
                Me.pbPosixWarn.Image = My.Resources.WarningLarge
                Me.pbServerWarn.Image = My.Resources.WarningLarge
            Else
                Me.cmdApply.Image = My.Resources.ApplySmall
                Me.cmdCancel.Image = My.Resources.CancelSmall
                Me.cmdRefresh.Image = My.Resources.VertRefreshSmall
                Me.pbPosixWarn.Image = My.Resources.WarningSmall
                Me.pbServerWarn.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetupGatewayCtrls()
        Try
            ' Interval pickers and labels are enabled only while their output is enabled, but
            ' SaveData saves both intervals either way.
            Me.dpBCDInterval.Enabled = Me.chkBCDEnable.Checked
            Me.lblBCDInterval.Enabled = Me.chkBCDEnable.Checked
            Me.dpRS485Interval.Enabled = Me.chkRS485Enable.Checked
            Me.lblRS485Interval.Enabled = Me.chkRS485Enable.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh is enabled only when a lookup entry with a non-blank string is selected and that
    ''' string differs from the text box, using a case-sensitive compare. The Finally block leaves
    ''' the button disabled after any error.
    ''' </summary>
    Private Sub SetupRefreshPosix()
        Dim RefreshEnabled As Boolean = False
        Try

            If Me.cboLookup.SelectedItem IsNot Nothing Then
                Dim Posix As String = Me.txtPosix.Text
                Dim PosixLookup As String = DirectCast(Me.cboLookup.SelectedItem, clsItemForStrList).ItemVal
                If Not String.IsNullOrWhiteSpace(PosixLookup) Then
                    If StrComp(Posix, PosixLookup, CompareMethod.Binary) <> 0 Then
                        RefreshEnabled = True
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.cmdRefresh.Enabled = RefreshEnabled
        End Try
    End Sub

    Private Sub SetupServerWarning()
        'Displays warning icon next to server editors or multi failover grid table
        'according to whether or not server entries are present
        'A failover order other than none will enable the warning icon
        'if no failover timeservers are available
        Dim HasTimeServers As Boolean
        Dim ShowWarningFlag As Boolean

        Try
            ' No warning is shown when m_CheckForServer is off. In single-server mode, a blank
            ' text box is enough to show it.
            If Me.m_CheckForServer Then
                If Not Me.m_HasMultiNtp Then
                    If String.IsNullOrWhiteSpace(Me.txtTimeServer.Text) Then
                        ShowWarningFlag = True
                    End If
                Else
                    For Each row As DataGridViewRow In dgServers.Rows
                        If Not String.IsNullOrWhiteSpace(CStr(row.Cells(Me.colServer.Index).Value)) Then
                            HasTimeServers = True
                            Exit For
                        End If
                    Next
                    ' With no non-blank grid rows, the warning shows when there is no order combo
                    ' or when the selected order value is nonzero.
                    If Not HasTimeServers Then
                        If Not Me.m_HasNtpOrder Then
                            ShowWarningFlag = True
                        ElseIf Me.cboNtpOrder.SelectedItem IsNot Nothing AndAlso CInt(DirectCast(Me.cboNtpOrder.SelectedItem, clsItemForList).ItemVal) <> 0 Then
                            ShowWarningFlag = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Set in Finally, so an error hides the icon unless the flag was already set.
            Me.pbServerWarn.Visible = ShowWarningFlag
        End Try
    End Sub

#End Region

End Class
