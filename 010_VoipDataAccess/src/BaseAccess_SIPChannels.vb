' Reads and resets SIPCHANNELS rows for one device, identified by MacNum, within the partial
' BaseAccess class. Most methods build a SQL string by concatenation and run it through
' FillDataTable, ExecuteBoolQuery or PerformCommand. Failures are caught, written to Trace and
' returned as False rather than thrown. Most Reset methods share one pattern: the WHERE clause
' matches only rows whose fields differ from the values being written, so a positive result from
' PerformCommand means something changed, and that is reported through the ByRef RecsChanged flag.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
	Inherits AccessHost

#Region "SIPChannels Table Methods"

    ''' <summary>
    ''' Loads channel rows for boxes with ScanState 4, ordered by box name, MAC and channel. An
    ''' empty MacNum covers all such boxes; otherwise only that MAC is loaded. TrunkChannels selects
    ''' rows with Channel 9999 or excludes them. Returns True only after the whole table was read.
    ''' On any failure the Finally block clears SIPRecs, so callers get the full list or an empty
    ''' one, never a partial one.
    ''' </summary>
    Public Function SIPChannels_GetDevChannels(ByVal MacNum As String, ByVal TrunkChannels As Boolean,
                                               ByRef SIPRecs As List(Of dbSIPChannel)) As Boolean

        ' Stays False until the loop has finished, and the Finally block relies on that to decide
        ' whether to discard partly filled results.
        Dim ReturnVal As Boolean = False
        Try
            ' A fresh list is assigned before anything else, so the Clear in Finally never meets
            ' Nothing even when building or running the query fails.
            SIPRecs = New List(Of dbSIPChannel)
            Dim Filter As String = "SELECT A.* " &
                                   "FROM SIPCHANNELS AS A " &
                                   "INNER JOIN BOXES AS B ON A.MacNum=B.MacNum " &
                                   "WHERE (B.ScanState=4) "
            ' Len returns 0 for both Nothing and an empty string, so either one leaves out the MAC
            ' filter and returns channels of every matching box.
            If (Len(MacNum) > 0) Then
                Filter = Filter & "AND (A.MacNum='" & FixString(MacNum) & "') "
            End If
            ' The two branches split rows on Channel 9999: True returns only that channel and
            ' False returns every other channel, so no single call returns both.
            If TrunkChannels Then
                Filter = Filter & "AND (A.Channel=9999) "
            Else
                Filter = Filter & "AND (A.Channel <> 9999) "
            End If
            ' Box name sorts first, so channels are grouped by box in name order, and MacNum
            ' separates boxes that share a name.
            Filter = Filter & "ORDER BY B.BoxName, A.MacNum, A.Channel"

            Using DT As DataTable = FillDataTable("SIPCHANNELS", Filter)
                For Each DR As DataRow In DT.Rows
                    Dim Rec As New dbSIPChannel()

                    ' Each column is assigned from DR.Item with implicit conversion. A value that
                    ' cannot convert to the property's type throws, which goes to Catch and
                    ' empties the whole list.
                    Rec.MacNum = DR.Item("MacNum")
                    Rec.Channel = DR.Item("Channel")
                    Rec.PhoneNumber = DR.Item("PhoneNumber")
                    Rec.AutoDestination = DR.Item("AutoDestination")
                    Rec.SecAutoDestination = DR.Item("SecAutoDestination")
                    Rec.UserName = DR.Item("UserName")
                    Rec.Secret = DR.Item("Secret")
                    Rec.Realm = DR.Item("Realm")
                    Rec.CIDName = DR.Item("CIDName")
                    Rec.CIDNumber = DR.Item("CIDNumber")
                    Rec.ProxyAddress = DR.Item("ProxyAddress")
                    Rec.RegisterProxy = DR.Item("RegisterProxy")
                    Rec.ProxyPort = DR.Item("ProxyPort")
                    Rec.ProxyPortTLS = DR.Item("ProxyPortTLS")
                    Rec.SIPPort = DR.Item("SIPPort")
                    Rec.SIPPortTLS = DR.Item("SIPPortTLS")
                    Rec.RTPPort = DR.Item("RTPPort")
                    Rec.VOXSilence = DR.Item("VOXSilence")
                    Rec.OutboundProxy = DR.Item("OutboundProxy")
                    Rec.OutboundPort = DR.Item("OutboundPort")
                    Rec.OutboundPortTLS = DR.Item("OutboundPortTLS")
                    Rec.Description = DR.Item("Description")
                    Rec.IdleTimeout = DR.Item("IdleTimeout")
                    Rec.CallTimer = DR.Item("CallTimer")
                    Rec.DNSSrv = DR.Item("DNSSrv")
                    Rec.RelayTone = DR.Item("RelayTone")
                    Rec.RTPVideoPort = DR.Item("RTPVideoPort")
                    Rec.RTPVideoPayload = DR.Item("RTPVideoPayload")
                    Rec.OptionsTimer = DR.Item("OptionsTimer")
                    Rec.KeepAliveTimer = DR.Item("KeepAliveTimer")
                    Rec.BusyMessage = DR.Item("BusyMessage")
                    Rec.VIPChannels = DR.Item("VIPChannels")
                    Rec.ReqDialCode = DR.Item("ReqDialCode")
                    Rec.ValidateCert = DR.Item("ValidateCert")
                    Rec.SRTP = DR.Item("SRTP")
                    Rec.EncryptMedia = DR.Item("EncryptMedia")
                    Rec.RingTimeout = DR.Item("RingTimeout")
                    Rec.SIPRecVol = DR.Item("SIPRecVol")
                    Rec.SIPXmtVol = DR.Item("SIPXmtVol")

                    SIPRecs.Add(Rec)
                Next
                ' Set inside the Using only after every row was added; an exception on any row
                ' skips it.
                ReturnVal = True
            End Using

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ReturnVal
        Finally
            ' Runs on both the normal and the exception path; after a failure it removes any rows
            ' added before the error.
            If (ReturnVal = False) Then SIPRecs.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Returns the ReqDialCode of one channel as ExecuteBoolQuery interprets the result. An
    ''' exception also yields False, so False can mean the flag is off or that the lookup failed.
    ''' </summary>
    Public Function SIPChannels_GetReqDialCode(ByVal MacNum As String,
                                               ByVal Channel As Integer) As Boolean

        Dim Cmd As String, ReturnVal As Boolean = False
        Try
            Cmd = "SELECT ReqDialCode " &
                  "FROM SIPCHANNELS " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(Channel=" & Channel & ")"

            ReturnVal = ExecuteBoolQuery(Cmd)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return ReturnVal

    End Function

    ''' <summary>
    ''' Clears both automatic destinations on every channel of the device. The OR limits the update
    ''' to rows with at least one non-empty destination, so a repeated call affects no rows and
    ''' leaves RecsChanged False. The return value only reports whether the command ran without an
    ''' exception.
    ''' </summary>
    Public Function SIPChannels_ResetAutoDest(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET AutoDestination='', SecAutoDestination='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((AutoDestination <> '')" &
                  " OR (SecAutoDestination <> ''))"
            ' Example: if three channels exist and only one has a secondary destination, one row
            ' matches and RecsChanged becomes True; if none has a destination, it stays False.
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Empties BusyMessage on the device's channels that have one, using the same change-only WHERE
    ''' so that RecsChanged reflects real edits.
    ''' </summary>
    Public Function SIPChannels_ResetBusyMessage(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET BusyMessage='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(BusyMessage <> '')"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears the caller-ID name and number. A row with either field set is updated, and both
    ''' fields are blanked on it.
    ''' </summary>
    Public Function SIPChannels_ResetCallerID(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET CIDName='', CIDNumber='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((CIDName <> '')" &
                  " OR (CIDNumber <> ''))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Resets caller ID, both destinations, VOXSilence, RelayTone and VIPChannels in one statement.
    ''' The WHERE has one test per SET field, so a row already holding all reset values is not
    ''' touched and does not count toward RecsChanged. If a field is added to SET without its test
    ''' here, rows that differ only in that field are skipped.
    ''' </summary>
    Public Function SIPChannels_ResetBasicVals(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False

            ' VOXSilence is written with FixBool(False) and matched with BoolCond(..., True), so
            ' only rows where the flag is on count as needing a change.
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET CIDName='', CIDNumber='', AutoDestination='', SecAutoDestination='', " &
                  "VOXSilence=" & FixBool(False) & ", RelayTone='', " &
                  "VIPChannels=0 " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((CIDName <> '') OR (CIDNumber <> '') OR (AutoDestination <> '') OR (SecAutoDestination <> '') OR " &
                   BoolCond("VOXSilence", True) & " OR (RelayTone <> '') OR (VIPChannels <> 0))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns DNSSrv off on channels where it is on; BoolCond supplies the entire condition after
    ''' AND.
    ''' </summary>
    Public Function SIPChannels_ResetDNSSrv(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False

            Cmd = "UPDATE SIPCHANNELS " &
                  "SET DNSSrv=" & FixBool(False) & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  BoolCond("DNSSrv", True)
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes OptionsTimer 0 and KeepAliveTimer 3600. A row matches if either field differs, so a
    ''' row with OptionsTimer 0 but KeepAliveTimer 60 is still updated and sets RecsChanged.
    ''' </summary>
    Public Function SIPChannels_ResetOptTimers(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False

            Cmd = "UPDATE SIPCHANNELS " &
                  "SET OptionsTimer=0, " &
                  "KeepAliveTimer=3600 " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((OptionsTimer <> 0) OR " &
                  "(KeepAliveTimer <> 3600))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets RelayTone to '#' on channels that differ from it, but only when the device has no
    ''' RELAYS row with function 1. The NOT EXISTS subquery depends only on MacNum, not on the
    ''' channel row, so it permits the update for all of the device's channels or for none.
    ''' </summary>
    Public Function SIPChannels_ResetRelayToneUnused(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET RelayTone='#' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                        "(RelayTone <> '#') AND " &
                        "(NOT EXISTS " &
                        "(SELECT R.MacNum FROM RELAYS AS R WHERE (R.MacNum='" & FixString(MacNum) & "') AND " &
                         "(R.[function]=1)))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Clears Realm and OutboundProxy and restores OutboundPort 5060 and OutboundPortTLS 5061, the
    ''' standard SIP ports for plain and TLS transport. Only rows that differ in at least one of
    ''' these fields match.
    ''' </summary>
    Public Function SIPChannels_ResetRegVals(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False

            Cmd = "UPDATE SIPCHANNELS " &
                  "SET Realm='', OutboundProxy='', " &
                  "OutboundPort=5060, " &
                  "OutboundPortTLS=5061 " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((Realm <> '') OR (OutboundProxy <> '') OR " &
                  "(OutboundPort <> 5060) OR " &
                  "(OutboundPortTLS <> 5061))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Empties RelayTone, whereas ResetRelayToneUnused writes '#'. Rows that are already empty are
    ''' skipped.
    ''' </summary>
    Public Function SIPChannels_ResetRelayTone(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET RelayTone='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(RelayTone <> '')"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets RingTimeout to 0 only on rows where it is nonzero, so RecsChanged stays False when
    ''' nothing differs.
    ''' </summary>
    Public Function SIPChannels_ResetRingTimeout(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET RingTimeout=0 " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(RingTimeout <> 0)"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears SecAutoDestination on every channel of the device, whatever the channel number; the
    ''' overload below limits this to the trunk channel or to the other channels.
    ''' </summary>
    Public Function SIPChannels_ResetSecAutoDest(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET SecAutoDestination='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(SecAutoDestination <> '')"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' ForTrunk True matches only Channel equal to SIP_TRUNK_CHANNEL, and False matches every other
    ''' channel. The remaining conditions are the same as in the single-MAC overload.
    ''' </summary>
    Public Function SIPChannels_ResetSecAutoDest(ByVal MacNum As String, ByVal ForTrunk As Boolean,
                                                 ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET SecAutoDestination='' " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(SecAutoDestination <> '') AND " &
                  "(Channel"
            ' The operator is appended right after '(Channel'. The '<>' branch carries its own
            ' spaces and '=' needs none, so both produce valid SQL.
            If ForTrunk Then
                Cmd = Cmd & "="
            Else
                Cmd = Cmd & " <> "
            End If
            Cmd = Cmd & VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL & ")"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the timer reset to all channels: -1 fails the Channel &gt;= 0 test in the full
    ''' overload, so no channel filter is added.
    ''' </summary>
    Public Function SIPChannels_ResetCtrlTimers(ByVal MacNum As String,
                                                 ByVal DevType As Integer,
                                                 ByRef RecsChanged As Boolean) As Boolean

        Return _
            SIPChannels_ResetCtrlTimers(MacNum, DevType, -1, RecsChanged)

    End Function

    ''' <summary>
    ''' Writes the defaults for DevType into IdleTimeout and CallTimer, on all the device's channels
    ''' or, when Channel is 0 or more, on that one channel. Each field's condition comes from
    ''' Build_FieldMatchCond over a value list, and the two conditions are ORed. A row matching
    ''' either condition gets both fields rewritten.
    ''' </summary>
    Public Function SIPChannels_ResetCtrlTimers(ByVal MacNum As String, ByVal DevType As Integer,
                                                ByVal Channel As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False

            ' Both targets come from DEVINFO for the given DevType, so the written values depend
            ' on the device type rather than being fixed in the SQL.
            Dim NewIdleTimeout As Integer = DEVINFO(DevType).DefaultIdleTimeout
            Dim NewCallTimer As Integer = DEVINFO(DevType).DefaultCallTimer
            Dim IdleTimeoutCond As String
            Dim CallTimerCond As String
            Dim IntVals As List(Of Integer)

            'Find when the IdleTimeout value is not invalid --this removes major constraints with device code changes
            IntVals = New List(Of Integer)
            IntVals.Add(NewIdleTimeout)
            ' Example: a default IdleTimeout of 300 gives the list {300, 0}, while a default of 0
            ' gives just {0} and avoids a duplicate entry.
            If (NewIdleTimeout <> 0) Then IntVals.Add(0)
            IdleTimeoutCond = Build_FieldMatchCond("IdleTimeout", IntVals, False)
            'Find when the CallTimer value is not invalid --this removes major constraints with device code changes
            IntVals = New List(Of Integer)
            ' Built the same way as the IdleTimeout list. IntVals is replaced with a new list
            ' rather than cleared, so the first list never receives CallTimer values.
            IntVals.Add(NewCallTimer)
            If (NewCallTimer <> 0) Then IntVals.Add(0)
            CallTimerCond = Build_FieldMatchCond("CallTimer", IntVals, False)

            Cmd = "UPDATE SIPCHANNELS " &
                  "SET IdleTimeout=" & NewIdleTimeout & ", " &
                  "CallTimer=" & NewCallTimer & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(" & IdleTimeoutCond & " OR " &
                  CallTimerCond & ")"
            ' Channel 0 is a valid single channel here; only negative values, such as the -1 from
            ' the shorter overload, update all channels.
            If (Channel >= 0) Then
                ' Appended after the closing parenthesis of the OR group, so the channel test
                ' restricts both timer conditions together.
                Cmd = Cmd & " AND (Channel=" & Channel & ")"
            End If
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function SIPChannels_ResetRegistration(ByVal MacNum As String, ByVal Channel As Integer) As Boolean

        Dim Cmd As String
        ' Starts True and is cleared only by an exception or by SIPServers_DeleteChnl returning
        ' False; the UPDATE's result is ignored.
        Dim ReturnVal As Boolean = True
        Try
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET ProxyAddress='0.0.0.0', ProxyPort=5060, " &
                  "ProxyPortTLS=5061, " &
                  "RegisterProxy=" & FixBool(False) & ", " &
                  "DNSSrv=" & FixBool(False) & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(Channel=" & Channel & ")"
            PerformCommand(Cmd)
            Dim tmpBool As Boolean
            ' Runs even when the UPDATE matched no row. The ByRef flag it fills is discarded in
            ' tmpBool, and only its Boolean result affects ReturnVal.
            If (Not SIPServers_DeleteChnl(MacNum, Channel, tmpBool)) Then ReturnVal = False
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return ReturnVal

    End Function

    ''' <summary>
    ''' Turns ReqDialCode off on every channel of the device where it is on;
    ''' SIPChannels_GetReqDialCode reads this flag for one channel.
    ''' </summary>
    Public Function SIPChannels_ResetReqDialCode(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET ReqDialCode=" & FixBool(False) & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  BoolCond("ReqDialCode", True)
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Zeroes both SIP volumes. A row with only one nonzero volume, such as SIPRecVol 0 and
    ''' SIPXmtVol 3, still matches, and both fields are written.
    ''' </summary>
    Public Function SIPChannels_ResetSIPVolumes(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET SIPRecVol=0, " &
                  "SIPXmtVol=0 " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "((SIPRecVol <> 0) OR " &
                  "(SIPXmtVol <> 0))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns off SRTP and EncryptMedia together. In the filter, the two BoolCond tests are ORed
    ''' inside parentheses, so the MacNum test applies to both.
    ''' </summary>
    Public Function SIPChannels_ResetSRTP(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String
        Dim Filter As String
        Try
            RecsChanged = False
            Filter = "(MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("SRTP", True) & " OR " & BoolCond("EncryptMedia", True) & ")"
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET SRTP=" & FixBool(False) & ", " &
                  "EncryptMedia=" & FixBool(False) & " " &
                  "WHERE " & Filter
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Restores the three TLS port fields to 5061, the standard SIP-over-TLS port, and turns
    ''' ValidateCert off. A single differing field is enough for a row to match.
    ''' </summary>
    Public Function SIPChannels_ResetTLSTransport(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET ProxyPortTLS=5061, " &
                  "SIPPortTLS=5061, " &
                  "OutboundPortTLS=5061, " &
                  "ValidateCert=" & FixBool(False) & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                    "((ProxyPortTLS <> 5061) OR " &
                    "(SIPPortTLS <> 5061) OR " &
                    "(OutboundPortTLS <> 5061) OR " &
                     BoolCond("ValidateCert", True) & ")"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets VIPChannels to 0 where it is nonzero; SIPChannels_ResetBasicVals also clears this field
    ''' alongside others.
    ''' </summary>
    Public Function SIPChannels_ResetVIPChannels(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET VIPChannels=0 WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  "(VIPChannels <> 0)"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns VOXSilence off where it is on; SIPChannels_ResetBasicVals resets this field too, as
    ''' part of its larger update.
    ''' </summary>
    Public Function SIPChannels_ResetVoxSilence(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmd As String
        Try
            RecsChanged = False
            Cmd = "UPDATE SIPCHANNELS " &
                  "SET VOXSilence=" & FixBool(False) & " " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                  BoolCond("VOXSilence", True)
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region 'SIPChannels Table Methods

End Class
