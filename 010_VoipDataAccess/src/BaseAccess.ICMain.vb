' Stores and edits one row of device settings per MacNum in the ICMAIN table. Plain inserts and
' resets run SQL through GetDbCommand or PerformCommand. Upserts and copies load the row into a
' DataTable, edit it, and write it back with a command builder and PerformUpdate.
' ICMain_CopySettings copies only the setting groups the caller selects, and only those the
' destination device type, version and feature set support. Each method catches its own
' exceptions, writes them to Trace and returns False, so callers see failure only through the
' return value.
Imports System.Data.Common
Imports VoipDeviceInfo.DeviceEnums

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Protected Methods, Structs, and Vars"

#End Region

#Region "Fields and Records"
#Region "Table ICMAIN"
    ''' <summary>
    ''' Inserts a new row and returns True only when PerformCommand reports exactly one affected
    ''' row. A duplicate key or any other database error is caught and returns False.
    ''' </summary>
    Public Function ICMain_Add(ByVal Rec As dbICMain) As Boolean
        Dim Res As Boolean
        Try
            Res = False
            ' The question-mark placeholders are positional, so the parameters added below must
            ' stay in the same order as this column list. Adding a column means changing the
            ' column list, the VALUES count and the parameter sequence together.
            Dim Cmd As String =
                "INSERT INTO ICMAIN " &
                "([MacNum], [ICEnabled], [UseServerTime], [RegOverride], [SlpOverride], " &
                "[SlpSrvr], [TftpSrvr], [RegIntervalSec], [CapKeepAlive], " &
                "[ConfigSIP], [RtpTimeout], " &
                "[ICFont], [ICColor], [UsePriorityColor], [HighPriorityLevel], " &
                "[DNSSrvSelected], [DNSPrimarySrvr]) " &
                "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Using Tmr As DbCommand = GetDbCommand(Cmd)
                ' The command is new, so clearing parameters only ensures that the seventeen
                ' values added next are the whole positional set.
                Tmr.Parameters.Clear()
                Tmr.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                Tmr.Parameters.Add(GetDbParameter("@ICEnabled", Rec.ICEnabled))
                Tmr.Parameters.Add(GetDbParameter("@UseServerTime", Rec.UseServerTime))
                Tmr.Parameters.Add(GetDbParameter("@RegOverride", Rec.RegOverride))
                Tmr.Parameters.Add(GetDbParameter("@SlpOverride", Rec.SlpOverride))
                Tmr.Parameters.Add(GetDbParameter("@SlpSrvr", Rec.SlpSrvr))
                Tmr.Parameters.Add(GetDbParameter("@TftpSrvr", Rec.TftpSrvr))
                Tmr.Parameters.Add(GetDbParameter("@RegIntervalSec", Rec.RegIntervalSec))
                Tmr.Parameters.Add(GetDbParameter("@CapKeepAlive", Rec.CapKeepAlive))
                Tmr.Parameters.Add(GetDbParameter("@ConfigSIP", Rec.ConfigSIP))
                Tmr.Parameters.Add(GetDbParameter("@RtpTimeout", Rec.RtpTimeout))
                Tmr.Parameters.Add(GetDbParameter("@ICFont", Rec.ICFont))
                Tmr.Parameters.Add(GetDbParameter("@ICColor", Rec.ICColor))
                Tmr.Parameters.Add(GetDbParameter("@UsePriorityColor", Rec.UsePriorityColor))
                Tmr.Parameters.Add(GetDbParameter("@HighPriorityLevel", Rec.HighPriorityLevel))
                Tmr.Parameters.Add(GetDbParameter("@DNSSrvSelected", Rec.DNSSrvSelected))
                Tmr.Parameters.Add(GetDbParameter("@DNSPrimarySrvr", Rec.DNSPrimarySrvr))
                ' Any count other than one, including zero, leaves Res False.
                If (PerformCommand(Tmr) = 1) Then Res = True
            End Using
            ICMain_Add = Res
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' Res is still False at this point unless the exception came after the count check, so
            ' the caller sees the same result it would have had.
            ICMain_Add = Res
        End Try
    End Function

    ''' <summary>
    ''' Upserts the row for Rec.MacNum. If no row exists, a new one is created with that MacNum.
    ''' Otherwise the existing row has every other column overwritten from Rec. Unlike
    ''' ICMain_CopySettings, nothing is gated by device features or compared before writing.
    ''' </summary>
    Public Function ICMain_AddEdit(ByVal Rec As dbICMain) As Boolean
        Try
            Dim Res As Boolean = True
            ' An empty MacNum returns False before any database access, so no row can be created
            ' with a blank key.
            If (Len(Rec.MacNum) = 0) Then Res = False : GoTo Done
            Dim Cmd As String = "SELECT * FROM ICMAIN WHERE (MacNum='" & FixString(Rec.MacNum) & "')"
            Dim Add As Boolean = False
            Using DT As New DataTable("ICMAIN")
                Using DA As DbDataAdapter = GetDbDataAdapter(Cmd)
                    ' FillSchema copies the column definitions and key from the source into DT
                    ' before Fill. The new row and the assignments below then have the table's
                    ' real types, and the command builder has key information to build its
                    ' commands from.
                    DA.FillSchema(DT, SchemaType.Source)
                    DA.Fill(DT)
                    Dim DR As DataRow
                    ' The key lookup gives zero or one row. Zero rows mean an insert, so MacNum is
                    ' set only on the new row and never rewritten on an existing one.
                    If (DT.Rows.Count = 0) Then
                        Add = True
                        DR = DT.NewRow()
                        DR("MacNum") = Rec.MacNum
                    Else
                        DR = DT.Rows(0)
                    End If
                    DR("ICEnabled") = Rec.ICEnabled
                    DR("UseServerTime") = Rec.UseServerTime
                    DR("RegOverride") = Rec.RegOverride
                    DR("SlpOverride") = Rec.SlpOverride
                    DR("SlpSrvr") = Rec.SlpSrvr
                    DR("TftpSrvr") = Rec.TftpSrvr
                    DR("RegIntervalSec") = Rec.RegIntervalSec
                    DR("CapKeepAlive") = Rec.CapKeepAlive
                    DR("ConfigSIP") = Rec.ConfigSIP
                    DR("RtpTimeout") = Rec.RtpTimeout
                    DR("ICFont") = Rec.ICFont
                    DR("ICColor") = Rec.ICColor
                    DR("UsePriorityColor") = Rec.UsePriorityColor
                    DR("HighPriorityLevel") = Rec.HighPriorityLevel
                    DR("DNSSrvSelected") = Rec.DNSSrvSelected
                    DR("DNSPrimarySrvr") = Rec.DNSPrimarySrvr
                    ' Only the command the case needs is generated: an insert for a new row or an
                    ' update for an existing one. The new row must be added to DT before
                    ' PerformUpdate, or the adapter would have nothing to insert.
                    Using CB As DbCommandBuilder = GetDbCommandBuilder(DA)
                        If (Add) Then
                            DT.Rows.Add(DR)
                            DA.InsertCommand = CB.GetInsertCommand()
                        Else
                            DA.UpdateCommand = CB.GetUpdateCommand()
                        End If
                        PerformUpdate(DA, DT)
                    End Using
                End Using
            End Using
Done:
            ' Res stays True once the update path has run. Only the empty-MacNum check or an
            ' exception makes the result False.
            ICMain_AddEdit = Res
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_AddEdit = False
        End Try
    End Function

    ''' <summary>
    ''' Copies the groups of settings named in CopyItems from MainRec onto the existing row of the
    ''' destination device. Each group is applied only if DEVINFO for the destination's DevType
    ''' reports the feature for FeatSet and version V. RecsChanged reports whether any column really
    ''' changed. AnySkipped reports that a value was withheld because the destination could not
    ''' accept it. The method returns False when inputs are missing, the destination row is absent,
    ''' or the HTTPS-only call fails.
    ''' </summary>
    Public Function ICMain_CopySettings(ByVal MainRec As dbICMain, ByVal DestItem As DataSupport.CopyDestItem, ByVal FeatSet As VoipDeviceInfo.FeatureSet,
                                        ByVal CopyItems As HashSet(Of ItemsToCopy), ByRef RecsChanged As Boolean, ByRef AnySkipped As Boolean) As Boolean
        Try
            Dim Res As Boolean = True
            RecsChanged = False
            AnySkipped = False
            Dim MN As String = DestItem.MacNum
            Dim DT As Integer = DestItem.DevType
            Dim V As Version = DestItem.VersObj

            ' The Res guards short-circuit through AndAlso, so CopyItems.Count is never read when
            ' CopyItems is Nothing.
            If (Res) AndAlso (MainRec Is Nothing) Then Res = False
            If (Res) AndAlso (CopyItems Is Nothing) Then Res = False
            If (Res) AndAlso (CopyItems.Count = 0) Then Res = False

            If (Res) Then
                Dim Cmd As String = "SELECT * FROM ICMAIN WHERE (MacNum='" & FixString(MN) & "')"
                Dim Ret2 As Boolean
                Using DT2 As New DataTable("ICMAIN")
                    Using DA As DbDataAdapter = GetDbDataAdapter(Cmd)
                        DA.FillSchema(DT2, SchemaType.Source)
                        DA.Fill(DT2)
                        ' A missing destination row is not created here. The method returns False,
                        ' and the caller must add the row first, for example through
                        ' ICMain_AddEdit.
                        If (DT2.Rows.Count = 0) Then
                            Res = False
                        Else
                            Dim DR2 As DataRow = DT2.Rows(0)

                            If (CopyItems.Contains(ItemsToCopy.IC_Enabled)) Then
                                ' When the copy turns IC on, the destination's web interface is
                                ' also set not to be HTTPS-only. If that call fails, the result is
                                ' False, but the changed ICEnabled value is still saved below.
                                If (DR2("ICEnabled") <> MainRec.ICEnabled) Then
                                    DR2("ICEnabled") = MainRec.ICEnabled
                                    RecsChanged = True
                                    If (MainRec.ICEnabled) Then
                                        If Not WebInterface_SetHttpsOnly(MN, False, Ret2) Then
                                            Res = False
                                        End If
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.IC_TimeCtrl)) Then
                                ' Time control is copied only to devices that have the
                                ' time-control feature and do not have the NTP-only feature. On an
                                ' NTP-only device the stored value is left as it is.
                                If (Not DEVINFO(DT).IC_NtpOnly.HasFeature(FeatSet, V)) AndAlso
                               (DEVINFO(DT).IC_TimeCtrl.HasFeature(FeatSet, V)) Then
                                    If (DR2("UseServerTime") <> MainRec.UseServerTime) Then
                                        DR2("UseServerTime") = MainRec.UseServerTime
                                        RecsChanged = True
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.SIPRegister)) Then
                                If (DEVINFO(DT).IC_SIPSupport.HasFeature(FeatSet, V)) Then
                                    If (DR2("ConfigSIP") <> MainRec.ConfigSIP) Then
                                        DR2("ConfigSIP") = MainRec.ConfigSIP
                                        RecsChanged = True
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.IC_RtpTimeout)) Then
                                If (DEVINFO(DT).IC_RtpTimeout.HasFeature(FeatSet, V)) Then
                                    If (DR2("RtpTimeout") <> MainRec.RtpTimeout) Then
                                        DR2("RtpTimeout") = MainRec.RtpTimeout
                                        RecsChanged = True
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.IC_Servers)) Then
                                ' Devices with manual server entry receive the master's server
                                ' settings directly. Devices with only SNMP traps instead get
                                ' their override flags derived from their own IC server list.
                                If (DEVINFO(DT).IC_Manual.HasFeature(FeatSet, V)) Then
                                    Dim DnsSrv As Boolean = DEVINFO(DT).IC_DNSSrv.HasFeature(FeatSet, V)
                                    ' If the master uses DNS SRV and the destination cannot, the
                                    ' whole manual server group is skipped and flagged rather than
                                    ' copied in part.
                                    If (MainRec.DNSSrvSelected And Not DnsSrv) Then
                                        AnySkipped = True
                                    Else
                                        If (DR2("DNSSrvSelected") <> MainRec.DNSSrvSelected) Then
                                            DR2("DNSSrvSelected") = MainRec.DNSSrvSelected
                                            RecsChanged = True
                                        End If
                                        If (DR2("RegOverride") <> MainRec.RegOverride) Then
                                            DR2("RegOverride") = MainRec.RegOverride
                                            RecsChanged = True
                                        End If
                                        If (DR2("SlpOverride") <> MainRec.SlpOverride) Then
                                            DR2("SlpOverride") = MainRec.SlpOverride
                                            RecsChanged = True
                                        End If
                                        ' The primary DNS server is copied when the master's value
                                        ' is blank, which clears it, or when the destination
                                        ' supports DNS SRV. For example, a master value of "srv"
                                        ' with no DNS SRV support leaves the destination's value
                                        ' unchanged.
                                        If (String.IsNullOrWhiteSpace(MainRec.DNSPrimarySrvr)) Or (DnsSrv) Then
                                            ' StrComp with default options compares in binary
                                            ' mode, so a change in letter case alone counts as a
                                            ' change and is written.
                                            If (StrComp(CType(DR2("DNSPrimarySrvr"), String), MainRec.DNSPrimarySrvr) <> 0) Then
                                                DR2("DNSPrimarySrvr") = MainRec.DNSPrimarySrvr
                                                RecsChanged = True
                                            End If
                                        End If
                                        If (StrComp(CType(DR2("SlpSrvr"), String), MainRec.SlpSrvr) <> 0) Then
                                            DR2("SlpSrvr") = MainRec.SlpSrvr
                                            RecsChanged = True
                                        End If
                                        If (StrComp(CType(DR2("TftpSrvr"), String), MainRec.TftpSrvr) <> 0) Then
                                            DR2("TftpSrvr") = MainRec.TftpSrvr
                                            RecsChanged = True
                                        End If
                                        If (DR2("RegIntervalSec") <> MainRec.RegIntervalSec) Then
                                            DR2("RegIntervalSec") = MainRec.RegIntervalSec
                                            RecsChanged = True
                                        End If
                                        If (DR2("CapKeepAlive") <> MainRec.CapKeepAlive) Then
                                            DR2("CapKeepAlive") = MainRec.CapKeepAlive
                                            RecsChanged = True
                                        End If
                                    End If
                                ElseIf (DEVINFO(DT).IC_SnmpTraps.HasFeature(FeatSet, V)) Then
                                    ' RegOverride becomes True exactly when the destination has at
                                    ' least one IC server. In that case DNS SRV and SLP overrides
                                    ' are switched off, so the explicit servers are the only
                                    ' source.
                                    Dim Servs As Boolean = (ICServers_GetNumServers(MN) > 0)
                                    If (DR2("RegOverride") <> Servs) Then
                                        DR2("RegOverride") = Servs
                                        RecsChanged = True
                                    End If
                                    If (Servs) Then
                                        If (CBool(DR2("DNSSrvSelected"))) Then
                                            DR2("DNSSrvSelected") = False
                                            RecsChanged = True
                                        End If
                                        If (CBool(DR2("SlpOverride"))) Then
                                            DR2("SlpOverride") = False
                                            RecsChanged = True
                                        End If
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.IC_SignFontColor)) Then
                                If (DEVINFO(DT).Allow_IC_SignFontColor(FeatSet, V)) Then
                                    If (DR2("ICFont") <> MainRec.ICFont) Then
                                        DR2("ICFont") = MainRec.ICFont
                                        RecsChanged = True
                                    End If
                                    If (DR2("ICColor") <> MainRec.ICColor) Then
                                        ' The font is always copied when allowed. The color is
                                        ' copied only if it appears in the feature set's list of
                                        ' text color values. Otherwise it is left unchanged and
                                        ' AnySkipped is set.
                                        If (FeatSet.GetFeatStringValues(FeatureTypes.FeatStrVal_ColorIcText).Contains(MainRec.ICColor)) Then
                                            DR2("ICColor") = MainRec.ICColor
                                            RecsChanged = True
                                        Else
                                            AnySkipped = True
                                        End If
                                    End If
                                End If
                            End If

                            If (CopyItems.Contains(ItemsToCopy.IC_ColorPriority)) Then
                                If (DEVINFO(DT).Allow_IC_ColorPriority(FeatSet, V)) Then
                                    If (DR2("UsePriorityColor") <> MainRec.UsePriorityColor) Then
                                        DR2("UsePriorityColor") = MainRec.UsePriorityColor
                                        RecsChanged = True
                                    End If
                                    If (DR2("HighPriorityLevel") <> MainRec.HighPriorityLevel) Then
                                        DR2("HighPriorityLevel") = MainRec.HighPriorityLevel
                                        RecsChanged = True
                                    End If
                                End If
                            End If

                            ' The database is written only when a compare found a difference, so
                            ' an unchanged copy does not touch the row.
                            If (RecsChanged) Then
                                Using CB As DbCommandBuilder = GetDbCommandBuilder(DA)
                                    DA.UpdateCommand = CB.GetUpdateCommand()
                                    PerformUpdate(DA, DT2)
                                End Using
                            End If

                        End If
                    End Using
                End Using
            End If

            ICMain_CopySettings = Res
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_CopySettings = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without error, even if no row matched. RecsChanged
    ''' tells the caller whether a row was actually removed.
    ''' </summary>
    Public Function ICMain_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim Cmd As String = "DELETE FROM ICMAIN WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True
            ICMain_Delete = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_Delete = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one row has this MacNum. A query error is traced and treated as
    ''' not existing.
    ''' </summary>
    Public Function ICMain_Exists(ByVal MacNum As String) As Boolean
        Dim Res As Boolean = False
        Try
            Dim Cmd As String = "SELECT COUNT(*) FROM ICMAIN WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(Cmd) > 0) Then Res = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Loads every row into a new dictionary keyed by MacNum, replacing whatever Recs referred to.
    ''' A NULL column value makes its CStr, CInt or CBool conversion throw, and so does a duplicate
    ''' MacNum key. Either case returns False with Recs holding only the rows read so far.
    ''' </summary>
    Public Function ICMain_GetAll(ByRef Recs As Dictionary(Of String, dbICMain)) As Boolean
        Try
            Recs = New Dictionary(Of String, dbICMain)
            Dim Cmd As String = "SELECT * FROM ICMAIN ORDER BY MacNum"
            Using DT As DataTable = FillDataTable("ICMAIN", Cmd)
                For Each DR As DataRow In DT.Rows
                    Dim MacNum As String = CStr(DR("MacNum"))
                    Dim R As New dbICMain
                    R.MacNum = MacNum
                    R.ICEnabled = CBool(DR("ICEnabled"))
                    R.UseServerTime = CBool(DR("UseServerTime"))
                    R.RegOverride = CBool(DR("RegOverride"))
                    R.SlpOverride = CBool(DR("SlpOverride"))
                    R.SlpSrvr = CStr(DR("SlpSrvr"))
                    R.TftpSrvr = CStr(DR("TftpSrvr"))
                    R.RegIntervalSec = CInt(DR("RegIntervalSec"))
                    R.CapKeepAlive = CInt(DR("CapKeepAlive"))
                    R.ConfigSIP = CBool(DR("ConfigSIP"))
                    R.RtpTimeout = CInt(DR("RtpTimeout"))
                    R.ICFont = CInt(DR("ICFont"))
                    R.ICColor = CInt(DR("ICColor"))
                    R.UsePriorityColor = CBool(DR("UsePriorityColor"))
                    R.HighPriorityLevel = CInt(DR("HighPriorityLevel"))
                    R.DNSSrvSelected = CBool(DR("DNSSrvSelected"))
                    R.DNSPrimarySrvr = CStr(DR("DNSPrimarySrvr"))
                    Recs.Add(MacNum, R)
                Next
            End Using
            ICMain_GetAll = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_GetAll = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the ConfigSIP flag for one device. A query error is traced and gives False.
    ''' </summary>
    Public Function ICMain_GetConfigSIP(ByVal MacNum As String) As Boolean
        Dim Res As Boolean = False
        Try
            Dim Cmd As String = "SELECT ConfigSIP FROM ICMAIN WHERE MacNum='" & FixString(MacNum) & "'"
            Res = ExecuteBoolQuery(Cmd)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Reads the ICEnabled flag for one device. As with ConfigSIP, an error is traced and gives
    ''' False.
    ''' </summary>
    Public Function ICMain_GetICEnabled(ByVal MacNum As String) As Boolean
        Dim Res As Boolean = False
        Try
            Dim Cmd As String = "SELECT ICEnabled FROM ICMAIN WHERE MacNum='" & FixString(MacNum) & "'"
            Res = ExecuteBoolQuery(Cmd)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Fills Rec from the row for MacNum and returns True. When no row exists, Rec is left exactly
    ''' as the caller passed it and the result is False.
    ''' </summary>
    Public Function ICMain_GetItem(ByVal MacNum As String, ByRef Rec As dbICMain) As Boolean
        Dim Res As Boolean
        Try
            Res = False
            Dim Cmd As String = "SELECT * FROM ICMAIN WHERE (MacNum='" & FixString(MacNum) & "')"
            Using DT As DataTable = FillDataTable("ICMAIN", Cmd)
                If (DT.Rows.Count > 0) Then
                    Dim DR As DataRow = DT.Rows(0)
                    Rec = New dbICMain
                    Rec.MacNum = CStr(DR("MacNum"))
                    Rec.ICEnabled = CBool(DR("ICEnabled"))
                    Rec.UseServerTime = CBool(DR("UseServerTime"))
                    Rec.RegOverride = CBool(DR("RegOverride"))
                    Rec.SlpOverride = CBool(DR("SlpOverride"))
                    Rec.SlpSrvr = CStr(DR("SlpSrvr"))
                    Rec.TftpSrvr = CStr(DR("TftpSrvr"))
                    Rec.RegIntervalSec = CInt(DR("RegIntervalSec"))
                    Rec.CapKeepAlive = CInt(DR("CapKeepAlive"))
                    Rec.ConfigSIP = CBool(DR("ConfigSIP"))
                    Rec.RtpTimeout = CInt(DR("RtpTimeout"))
                    Rec.ICFont = CInt(DR("ICFont"))
                    Rec.ICColor = CInt(DR("ICColor"))
                    Rec.UsePriorityColor = CBool(DR("UsePriorityColor"))
                    Rec.HighPriorityLevel = CInt(DR("HighPriorityLevel"))
                    Rec.DNSSrvSelected = CBool(DR("DNSSrvSelected"))
                    Rec.DNSPrimarySrvr = CStr(DR("DNSPrimarySrvr"))
                    Res = True
                End If
            End Using
            ICMain_GetItem = Res
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_GetItem = Res
        End Try
    End Function

    ''' <summary>
    ''' The WHERE clause matches only a row whose ConfigSIP is currently set. The affected-row count
    ''' is therefore zero when it was already off, and RecsChanged becomes True only for a real
    ''' change.
    ''' </summary>
    Public Function ICMain_ResetConfigSIP(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim Cmd As String = "UPDATE ICMAIN SET ConfigSIP=" & FixBool(False) &
                " WHERE " & BoolCond("ConfigSIP", True) & " AND (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True
            ICMain_ResetConfigSIP = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_ResetConfigSIP = False
        End Try
    End Function

    ''' <summary>
    ''' Clears DNS SRV selection and the primary DNS server together. The row is matched only if
    ''' either one is set, so RecsChanged reflects an actual change.
    ''' </summary>
    Public Function ICMain_ResetDNSSrv(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim Cmd As String = "UPDATE ICMAIN SET DNSSrvSelected=" & FixBool(False) &
                ", DNSPrimarySrvr='' WHERE (MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("DNSSrvSelected", True) &
                " OR (DNSPrimarySrvr <> ''))"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True
            ICMain_ResetDNSSrv = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_ResetDNSSrv = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the manual server settings to blanks, off flags and the default registration
    ''' interval and keep-alive. KeepTrapSettings leaves RegOverride out of both the SET list and
    ''' the WHERE test.
    ''' </summary>
    Public Function ICMain_ResetManualValues(ByVal MacNum As String, ByVal KeepTrapSettings As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim Cmd As String = "UPDATE ICMAIN SET SlpOverride=" & FixBool(False) & ", DNSSrvSelected=" & FixBool(False) &
                ", SlpSrvr='', TftpSrvr='', DNSPrimarySrvr='', RegIntervalSec=" & VoipDeviceInfo.DefaultConstants.DEF_IC_REG_INTERVAL & ", CapKeepAlive=" & VoipDeviceInfo.DefaultConstants.DEF_IC_KEEP_ALIVE
            If Not (KeepTrapSettings) Then
                Cmd = Cmd & ", RegOverride=" & FixBool(False)
            End If
            ' The condition lists every column the SET clause changes, so an already-default row
            ' is not matched and RecsChanged stays False. For example, with KeepTrapSettings True,
            ' a row that differs only in having RegOverride set is not updated. With it False,
            ' that row is updated.
            Cmd = Cmd & " WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                "(" & BoolCond("SlpOverride", True) & " OR " & BoolCond("DNSSrvSelected", True) & " OR (SlpSrvr <> '') " &
                "OR (TftpSrvr <> '') OR (DNSPrimarySrvr <> '') " &
                "OR (RegIntervalSec <> " & VoipDeviceInfo.DefaultConstants.DEF_IC_REG_INTERVAL & ") OR (CapKeepAlive <> " & VoipDeviceInfo.DefaultConstants.DEF_IC_KEEP_ALIVE & ")"
            If Not (KeepTrapSettings) Then
                Cmd = Cmd & " OR " & BoolCond("RegOverride", True)
            End If
            ' Closes the parenthesis opened before the OR chain, after the optional RegOverride
            ' test has been added.
            Cmd = Cmd & ")"
            If (PerformCommand(Cmd) > 0) Then RecsChanged = True
            ICMain_ResetManualValues = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ICMain_ResetManualValues = False
        End Try
    End Function

#End Region

#End Region


End Class
