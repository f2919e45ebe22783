' Removes device-specific rows from the configuration database for every device that has no BOXES
' row in the loaded scan state. One DELETE template is formatted with each table name and run
' through a single reused command via PerformCommand, which prunes a long fixed list of per-device
' tables; FAILOVER and VMINFO are pruned only when the caller asks. A second phase handles shared
' list tables. For each one, Boxes_ExistForDevCondition decides whether the table is emptied
' outright or pruned with a variant of the template that spares rows holding one literal MAC.
' Group tables come last, through Groups_DeleteNonScoped or the same variant, and GROUPS multicast
' settings may then be blanked. The Boolean result is False after any exception or when
' Groups_DeleteNonScoped reports failure, and True otherwise.
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
   Inherits AccessHost

#Region "Device Data Table Management Functions"

   ' Function to remove any device related table data for any device that has not been loaded (ScanState <> 4)
   Public Function Devices_RemoveAllUnloadedData(RemoveDeviceLinks As Boolean) As Boolean
      ' Statements run strictly in sequence. If one throws, the Catch ends the run: tables later
      ' in the sequence are left untouched, and tables already processed stay pruned, because this
      ' method issues no rollback of its own. retval starts True and is cleared only by a failed
      ' Groups_DeleteNonScoped, which does not stop the remaining statements.
      Try
         Dim cmdtext As String
         Dim cmdTextRemoveOffLine As String
         Dim cmdTextDeleteDeviceLink As String
         Dim retval As Boolean = True
         ' Assigned only in the GROUPMEMLIST step, from the GroupMembers condition, and used only
         ' there.
         Dim enableDevLinks As Boolean
         ' The command object from GetDbCommand serves every statement. Each step overwrites
         ' CommandText before calling PerformCommand, no parameters are used, and the Using block
         ' disposes the command even when an exception escapes to the Catch.
         Using comm As DbCommand = Me.GetDbCommand
            ' The template holds {0} three times, and each is replaced by the table name. It
            ' deletes every row whose MacNum has no BOXES row with StateLoaded. That covers
            ' rows for devices absent from BOXES entirely, and rows with a NULL MacNum, because
            ' the equality test never matches NULL.
            cmdTextRemoveOffLine = "DELETE FROM {0} WHERE (NOT EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum={0}.MacNum) AND (B.ScanState=" & CInt(ScanStates.StateLoaded) & ")))"
            ' The appended clause also contains {0}, so the formatted text names the table four
            ' times. Because the template ends with the closing parenthesis of the NOT EXISTS
            ' test, the AND joins at the top level of the WHERE. A row is then deleted only if it
            ' has no loaded BOXES match and its MacNum differs from the literal. A NULL MacNum
            ' makes the inequality unknown, so unlike the plain template this variant keeps
            ' NULL-MacNum rows.
            cmdTextDeleteDeviceLink = cmdTextRemoveOffLine & " AND ({0}.MacNum <> '00-00-00-00-00-00')"
            ' FAILOVER and VMINFO are the only tables whose pruning depends on the argument. When
            ' RemoveDeviceLinks is False, their rows for unloaded devices stay in place.
            If RemoveDeviceLinks Then
               ' delete links 
               cmdtext = String.Format(cmdTextRemoveOffLine, "FAILOVER")
               comm.CommandText = cmdtext
               PerformCommand(comm)
               cmdtext = String.Format(cmdTextRemoveOffLine, "VMINFO")
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            ' From here on, each table is pruned unconditionally with the plain template. For
            ' FEATURES the text becomes DELETE FROM FEATURES WHERE (NOT EXISTS (SELECT B.MacNum
            ' FROM BOXES AS B WHERE (B.MacNum=FEATURES.MacNum) AND (B.ScanState=n))), where n is
            ' the integer value of StateLoaded. Every table named in this list needs a MacNum
            ' column, or its statement is invalid.
            cmdtext = String.Format(cmdTextRemoveOffLine, "FEATURES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "FEATUREDEFS")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            ' Each of these statements reads only BOXES, and none of them writes to it, so the
            ' order of this per-device list does not change which rows survive.
            cmdtext = String.Format(cmdTextRemoveOffLine, "ENCRYPTCOMMS")
            comm.CommandText = cmdtext

            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "GROUPDTMF")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "PROPERTIES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CHANNELS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "GROUPSELECT")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "INPUTS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "INPUTCHANNELS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "RELAYSUPERVISE")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "RELAYS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "FLASHERS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "LEDCTRL")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPCONTROL")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPSERVERS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPAUDIOGROUPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPEXTENSIONS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPCHANNELS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "NETWORK")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CIDRINGING")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CODETRANS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "COMMENTS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "INPUTS848")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "RELAYS848")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SYSLOG")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ADVNETWORK")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "BROADSUBNETS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VOLUMEOFFSETS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "TIMEZONES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "NORTEL")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "NORTELMAPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "NORTELPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ROUTERINPUTS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ROUTEROUTPUTS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            ' RELAYGROUPENTRY is pruned here per device, and the ControlGroups step further down
            ' may still empty it completely.
            cmdtext = String.Format(cmdTextRemoveOffLine, "RELAYGROUPENTRY")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SERIALCARDS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "HYBRIDPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "HYBRIDINPUTS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ADMINPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIRTCODES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIRTRELAYS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "HUNTGROUPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "DAYNIGHTTIMES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIDEOVERSION")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIDEOPARAMS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIDEODEFS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIDEOMAIN")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VIDEOCONFIG")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SERIALPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "STROBE")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "POLYCOM")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CISTERA")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CLOCKINFO")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VERSIONINFO")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CODEMISC")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ICDATA")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ICSERVERS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "ICMAIN")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SYNAPPSSERVERS") 'These are Synapps tables
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SYNAPPSMAIN")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIGNS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIGNBRIGHTNESS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "FILESTORE")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "RCAPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SNMP")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "THREATGROUPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "THREATLEVELS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "COUNTDOWN")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "MQTT")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "UPIPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "HWSETTINGS")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            ' Next Generation device related things
            cmdtext = String.Format(cmdTextRemoveOffLine, "MANAGEDFILES")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "WEBINTERFACE")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "CLOCKGATEWAY")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "TIMESERVERS")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            ' New PCB c5500 data
            cmdtext = String.Format(cmdTextRemoveOffLine, "EMAIL")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "VLAN")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "DEVSUPERITEMS")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "DEVSUPERPROPS")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "WIFI")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "IGMP")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "RELAYSCHEDULE")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            cmdtext = String.Format(cmdTextRemoveOffLine, "VOIPPHONE")
            comm.CommandText = cmdtext
            PerformCommand(comm)
            cmdtext = String.Format(cmdTextRemoveOffLine, "SIPINTERCOM")
            comm.CommandText = cmdtext
            PerformCommand(comm)

            ' Remove data from lists no longer relevant
            If Not Boxes_ExistForDevCondition(DevConditionTypes.StaticCache) Then
               ' When Boxes_ExistForDevCondition returns False for StaticCache, the table is
               ' emptied with no WHERE clause; otherwise the Else branch applies the link
               ' template. So the treatment of this table depends on the contents of BOXES, not on
               ' RemoveDeviceLinks.
               cmdtext = "DELETE FROM " & "STATICCACHE"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               ' Rows survive if their MacNum has a loaded BOXES row, equals the literal MAC in
               ' the template, or is NULL; every other row is deleted.
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "STATICCACHE")  ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If


            If Not Boxes_ExistForDevCondition(DevConditionTypes.ControlGroups) Then
               ' ControlGroups has no Else branch, unlike the other list tables. When the
               ' condition holds, RELAYGROUPMEMS and RELAYGROUP are not touched at all, and
               ' RELAYGROUPENTRY keeps only the per-device pruning done earlier. When it does not
               ' hold, all three tables are emptied in this order.
               cmdtext = "DELETE FROM " & "RELAYGROUPENTRY"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
               cmdtext = "DELETE FROM " & "RELAYGROUPMEMS"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
               cmdtext = "DELETE FROM " & "RELAYGROUP"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            If Not Boxes_ExistForDevCondition(DevConditionTypes.CodeList) Then
               ' This table and the list tables that follow repeat the StaticCache pattern, each
               ' keyed on its own condition: emptied when the check returns False, pruned with the
               ' link template when it returns True.
               cmdtext = "DELETE FROM " & "CODELIST"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "CODELIST") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            ' BOXLIST is not assocaited with this type of posting; it contains all boxes, both on and off-line
            If Not Boxes_ExistForDevCondition(DevConditionTypes.BoxList) Then
               cmdtext = "DELETE FROM BOXLIST"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               ' The template is MAC-based, so this branch still removes BOXLIST rows whose MacNum
               ' has no loaded BOXES row, apart from NULL or literal-MAC rows.
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "BOXLIST") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            If Not Boxes_ExistForDevCondition(DevConditionTypes.SIPAddressList) Then
               cmdtext = "DELETE FROM SIPADDRESSLIST"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "SIPADDRESSLIST") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            ' The LOCKDOWN table follows the same rule, keyed on the LockdownList condition.
            If Not Boxes_ExistForDevCondition(DevConditionTypes.LockdownList) Then
               cmdtext = "DELETE FROM LOCKDOWN"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "LOCKDOWN") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            If Not Boxes_ExistForDevCondition(DevConditionTypes.ExtSuperList) Then
               cmdtext = "DELETE FROM EXTSUPERLIST"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "EXTSUPERLIST") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If


            ' Both checks are evaluated before the branch. If neither condition holds,
            ' GROUPMEMLIST is emptied. If only GroupMemList holds, the MacNum pass runs and then a
            ' second pass on ItemMac. If GroupMembers holds, only the MacNum pass runs, so rows
            ' whose ItemMac points at an unloaded device are kept.
            Dim hasVarMultiplex As Boolean = Boxes_ExistForDevCondition(DevConditionTypes.GroupMemList)
            enableDevLinks = Boxes_ExistForDevCondition(DevConditionTypes.GroupMembers)
            ' Not binds tighter than And in Visual Basic, so this reads (Not hasVarMultiplex) And
            ' (Not enableDevLinks). The plain And evaluates both operands, which costs nothing
            ' here because both are already-computed Booleans.
            If Not hasVarMultiplex And Not enableDevLinks Then
               cmdtext = "DELETE FROM GROUPMEMLIST"  ' Delete all records 
               comm.CommandText = cmdtext
               PerformCommand(comm)
            Else
               ' This pass filters on the MacNum column, like the other list tables, and keeps
               ' NULL or literal-MAC rows.
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "GROUPMEMLIST") ' Delete all records not associated with an off-line device
               comm.CommandText = cmdtext
               PerformCommand(comm)
               If Not enableDevLinks Then
                  ' case with GroupMemList: remove all entries with no associated device
                  cmdtext = "DELETE FROM GROUPMEMLIST WHERE (NOT EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum=GROUPMEMLIST.ItemMac) AND (B.ScanState=" & CInt(ScanStates.StateLoaded) & ")))"
                  comm.CommandText = cmdtext
                  PerformCommand(comm)
               End If
            End If

            ' SCOPEITEMS is always pruned with the link template, whatever any condition returns.
            cmdtext = String.Format(cmdTextDeleteDeviceLink, "SCOPEITEMS")
            comm.CommandText = cmdtext

            PerformCommand(comm)

            ' The group tables are handled after every other table. The multicast step below runs
            ' on whatever GROUPS rows remain after this branch.
            If Not Boxes_ExistForDevCondition(DevConditionTypes.GroupCache) Then
               ' remove any groups that are not part of the scope device list
               If Not Groups_DeleteNonScoped() Then
                  ' A False result here changes only the return value. The GroupMulticast step
                  ' still runs.
                  retval = False
               End If
            Else
               ' FLASHGROUPS is pruned before GROUPS, and both use the link template on MacNum.
               cmdtext = String.Format(cmdTextDeleteDeviceLink, "FLASHGROUPS")
               comm.CommandText = cmdtext
               PerformCommand(comm)

               cmdtext = String.Format(cmdTextDeleteDeviceLink, "GROUPS")
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If

            If Not Boxes_ExistForDevCondition(DevConditionTypes.GroupMulticast) Then
               ' This resets multicast settings on every remaining GROUPS row, not just rows of
               ' unloaded devices. The WHERE limits the update to rows that differ from the reset
               ' values, so rows already reset are not rewritten. A row with a NULL MulticastAddr
               ' and a port of 0 fails both tests and is left as it is.
               cmdtext = "UPDATE GROUPS SET MulticastAddr='', MulticastPort=0 WHERE (MulticastAddr <> '') OR (MulticastPort <> 0)"
               comm.CommandText = cmdtext
               PerformCommand(comm)
            End If


         End Using
         ' True means every statement ran without an exception and, where it was called,
         ' Groups_DeleteNonScoped succeeded.
         Return retval
      Catch exc As Exception
         ' The full exception text, including the stack trace, goes to the trace listeners. The
         ' caller gets the same False that a Groups_DeleteNonScoped failure produces, so it cannot
         ' tell the two apart.
         Trace.WriteLine(exc.ToString)
         Return False
      End Try
   End Function

#End Region

End Class
