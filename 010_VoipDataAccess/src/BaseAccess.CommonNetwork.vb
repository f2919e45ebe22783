' Keeps each device's NETWORK row, keyed by MacNum, plus a few BOXES columns, in step with the
' device by building SQL text and running it through PerformCommand, FillDataTable and
' ExecuteIntQuery. DHCP and IP settings move through three stages: Edit values are written by the
' edit methods, copied to File values by Network_UpdateFileData, and compared against Orig values
' and the BOXES address by Network_RefreshBoxAfterReset. The private Sync helpers fill blank, zero
' or placeholder values across all rows from the one value the other rows agree on, or else from a
' default. Most update methods either need the command to report exactly 1 or add an inequality
' guard to the WHERE clause so that RecsChanged reports a real change. Every method catches
' exceptions, traces them and returns False.
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "Public Methods"

  ''' <summary>
  ''' Reconciles a box after a reset. It returns True unless one of its UPDATE commands reports 0.
  ''' If the box has no joined BOXES/NETWORK row, nothing is changed, the result is True and
  ''' MustVerify stays False.
  ''' </summary>
  Public Function Network_RefreshBoxAfterReset(ByVal MacNum As String, ByRef MustVerify As Boolean) As Boolean
    Try
      Dim TempVal As Boolean = True
      ' MustVerify is cleared first, so callers see False whenever the DHCP branch below does not
      ' complete.
      MustVerify = False
      Dim MyMacNum As String = FixString(MacNum)
      ' The inner join returns a row only when the MAC exists in both BOXES and NETWORK.
      Dim Query As String = "SELECT B.IPAddress, N.OrigDHCP, N.FileDHCP, N.FileIP FROM BOXES AS B INNER JOIN NETWORK AS N ON (B.MacNum=N.MacNum) WHERE (B.MacNum='" & MyMacNum & "')"
      Using Recs As DataTable = FillDataTable("NETWORK", Query)
        If Recs.Rows.Count > 0 Then
          Dim Row As DataRow = Recs.Rows(0)
          ' CType on a DBNull column throws here. The catch then returns False before any UPDATE
          ' runs.
          Dim CurIP As String = CType(Row("IPAddress"), String)
          Dim OrigDHCP As Boolean = CType(Row("OrigDHCP"), Boolean)
          Dim FileDHCP As Boolean = CType(Row("FileDHCP"), Boolean)
          Dim FileIP As String = CType(Row("FileIP"), String)
          ' The file settings say DHCP. Work is needed only when OrigDHCP is not yet True: mark it
          ' True and clear WasVerified so the box must be verified again.
          If FileDHCP = True Then
            If OrigDHCP <> True Then
              Query = "UPDATE NETWORK SET OrigDHCP=" & FixBool(True) & " WHERE (MacNum='" & MyMacNum & "')"
              ' A failed OrigDHCP update records the failure but does not stop the WasVerified
              ' update.
              If PerformCommand(Query) = 0 Then TempVal = False
              Query = "UPDATE BOXES SET WasVerified=" & FixBool(False) & " WHERE (MacNum='" & MyMacNum & "')"
              If PerformCommand(Query) = 0 Then
                TempVal = False
              Else
                ' MustVerify is raised only when the WasVerified update reports a non-zero result,
                ' so the caller verifies only boxes that were actually flagged.
                MustVerify = True
              End If
            End If
          Else
            If StrComp(CurIP, FileIP, vbBinaryCompare) <> 0 Then
              'IP address changed, update the database
              Query = "UPDATE BOXES SET IPAddress='" & FixString(FileIP) & "' WHERE (MacNum='" & MyMacNum & "')"
              If PerformCommand(Query) = 0 Then TempVal = False
            End If
            ' Clearing OrigDHCP lets a later switch back to DHCP be detected again by the branch
            ' above.
            If OrigDHCP = True Then
              Query = "UPDATE NETWORK SET OrigDHCP=" & FixBool(False) & " WHERE (MacNum='" & MyMacNum & "')"
              If PerformCommand(Query) = 0 Then TempVal = False
            End If
          End If
        End If
      End Using
      Return TempVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Clears the DHCP fallback address, mask and gateway, and restores the default timeout. The
  ''' WHERE guard skips rows already in that state, so RecsChanged is True only when something
  ''' really changed. The result is True even when no row matched MacNum.
  ''' </summary>
  Public Function Network_ResetDhcpFallback(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      Dim Query As String = "UPDATE NETWORK SET DefaultIP='', DefaultNM='', DefaultGW='', DHCPTimeout=" & DefaultConstants.DEF_NET_DHCP_TIMEOUT & _
        " WHERE (MacNum='" & FixString(MacNum) & "') AND ((DefaultIP <> '') OR (DefaultNM <> '') OR (DefaultGW <> '') OR (DHCPTimeout <> " & DefaultConstants.DEF_NET_DHCP_TIMEOUT & "))"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Private Function Network_SyncGlobalAddress(ByVal FieldName As String, ByVal DefaultValue As String) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "SELECT COUNT(*) FROM NETWORK WHERE (" & FieldName & "='') OR (" & FieldName & "='0.0.0.0')"
      ' No blank rows means there is nothing to fill, and the result is True.
      If ExecuteIntQuery(Query) = 0 Then
        'nothing to do
        RetVal = True
      Else
        'see how many the others have
        Query = "SELECT DISTINCT " & FieldName & " FROM NETWORK WHERE (" & FieldName & " <> '') AND (" & FieldName & " <> '0.0.0.0')"
        Using Recs As DataTable = FillDataTable("NETWORK", Query)
          Dim FixValue As String = DefaultValue
          If Recs.Rows.Count = 1 Then FixValue = CType(Recs.Rows(0)(FieldName), String)
          Query = "UPDATE NETWORK SET " & FieldName & "='" & FixValue & "' WHERE (" & FieldName & "='') OR (" & FieldName & "='0.0.0.0')"
          ' The count returned by this update is not checked; once the command runs, the result is
          ' True.
          PerformCommand(Query)
          RetVal = True
        End Using
      End If
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The port form of the address sync, where 0 marks an empty port. A single agreed value outside
  ''' 1024–65535 is replaced by DefaultValue. Example: if every filled row has 80, the empty rows
  ''' get DefaultValue, not 80.
  ''' </summary>
  Private Function Network_SyncGlobalPort(ByVal FieldName As String, ByVal DefaultValue As Integer) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "SELECT COUNT(*) FROM NETWORK WHERE (" & FieldName & "=0)"
      If ExecuteIntQuery(Query) = 0 Then
        'nothing to do
        RetVal = True
      Else
        'see how many the others have
        Query = "SELECT DISTINCT " & FieldName & " FROM NETWORK WHERE (" & FieldName & " <> 0)"
        Using Recs As DataTable = FillDataTable("NETWORK", Query)
          Dim FixValue As Integer = DefaultValue
          If Recs.Rows.Count = 1 Then
            FixValue = CType(Recs.Rows(0)(FieldName), Integer)
            ' Only the single agreed value is range-checked. DefaultValue is written as given.
            If (FixValue < 1024) Or (FixValue > 65535) Then FixValue = DefaultValue
          End If
          Query = "UPDATE NETWORK SET " & FieldName & "=" & FixValue & " WHERE " & FieldName & "=0"
          PerformCommand(Query)
          RetVal = True
        End Using
      End If
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Replaces every TOSBits holding the TOS_DUMMY placeholder. It uses the value from
  ''' Network_GetActiveTOS when that value lies in 0–255 and is a defined DSCP_Bytes member, and
  ''' DEF_TOS_BITS otherwise.
  ''' </summary>
  Private Function Network_SyncTOSBits() As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "SELECT COUNT(*) FROM NETWORK WHERE (TOSBits=" & DeviceConstants.TOS_DUMMY & ")"
      If ExecuteIntQuery(Query) = 0 Then
        'nothing to do
        RetVal = True
      Else
        'use code to get best default value
        Dim FixValue As Integer = Network_GetActiveTOS()
        'if out of range or not a valid value, use the default value
        If (FixValue < 0) Or (FixValue > 255) Then
          ' Checking the range first means values such as -1 or 300 go straight to the default
          ' without being looked up in DSCP_Bytes.
          FixValue = DefaultConstants.DEF_TOS_BITS
        Else
          If Not [Enum].IsDefined(GetType(DSCP_Bytes), FixValue) Then FixValue = DefaultConstants.DEF_TOS_BITS
        End If
        Query = "UPDATE NETWORK SET TOSBits=" & FixValue & " WHERE TOSBits=" & DeviceConstants.TOS_DUMMY
        PerformCommand(Query)
        RetVal = True
      End If
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  'ThirdPartyNetDevices - BEGIN
  Public Function Network_UpdateBeacon(ByVal MacNum As String, ByVal Beacon As Boolean) As Boolean
    ' Sets the Beacon flag with no change guard. It reports success only when the command returns
    ' exactly 1, so an unknown MacNum gives False.
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "UPDATE NETWORK SET Beacon=" & FixBool(Beacon) & " WHERE MacNum='" & FixString(MacNum) & "'"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function
  'ThirdPartyNetDevices - END

  Public Function Network_UpdateBoxData(ByVal NetRec As dbNetwork, ByVal AllowNetChange As Boolean) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "UPDATE NETWORK SET "
      ' With AllowNetChange False, the DHCP, IP, mask, gateway and DNS columns are left untouched.
      ' The trailing ", " is needed because the syslog assignments always follow. Only EditIP and
      ' NetMask pass through EnsureIPData; gateway and DNS go through FixString only.
      If AllowNetChange = True Then
        Query = Query & "EditDHCP=" & FixBool(NetRec.EditDHCP) & ", EditIP='" & EnsureIPData(NetRec.EditIP) & "', netmask='" & EnsureIPData(NetRec.NetMask) & "', gateway='" & FixString(NetRec.Gateway) & "', dns1='" & FixString(NetRec.DNS1) & "', dns2='" & FixString(NetRec.DNS2) & "', "
      End If
      Query = Query & "syslogd=" & FixBool(NetRec.SysLogD) & ", syslogdip='" & FixString(NetRec.SysLogDIP) & "', syslogdport=" & NetRec.SysLogDPort & ", syslogdtransport=" & NetRec.SyslogDTransport & ", Beacon=" & FixBool(NetRec.Beacon) & ", " & _
                      "StunServer='" & FixString(NetRec.StunServer) & "', SIPExternIP='" & FixString(NetRec.SIPExternIP) & "', LLMNR=" & FixBool(NetRec.LLMNR) & _
                      " WHERE MacNum='" & FixString(NetRec.MacNum) & "'"
      ' A result other than exactly 1, such as an unknown MAC, gives False.
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Promotes the Edit stage to the File stage within the same row. Network_RefreshBoxAfterReset
  ''' later reads FileDHCP and FileIP, so Edit changes take effect there only after this call.
  ''' </summary>
  Public Function Network_UpdateFileData(ByVal MacNum As String) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "UPDATE NETWORK SET FileDHCP=EditDHCP, FileIP=EditIP WHERE MacNum='" & FixString(MacNum) & "'"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Builds one SET list from the requested address/port groups and issues a single UPDATE. A
  ''' Nothing or empty list, or a list whose items match no Case, runs no command and returns False.
  ''' Example: {V1Ctl, Debug} yields "v1ctlport=…, v1mcast='…', debugport=…, debugsecport=…,
  ''' debugmcast='…'". A group listed twice is assigned twice with the same values.
  ''' </summary>
  Public Function Network_UpdateAddrPorts(ByVal NetRec As dbNetwork, ByVal UpdateItems As List(Of NetAddrTypes)) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = ""
      If (Not UpdateItems Is Nothing) Then
        If UpdateItems.Count > 0 Then
          Dim I As Integer
          Dim TempVal As String
          For I = 0 To UpdateItems.Count - 1
            TempVal = ""
            Select Case UpdateItems(I)
              Case NetAddrTypes.V1Ctl
                TempVal = "v1ctlport=" & NetRec.V1CtlPort & ", v1mcast='" & EnsureIPData(NetRec.V1Mcast) & "'"
              Case NetAddrTypes.V2Ctl
                TempVal = "v2ctlport=" & NetRec.V2CtlPort & ", v2ctlmcast='" & EnsureIPData(NetRec.V2CtlMcast) & "'"
              Case NetAddrTypes.V2Audio
                TempVal = "v2audioport=" & NetRec.V2AudioPort & ", v2audiomcast='" & EnsureIPData(NetRec.V2AudioMcast) & "'"
              Case NetAddrTypes.Setup
                TempVal = "setupport=" & NetRec.SetupPort & ", secsetupport=" & NetRec.SecSetupPort & ", RouterPort=" & NetRec.RouterPort & ", setupmcast='" & EnsureIPData(NetRec.SetupMcast) & "'"
              Case NetAddrTypes.Debug
                TempVal = "debugport=" & NetRec.DebugPort & ", debugsecport=" & NetRec.DebugSecPort & ", debugmcast='" & EnsureIPData(NetRec.DebugMcast) & "'"
            End Select
            ' Empty fragments are skipped, and a separator is added only between fragments, so the
            ' SET list never begins or ends with a comma.
            If Len(TempVal) > 0 Then
              If Len(Query) = 0 Then
                Query = TempVal
              Else
                Query = Query & ", " & TempVal
              End If
            End If
          Next I
          If Len(Query) > 0 Then
            Query = "UPDATE NETWORK SET " & Query & " WHERE MacNum='" & FixString(NetRec.MacNum) & "'"
            If PerformCommand(Query) = 1 Then RetVal = True
          End If
        End If
      End If
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Writes only the Edit-stage DHCP flag and IP plus the shared mask, gateway and DNS columns.
  ''' File and Orig values keep their old contents until Network_UpdateFileData runs.
  ''' </summary>
  Public Function Network_UpdateBasicEdit(ByVal NetRec As dbNetwork) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "UPDATE NETWORK SET EditDHCP=" & FixBool(NetRec.EditDHCP) & ", EditIP='" & EnsureIPData(NetRec.EditIP) & "', netmask='" & EnsureIPData(NetRec.NetMask) & "', gateway='" & FixString(NetRec.Gateway) & "', dns1='" & FixString(NetRec.DNS1) & "', dns2='" & FixString(NetRec.DNS2) & "' WHERE (MacNum='" & FixString(NetRec.MacNum) & "')"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Writes the same DHCP flag to the Orig, File and Edit stages and the same IP to FileIP and
  ''' EditIP. A later Network_RefreshBoxAfterReset therefore finds no pending DHCP switch, though it
  ''' still compares FileIP with BOXES.IPAddress.
  ''' </summary>
  Public Function Network_UpdateBasicFull(ByVal MacNum As String, ByVal DHCP As Boolean, ByVal IPAddr As String, ByVal NetMask As String, ByVal Gateway As String, ByVal DNS1 As String, ByVal DNS2 As String) As Boolean
    Try
      Dim RetVal As Boolean = False
      IPAddr = EnsureIPData(IPAddr)
      NetMask = EnsureIPData(NetMask)
      Dim Query As String = "UPDATE NETWORK SET OrigDHCP=" & FixBool(DHCP) & ", FileDHCP=" & FixBool(DHCP) & ", EditDHCP=" & FixBool(DHCP) & ", FileIP='" & IPAddr & "', EditIP='" & IPAddr & "', netmask='" & NetMask & "', gateway='" & FixString(Gateway) & "', dns1='" & FixString(DNS1) & "', dns2='" & FixString(DNS2) & "' WHERE (MacNum='" & FixString(MacNum) & "')"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Sets the DHCP fallback values unconditionally and needs the command to return exactly 1.
  ''' Network_ResetDhcpFallback undoes this.
  ''' </summary>
  Public Function Network_UpdateDhcpFallback(ByVal MacNum As String, ByVal IPAddr As String, ByVal NetMask As String, ByVal Gateway As String, ByVal DHCPTimeout As Integer) As Boolean
    Try
      Dim RetVal As Boolean = False
      Dim Query As String = "UPDATE NETWORK SET DefaultIP='" & FixString(IPAddr) & "', DefaultNM='" & FixString(NetMask) & "', DefaultGW='" & FixString(Gateway) & "', DHCPTimeout=" & DHCPTimeout & " WHERE (MacNum='" & FixString(MacNum) & "')"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The guard updates only a row whose timeout differs, so RecsChanged means the stored value
  ''' really changed. The result is True even if the MAC matched nothing.
  ''' </summary>
  Public Function Network_UpdateDhcpTimeout(ByVal MacNum As String, ByVal Timeout As Integer, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      Dim Query As String = "UPDATE NETWORK SET DHCPTimeout=" & Timeout & " WHERE (MacNum='" & FixString(MacNum) & "') AND (DHCPTimeout <> " & Timeout & ")"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateLLMNR(ByVal MacNum As String, ByVal value As Boolean, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      ' BoolCond is given the inverse of value, so only a row still set the other way is updated
      ' and counted in RecsChanged.
      Dim Query As String = "UPDATE NETWORK SET LLMNR=" & FixBool(value) & _
        " WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("LLMNR", Not value)
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateNtpOrder(ByVal MacNum As String, ByVal NtpOrder As Integer, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      ' Same change-guard pattern as the timeout update: an equal NtpOrder matches no row and
      ' leaves RecsChanged False.
      Dim Query As String = "UPDATE NETWORK SET NtpOrder=" & NtpOrder & " WHERE (MacNum='" & FixString(MacNum) & "') AND (NtpOrder <> " & NtpOrder & ")"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateSIPExternIP(ByVal MacNum As String, ByVal SIPExternIP As String, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      Dim MySIPExternIP As String = FixString(SIPExternIP)
      ' The already-escaped value is used in both SET and the guard, so the comparison matches
      ' what would be stored.
      Dim Query As String = "UPDATE NETWORK SET SIPExternIP='" & MySIPExternIP & "' WHERE (MacNum='" & FixString(MacNum) & "') AND (SIPExternIP <> '" & MySIPExternIP & "')"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateStunServer(ByVal MacNum As String, ByVal StunServer As String, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      Dim MyStunServer As String = FixString(StunServer)
      ' Uses the same escaped-value guard as the SIP external IP update, so rewriting an unchanged
      ' server leaves RecsChanged False.
      Dim Query As String = "UPDATE NETWORK SET StunServer='" & MyStunServer & "' WHERE (MacNum='" & FixString(MacNum) & "') AND (StunServer <> '" & MyStunServer & "')"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateSyslogData(ByVal Rec As dbNetwork, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      ' All four syslog columns are rewritten together when any one of them differs from Rec. If
      ' none differs, the row is left alone and RecsChanged stays False.
      Dim Query As String = "UPDATE NETWORK SET syslogd=" & FixBool(Rec.SysLogD) & ", syslogdip='" & FixString(Rec.SysLogDIP) & "', syslogdport=" & Rec.SysLogDPort & ", syslogdtransport=" & Rec.SyslogDTransport & _
                            " WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND (" & BoolCond("syslogd", Not Rec.SysLogD) & " OR (syslogdip <> '" & FixString(Rec.SysLogDIP) & "') OR (syslogdport <> " & Rec.SysLogDPort & ") OR (syslogdtransport <> " & Rec.SyslogDTransport & "))"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateSyslogTcp(ByVal Rec As dbNetwork, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      ' Only port and transport are compared and written; the enable flag and the syslog IP are
      ' left as stored.
      Dim Query As String = "UPDATE NETWORK SET syslogdport=" & Rec.SysLogDPort & ", syslogdtransport=" & Rec.SyslogDTransport & _
                            " WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND ((syslogdport <> " & Rec.SysLogDPort & ") OR (syslogdtransport <> " & Rec.SyslogDTransport & "))"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateTimeServer(ByVal MacNum As String, ByVal TimeServer As String) As Boolean
    Try
      Dim TempVal As Boolean = False
      ' Discards the change flag from the three-argument overload. If that call throws, the catch
      ' has no Return, so the function returns Boolean's default, False.
      Return Network_UpdateTimeServer(MacNum, TimeServer, TempVal)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Function

  Public Function Network_UpdateTimeServer(ByVal MacNum As String, ByVal TimeServer As String, ByRef RecsChanged As Boolean) As Boolean
    Try
      RecsChanged = False
      Dim FixPath As String = FixString(TimeServer)
      ' TimeServer is escaped once and reused in the guard, so an unchanged server leaves
      ' RecsChanged False.
      Dim Query As String = "UPDATE NETWORK SET TimeServer='" & FixPath & "' WHERE (MacNum='" & FixString(MacNum) & "') AND (TimeServer <> '" & FixPath & "')"
      If PerformCommand(Query) > 0 Then RecsChanged = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  Public Function Network_UpdateTOSBits(ByVal MacNum As String, ByVal TOSBits As Integer) As Boolean
    Try
      Dim RetVal As Boolean = False
      ' Writes TOSBits exactly as passed. The 0–255 and DSCP_Bytes checks used by
      ' Network_SyncTOSBits are not applied here. The command must return exactly 1 for True.
      Dim Query As String = "UPDATE NETWORK SET TOSBits=" & TOSBits & " WHERE MacNum='" & FixString(MacNum) & "'"
      If PerformCommand(Query) = 1 Then RetVal = True
      Return RetVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

#End Region 'Public Methods

End Class
