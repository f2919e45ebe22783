' Resets, filters and deletes device data in the database ahead of a scan, and checks whether a
' port number is already claimed by any configured feature. Devices_PortInUse asks a chain of
' per-feature lookups and stops at the first one that reports the port. The two prepare methods
' reset scan flags and ScanState on BOXES rows, delete rows that should not survive a scan, and
' then call the unloaded-data cleanup helpers. Devices_RemoveAllData empties every per-device
' table, and its flag decides whether scope items, groups, the encryption cache and security
' settings are also cleared. Every method writes exceptions to Trace and reports failure as a
' False return instead of throwing.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "Preparation Methods"

#End Region

#Region "Complex Delete Methods"

#End Region

#Region "Complex Port Use Methods"

#End Region

#Region "Data Reset Methods"

#End Region

#Region "Sample Handling Methods"

#End Region

#Region "Scan Methods"

#End Region

#Region "Complex Improvement Methods"

#End Region

#Region "Complex Repair Methods"

#End Region

#Region "Complex Verify Methods"

#End Region

#Region "Device Delete Methods"

#End Region

#Region "Device Cleanup Methods"

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Returns True as soon as any one lookup reports the port, so the result is the OR of all
  ''' enabled checks. The order only decides which lookups actually run. For example, a port held by
  ''' SNMP still calls the group and Polycom lookups first (when their flags are set), and then
  ''' skips the serial, RCA, scope and network lookups.
  ''' </summary>
  Public Function Devices_PortInUse(ByVal Port As String,
                                    ByVal [params] As DataSupport.AddrCheckParams) As Boolean
    Dim Response As Boolean
    Try
      ' Response is set before CDbl runs, so a Port that cannot be converted throws into the Catch
      ' below and the method returns False.
      Response = False
      ' Zero, negative or non-numeric ports are never looked up. For example, "0" or "-5" gives
      ' False without touching the database, and "abc" gives False through the Catch.
      If (CDbl(Port) > 0D) Then
        ' A missing params object is replaced by a default AddrCheckParams whose flags decide
        ' which gated checks run. Because params is ByVal, the caller's variable stays Nothing.
        If (params Is Nothing) Then
          params = New DataSupport.AddrCheckParams
        End If
        If (Not Response) Then
          If (params.CheckGroups AndAlso Groups_MulticastPortInUse(Port)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (params.CheckPolycom AndAlso Polycom_MulticastPortInUse(Port)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (params.CheckSNMP AndAlso SNMP_PortInUse(Port)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (params.CheckSerial AndAlso SerialProps_PortInUse(Port)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (params.CheckRcaCtl AndAlso RCAProps_CtlPortInUse(Port)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (params.CheckRcaHidden AndAlso RCAProps_HiddenPortInUse(Port)) Then
            Response = True
          End If
        End If
        ' Unlike the six lookups above, the scope-item and network lookups have no Check flag and
        ' run whenever nothing earlier matched. params only narrows them through the excluded
        ' scope ID and port types.
        If (Not Response) Then
          If (ScopeItems_MulticastPortInUse(Port, params.ExcludeScopeID)) Then
            Response = True
          End If
        End If
        If (Not Response) Then
          If (Network_MulticastPortInUse(Port, params.ExcludePortTypes)) Then
            Response = True
          End If
        End If
      End If
      Return Response
    Catch ex As Exception
      ' Each lookup runs only while Response is still False, so an exception from any lookup
      ' always returns False.
      Trace.WriteLine(ex.ToString) : Return Response
    End Try
  End Function

  ''' <summary>
  ''' Returns True only if the SQL block and the unloaded-data cleanup both succeed. The cleanup
  ''' runs even after a SQL failure, so a partial reset is still followed by cleanup.
  ''' </summary>
  Public Function Devices_PrepareAllForScan(ByVal MissingOnly As Boolean) As Boolean
    Dim HadError As Boolean
    Dim SqlText As String

    Try
      HadError = False
      ' Rows whose MacNum starts with the FF-FF-FF prefix are excluded from the reset update and
      ' from the ignore-list delete. The first DELETE does not use this clause, so such rows in
      ' StateIgnored or StateIPConflict are still removed.
      Dim SubClause As String = "(MacNum NOT LIKE 'FF-FF-FF%')"

      ' Runs first and regardless of MissingOnly, so rows in StateIgnored or StateIPConflict are
      ' always removed.
      SqlText = "DELETE FROM BOXES" & " WHERE (ScanState=" & CInt(DeviceEnums.ScanStates.StateIgnored) & ") OR (ScanState=" & CInt(DeviceEnums.ScanStates.StateIPConflict) & ")"
      ' The string overload of PerformCommand is used here, while the selected-MAC method reuses
      ' one DbCommand and sets CommandText for each statement.
      PerformCommand(SqlText)
      SqlText = "UPDATE BOXES SET" & " UpdateRequired=" & FixBool(False) & ", ResetRequired=" & FixBool(False) & ", FirmSuggest=" & FixBool(False) & ", JustScanned=" & FixBool(False) & ", WasVerified=" & FixBool(False) & ", WasReplaced=" & FixBool(False) & ", WasRecovered=" & FixBool(False) & ", HasDefaultGroup=" & FixBool(False) & ", ScanState=" & CInt(DeviceEnums.ScanStates.StateUnknown) & " WHERE " & SubClause
      ' With MissingOnly, rows in StateLoaded or StateShowOnly keep their flags and state.
      If (MissingOnly) Then SqlText &= " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateShowOnly) & ")"
      PerformCommand(SqlText)

      ' Rows whose MacNum appears in IGNORELIST are removed from BOXES, but the IGNORELIST entries
      ' themselves are kept.
      SqlText = "DELETE FROM BOXES WHERE (MacNum IN (SELECT MacNum FROM IGNORELIST))" & " AND " & SubClause
      ' The update above has already set ScanState to StateUnknown on every row it touched. With
      ' MissingOnly, this filter therefore spares only rows still in StateLoaded or StateShowOnly.
      ' Without MissingOnly, every ignore-listed row outside the FF-FF-FF prefix is deleted.
      If (MissingOnly) Then SqlText &= " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateShowOnly) & ")"
      PerformCommand(SqlText)
    Catch ex As Exception
      ' A failure in any of the three statements skips the ones after it in this block. HadError
      ' then forces a False result even if the cleanup below succeeds.
      HadError = True : Trace.WriteLine(ex.ToString)
    End Try

    Try
      ' Devices_RemoveAllUnloadedData is always called with False here. Its own failure is
      ' reported through HadError instead of ending the method.
      If (Not Devices_RemoveAllUnloadedData(False)) Then HadError = True
      Return (Not HadError)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString) : Return False
    End Try
  End Function

  ''' <summary>
  ''' Handles only the given MAC addresses, one at a time. A failure on one MAC sets HadError but
  ''' does not stop the others. A null or empty set does no work and returns True.
  ''' </summary>
  Public Function Devices_PrepareSelectedForScan(ByVal SelectedMacs As HashSet(Of String),
                                                 ByVal IsRealScan As Boolean) As Boolean
    Try
      Dim HadError As Boolean = False

      Dim TotalItems As Integer
      Dim SingleSuccessful As Boolean = False
      Dim SqlText As String
      Dim CleanedMac As String
      Dim CommandList As List(Of String)
      Dim AffectCount As Integer
      ' One command object is reused for every statement of every MAC and is disposed when the
      ' loop ends.
      Using TempComm As DbCommand = GetDbCommand()
        If (Not SelectedMacs Is Nothing) AndAlso (SelectedMacs.Count > 0) Then
          TotalItems = SelectedMacs.Count
          CommandList = New List(Of String)
          For Each OneMac As String In SelectedMacs
            Try
              ' AffectCount is reset for each MAC so that the single-MAC cleanup below reacts only
              ' to this MAC's own statements.
              AffectCount = 0
              CommandList.Clear()
              ' The FixString result is what goes between the single quotes of the SQL text. The
              ' unmodified OneMac is what the ignore-list and box-data helpers receive.
              CleanedMac = FixString(OneMac)

              If (IsRealScan) Then
                ' Only a row in StateIgnored is deleted here; any other row falls through to the
                ' reset update below.
                SqlText = "DELETE FROM BOXES" & " WHERE (MacNum='" & CleanedMac & "') AND (ScanState=" & CInt(DeviceEnums.ScanStates.StateIgnored) & ")"
                CommandList.Add(SqlText)
                SqlText = "UPDATE BOXES SET" & " UpdateRequired=" & FixBool(False) & ", ResetRequired=" & FixBool(False) & ", FirmSuggest=" & FixBool(False) & ", JustScanned=" & FixBool(False) & ", WasVerified=" & FixBool(False) & ", WasReplaced=" & FixBool(False) & ", WasRecovered=" & FixBool(False) & ", HasDefaultGroup=" & FixBool(False) & ", ScanState=" & CInt(DeviceEnums.ScanStates.StateUnknown) & " WHERE (MacNum='" & CleanedMac & "')"
                CommandList.Add(SqlText)
              Else
                ' When not a real scan, the box is marked as just scanned with StateVersOK, and its
                ' other flags are left as they are.
                SqlText = "UPDATE BOXES SET" & " JustScanned=" & FixBool(True) & ", HasDefaultGroup=" & FixBool(False) & ", ScanState=" & CInt(DeviceEnums.ScanStates.StateVersOK) & " WHERE (MacNum='" & CleanedMac & "')"
                CommandList.Add(SqlText)
              End If

              ' Statements run in list order and the loop stops at the first one that changes any
              ' row. In a real scan, a StateIgnored row is deleted and the reset update is
              ' skipped. Any other row survives the delete (0 rows) and gets the update instead.
              ' An unknown MAC affects 0 rows for both statements.
              For Each SqlText In CommandList
                TempComm.CommandText = SqlText
                ' AffectCount ends up holding the count from the last statement that ran, which is
                ' the one that hit rows, or the final one when none did.
                AffectCount = PerformCommand(TempComm)
                If (AffectCount > 0) Then
                  SingleSuccessful = True
                  Exit For
                End If
              Next

              ' Only a one-MAC request cleans up per box, and only when a row was actually deleted
              ' or updated. With several MACs, the per-box cleanup is replaced by the single bulk
              ' cleanup after the loop.
              If (AffectCount > 0) And (TotalItems = 1) Then
                If (Not Devices_RemoveBoxData(OneMac, False)) Then HadError = True
              End If

              ' In a real scan the MAC is always taken off the ignore list, even when no BOXES row
              ' matched. This lets the next scan keep the device instead of deleting it again.
              If (IsRealScan) Then
                If (Not IgnoreList_DeleteEntry(OneMac)) Then HadError = True
              End If

            Catch ex As Exception
              ' An exception here is logged and counted, but SingleSuccessful keeps any True value
              ' set by earlier MACs, so the bulk cleanup may still run.
              Trace.WriteLine(ex.ToString) : HadError = True
            End Try
          Next

          ' For example, three MACs of which two matched rows give SingleSuccessful True and
          ' TotalItems 3, so the bulk cleanup runs once. One MAC that matched nothing triggers
          ' neither cleanup.
          If (SingleSuccessful) And (TotalItems > 1) Then
            If (Not Devices_RemoveAllUnloadedData(False)) Then HadError = True
          End If
        End If
      End Using

      Return (Not HadError)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString) : Return False
    End Try
  End Function

  ''' <summary>
  ''' Clears the per-device tables one at a time in a fixed order. AllGlobalData then decides
  ''' whether the scope, group, encryption-cache and security data goes entirely or only partly.
  ''' BOXES and IGNORELIST are not among the tables deleted here.
  ''' </summary>
  Public Function Devices_RemoveAllData(ByVal AllGlobalData As Boolean) As Boolean
    Try
      Dim SqlText As String
      ' HadSub starts True and only the helper calls at the end can set it False. The row counts
      ' from the DELETE statements are never examined.
      Dim HadSub As Boolean = True
      Using TempComm As DbCommand = GetDbCommand()
        ' If PerformCommand throws on any table, every later delete and helper call is skipped and
        ' the method returns False, leaving the earlier tables already emptied.
        SqlText = "DELETE FROM FAILOVER"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VMINFO"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM FEATURES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM FEATUREDEFS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ENCRYPTCOMMS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM GROUPDTMF"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM PROPERTIES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CHANNELS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM GROUPSELECT"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM INPUTS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM INPUTCHANNELS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYSUPERVISE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM FLASHERS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM LEDCTRL"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPCONTROL"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPSERVERS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPAUDIOGROUPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPEXTENSIONS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPCHANNELS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM NETWORK"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CIDRINGING"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CODETRANS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM COMMENTS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM INPUTS848"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYS848"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SYSLOG"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ADVNETWORK"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM BROADSUBNETS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VOLUMEOFFSETS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM TIMEZONES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM NORTEL"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM NORTELMAPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM NORTELPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ROUTERINPUTS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ROUTEROUTPUTS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYGROUPENTRY"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SERIALCARDS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM HYBRIDPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM HYBRIDINPUTS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ADMINPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIRTCODES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIRTRELAYS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM HUNTGROUPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM DAYNIGHTTIMES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIDEOVERSION"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIDEOPARAMS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIDEODEFS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIDEOMAIN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VIDEOCONFIG"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SERIALPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM STROBE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM POLYCOM"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CISTERA"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CLOCKINFO"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VERSIONINFO"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CODEMISC"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ICDATA"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ICSERVERS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM ICMAIN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SYNAPPSSERVERS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SYNAPPSMAIN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIGNS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIGNBRIGHTNESS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM FILESTORE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RCAPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SNMP"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM THREATGROUPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM THREATLEVELS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM COUNTDOWN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM MQTT"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM UPIPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM HWSETTINGS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM MANAGEDFILES"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM WEBINTERFACE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CLOCKGATEWAY"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM TIMESERVERS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM EMAIL"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VLAN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM DEVSUPERITEMS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM DEVSUPERPROPS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM WIFI"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM IGMP"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYSCHEDULE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM VOIPPHONE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPINTERCOM"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM STATICCACHE"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        ' Relay group members are deleted just before RELAYGROUP itself, matching the order used
        ' for other paired tables such as SYNAPPSSERVERS before SYNAPPSMAIN.
        SqlText = "DELETE FROM RELAYGROUPMEMS"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM RELAYGROUP"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM CODELIST"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM BOXLIST"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM SIPADDRESSLIST"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM LOCKDOWN"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        SqlText = "DELETE FROM EXTSUPERLIST"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        ' This is the last unconditional delete. Everything after it depends on AllGlobalData.
        SqlText = "DELETE FROM GROUPMEMLIST"
        TempComm.CommandText = SqlText
        PerformCommand(TempComm)

        ' With AllGlobalData, scope items, flash groups and groups are removed completely, with no
        ' per-row filter.
        If (AllGlobalData) Then
          SqlText = "DELETE FROM SCOPEITEMS"
          TempComm.CommandText = SqlText
          PerformCommand(TempComm)

          SqlText = "DELETE FROM FLASHGROUPS"
          TempComm.CommandText = SqlText
          PerformCommand(TempComm)

          SqlText = "DELETE FROM GROUPS"
          TempComm.CommandText = SqlText
          PerformCommand(TempComm)
        Else
          ' Without AllGlobalData, only SCOPEITEMS rows whose MacNum equals this one literal value
          ' survive. All other scope items are deleted before the group cleanup runs.
          SqlText = "DELETE FROM SCOPEITEMS WHERE (MacNum <> '00-00-00-00-00-00')"
          TempComm.CommandText = SqlText
          PerformCommand(TempComm)

          ' Groups_DeleteNonScoped is called after the SCOPEITEMS filter, and its failure is
          ' recorded in HadSub without stopping the security step below.
          If (Not Groups_DeleteNonScoped()) Then HadSub = False
        End If

        If (AllGlobalData) Then
          ' The cache is emptied first, and then EncryptCache_FlagLastAssigned is called with 0.
          ' Both results feed HadSub independently.
          If (Not EncryptCache_DeleteAll(False)) Then HadSub = False
          If (Not EncryptCache_FlagLastAssigned(0)) Then HadSub = False
        End If

        ' A global wipe removes all security settings, while a partial wipe calls
        ' Security_RemoveFromSampleDevices instead.
        If (AllGlobalData) Then
          If (Not Security_RemoveAllSettings()) Then HadSub = False
        Else
          If (Not Security_RemoveFromSampleDevices()) Then HadSub = False
        End If

      End Using
      ' True means every helper call reported success. It says nothing about how many rows the
      ' DELETE statements removed.
      Return HadSub
    Catch ex As Exception
      Trace.WriteLine(ex.ToString) : Return False
    End Try
  End Function

#End Region

End Class
