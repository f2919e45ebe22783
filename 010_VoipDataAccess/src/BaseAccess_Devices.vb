' Removes a device's stored configuration from the database, removes its references from shared
' lists, and marks the other boxes that need an update as a result. Devices_RemoveBoxData runs one
' DELETE per table, keyed by MacNum, on a single reused command. For each list table that other
' boxes may still need, it calls Boxes_ExistForDevCondition to choose between emptying the whole
' table and removing only this device's rows. Devices_RemoveDataGlobal calls the per-list delete
' helpers in a fixed order and stops at the first failure. It records in the caller's
' DataCleanupFlags which conditions it has already set, so a flags object reused across calls
' triggers each flagged condition marking at most once. The conditions it sets through
' Boxes_SetUpdateRequiredForDevCondition are the same DevConditionTypes values that
' Devices_RemoveBoxData tests.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

    'Function:  Devices_RemoveBoxData
    'Returns:   TRUE if successful
    'Arguments: device mac
    '           flag indicating whether to remove device links
    'Does:      Removes the device's data from all tables within the database.
    Public Function Devices_RemoveBoxData(ByVal MacNum As String, RemoveDeviceLinks As Boolean) As Boolean
        Dim CurStatement As String
        Dim OrigStatement As String
        ' Success starts True and is cleared only when Groups_DeleteNonScoped reports failure. The
        ' results of the PerformCommand calls are not checked here, so a failing statement changes
        ' the outcome only by throwing into the Catch, which returns False.
        Dim Success As Boolean = True
        ' Reused for each condition lookup below. Each If reads it right after it is assigned, so
        ' no value carries over from one list to the next.
        Dim FoundBoxes As Boolean

        Try
            ' One DbCommand from GetDbCommand serves every statement in the method, and only
            ' CommandText changes between calls. The Using block disposes it on the normal path
            ' and also when an exception leaves for the Catch.
            Using OpenCommand As DbCommand = GetDbCommand()
                ' MacNum goes through FixString once, and that result is spliced into every
                ' per-device statement, including the ItemMac delete on GROUPMEMLIST further down.
                Dim SafeMacText As String = FixString(MacNum)
                ' String.Format fills the {0} placeholder with a table name at each step. For
                ' example, with SafeMacText AA-BB-CC-DD-EE-FF and the name FEATURES, the statement
                ' becomes DELETE FROM FEATURES WHERE MacNum='AA-BB-CC-DD-EE-FF'.
                OrigStatement = "DELETE FROM {0} WHERE MacNum='" & SafeMacText & "'"
                ' Only the FAILOVER and VMINFO rows depend on RemoveDeviceLinks. Every table from
                ' FEATURES onward is cleared whatever the flag is.
                If RemoveDeviceLinks Then
                    CurStatement = String.Format(OrigStatement, "FAILOVER")
                    ' Assigning CommandText replaces the previous statement on the shared command.
                    ' Nothing else about the command is changed between steps.
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                    CurStatement = String.Format(OrigStatement, "VMINFO")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If
                ' Each three-line block below deletes this device's rows from one table, in the
                ' order listed. A per-device table that is not in this sequence keeps the device's
                ' rows after removal, so a new table needs its own block here. If a statement
                ' throws, none of the tables after it are reached.
                CurStatement = String.Format(OrigStatement, "FEATURES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "FEATUREDEFS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ENCRYPTCOMMS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "GROUPDTMF")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "PROPERTIES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CHANNELS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "GROUPSELECT")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "INPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "INPUTCHANNELS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "RELAYSUPERVISE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "RELAYS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "FLASHERS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LEDCTRL")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPCONTROL")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPSERVERS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPAUDIOGROUPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPEXTENSIONS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPCHANNELS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "NETWORK")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CIDRINGING")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CODETRANS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "COMMENTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "INPUTS848")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "RELAYS848")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SYSLOG")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ADVNETWORK")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "BROADSUBNETS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VOLUMEOFFSETS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "TIMEZONES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "NORTEL")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "NORTELMAPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "NORTELPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ROUTERINPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ROUTEROUTPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                ' RELAYGROUPENTRY is cleared here for this device, and the ControlGroups step
                ' below may empty it completely again.
                CurStatement = String.Format(OrigStatement, "RELAYGROUPENTRY")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SERIALCARDS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "HYBRIDPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "HYBRIDINPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ADMINPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIRTCODES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIRTRELAYS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "HUNTGROUPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "DAYNIGHTTIMES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIDEOVERSION")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIDEOPARAMS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIDEODEFS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIDEOMAIN")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VIDEOCONFIG")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SERIALPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "STROBE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "POLYCOM")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CISTERA")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CLOCKINFO")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VERSIONINFO")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CODEMISC")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ICDATA")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ICSERVERS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ICMAIN")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SYNAPPSSERVERS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SYNAPPSMAIN")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIGNS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIGNBRIGHTNESS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                ' Only database rows are deleted here. This method does nothing outside the
                ' database for FILESTORE or MANAGEDFILES.
                CurStatement = String.Format(OrigStatement, "FILESTORE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "RCAPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SNMP")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "THREATGROUPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "THREATLEVELS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "COUNTDOWN")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "MQTT")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "UPIPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "HWSETTINGS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "MANAGEDFILES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "WEBINTERFACE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "CLOCKGATEWAY")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "TIMESERVERS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "EMAIL")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VLAN")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "DEVSUPERITEMS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "DEVSUPERPROPS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "WIFI")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "IGMP")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "RELAYSCHEDULE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "VOIPPHONE")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "SIPINTERCOM")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSPROPERTIES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSMODULENUM")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ACCESSORIES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSINPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSRELAYS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSAUDIOINPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "LSSAUDIOOUTPUTS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "NACS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "ZONEANNUNCIATORS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                ' LSSGROUPMEMLIST is removed by MacNum with no condition check. GROUPMEMLIST, by
                ' contrast, is handled further down according to the GroupMemList and GroupMembers
                ' conditions.
                CurStatement = String.Format(OrigStatement, "LSSGROUPMEMLIST")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                CurStatement = String.Format(OrigStatement, "AUDIOFILES")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                ' This device's SCENARIOENTRYS rows are deleted before its SCENARIOS rows, the
                ' same entries-before-parent order the relay group deletes use below.
                CurStatement = String.Format(OrigStatement, "SCENARIOENTRYS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)
                ' SCENARIOS is the last table cleared for this device without a condition. From
                ' here on, each list table depends on whether some box still has the matching
                ' update condition.
                CurStatement = String.Format(OrigStatement, "SCENARIOS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)

                'special cases (set data (but not deleted) for update)
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.StaticCache)
                ' When no box has the StaticCache condition, the whole table is emptied.
                ' Otherwise only this device's rows are removed, and the rest stay for the boxes
                ' still awaiting an update. The lists that follow use the same rule, each with its
                ' own condition.
                If Not FoundBoxes Then
                    ' The unfiltered DELETE also drops rows that an earlier call kept through the
                    ' Else branch, so cache rows held back for pending updates are cleared here
                    ' once no box needs them.
                    CurStatement = "DELETE FROM STATICCACHE"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "STATICCACHE")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.ControlGroups)
                ' There is no Else branch. While any box has the ControlGroups condition, the
                ' relay group tables are left untouched, apart from the RELAYGROUPENTRY rows
                ' removed for this device earlier. Entries and members are deleted before
                ' RELAYGROUP itself; keep that order when adding related tables.
                If Not FoundBoxes Then
                    ' The three unfiltered deletes run in sequence on the same command. If
                    ' RELAYGROUPMEMS throws, RELAYGROUP is left intact and control goes to the
                    ' Catch.
                    CurStatement = "DELETE FROM RELAYGROUPENTRY"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                    CurStatement = "DELETE FROM RELAYGROUPMEMS"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                    CurStatement = "DELETE FROM RELAYGROUP"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' This follows the STATICCACHE pattern: an unfiltered delete when no box has the
                ' CodeList condition, otherwise a MacNum-filtered one. Devices_RemoveDataGlobal
                ' sets this condition when CodeList_DeleteItems reports that it removed something.
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.CodeList)
                If Not FoundBoxes Then
                    CurStatement = "DELETE FROM CODELIST"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "CODELIST")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' BoxList follows the same rule. Its condition is the one Devices_RemoveDataGlobal
                ' sets after BoxList_DeleteItems changes something.
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.BoxList)
                If Not FoundBoxes Then
                    CurStatement = "DELETE FROM BOXLIST"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "BOXLIST")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' Devices_RemoveDataGlobal sets the SIPAddressList condition tested here when
                ' SIPAddressList_DeleteItems returns the all-zero entry in its MAC set.
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList)
                If Not FoundBoxes Then
                    CurStatement = "DELETE FROM SIPADDRESSLIST"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "SIPADDRESSLIST")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' The condition is named LockdownList while the table is LOCKDOWN. Both the
                ' unfiltered and the filtered statement use the table name.
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.LockdownList)
                If Not FoundBoxes Then
                    CurStatement = "DELETE FROM LOCKDOWN"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "LOCKDOWN")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' ExtSuperList is the last list that uses the plain one-condition rule.
                ' GROUPMEMLIST below depends on two conditions.
                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.ExtSuperList)
                If Not FoundBoxes Then
                    CurStatement = "DELETE FROM EXTSUPERLIST"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    CurStatement = String.Format(OrigStatement, "EXTSUPERLIST")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                ' Both conditions are looked up before the If. For example, GroupMemList found and
                ' GroupMembers not found gives FoundBoxes1 True and FoundBoxes2 False. The Else
                ' branch then runs the MacNum delete and, because FoundBoxes2 is False, also the
                ' ItemMac delete and the StateLoaded sweep.
                Dim FoundBoxes1 As Boolean = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupMemList)
                Dim FoundBoxes2 As Boolean = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupMembers)
                ' GROUPMEMLIST is emptied only when no box has either the GroupMemList or the
                ' GroupMembers condition. If either condition is found, the rows keyed by this
                ' MacNum are removed and the rest are kept. Both lookups have already run, so the
                ' non-short-circuit And adds no extra query.
                If Not FoundBoxes1 And Not FoundBoxes2 Then
                    ' This runs only when both flags are False. The ItemMac and StateLoaded
                    ' deletes in the Else branch are not needed then, because the table is already
                    ' empty.
                    CurStatement = "DELETE FROM GROUPMEMLIST"
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                Else
                    ' Removes the rows keyed to this device's MacNum. Whether rows naming it in
                    ' ItemMac are also removed depends on FoundBoxes2 just below.
                    CurStatement = String.Format(OrigStatement, "GROUPMEMLIST")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                    If (Not FoundBoxes2) Then
                        ' Only reached when no box has the GroupMembers condition. Rows that
                        ' list this device as a member are then removed outright instead of being
                        ' kept for a pending update.
                        CurStatement = "DELETE FROM GROUPMEMLIST WHERE ItemMac='" & SafeMacText & "'"
                        ' Uses the same SafeMacText as the MacNum statements, but matches the
                        ' ItemMac column.
                        OpenCommand.CommandText = CurStatement
                        PerformCommand(OpenCommand)
                        ' This sweep is not limited to the removed device. It drops every
                        ' membership row whose ItemMac has no BOXES row in the StateLoaded scan
                        ' state, so rows for devices in any other scan state are removed too.
                        CurStatement = "DELETE FROM GROUPMEMLIST WHERE (NOT EXISTS " & _
                            "(SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum=GROUPMEMLIST.ItemMac) AND " & _
                            "(B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ")))"
                        ' The StateLoaded value is written into the SQL as an integer literal
                        ' through CInt and compared with B.ScanState. This sweep runs after the
                        ' ItemMac delete, so any rows naming this device are already gone by then.
                        OpenCommand.CommandText = CurStatement
                        PerformCommand(OpenCommand)
                    End If
                End If

                ' SCOPEITEMS rows for the device are removed with no condition check. This happens
                ' before the group handling, so Groups_DeleteNonScoped runs after this device's
                ' scope entries are gone.
                CurStatement = String.Format(OrigStatement, "SCOPEITEMS")
                OpenCommand.CommandText = CurStatement
                PerformCommand(OpenCommand)

                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupCache)
                If Not FoundBoxes Then
                    ' When Groups_DeleteNonScoped fails, only Success is set to False. The method
                    ' continues, so the GroupMulticast step still runs and the method returns
                    ' False at the end rather than through the Catch.
                    If Not Groups_DeleteNonScoped() Then
                        Success = False
                    End If
                Else
                    ' With GroupCache pending, only this device's group rows go, with FLASHGROUPS
                    ' deleted before GROUPS.
                    CurStatement = String.Format(OrigStatement, "FLASHGROUPS")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                    CurStatement = String.Format(OrigStatement, "GROUPS")
                    OpenCommand.CommandText = CurStatement
                    PerformCommand(OpenCommand)
                End If

                FoundBoxes = Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupMulticast)
                If Not FoundBoxes Then
                    ' When no box has the GroupMulticast condition, multicast settings are cleared
                    ' on every GROUPS row, not only this device's rows. The WHERE clause skips
                    ' rows whose address and port are already cleared, so only rows that still
                    ' hold a value are updated.
                    CurStatement = "UPDATE GROUPS SET MulticastAddr='', MulticastPort=0 " & _
                            "WHERE (MulticastAddr <> '') OR (MulticastPort <> 0)"
                    OpenCommand.CommandText = CurStatement
                    ' When some box does have GroupMulticast pending, existing multicast settings
                    ' are left as they are.
                    PerformCommand(OpenCommand)
                End If
            End Using

            ' Reaching this line means no statement threw. The result is False only if
            ' Groups_DeleteNonScoped failed.
            Return Success
        Catch ex As Exception
            ' Any exception from a condition lookup or a statement ends the method here, after the
            ' Using block has disposed the command. Deletes that ran before the exception are not
            ' undone by this method.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'Function:  Devices_RemoveDataGlobal
    'Arguments: device mac
    '           cleanup flags
    'Returns:   TRUE if successful
    'Does:      Removes device data from certain global lists
    Public Function Devices_RemoveDataGlobal(ByVal ItemMac As String, _
                                             ByRef CleanupFlags As DataSupport.DataCleanupFlags) As Boolean
        ' TotalSuccess gates every step, and each block runs only while it is still True. The
        ' first helper or update marking that fails therefore skips all later lists, and the
        ' method returns False.
        Dim TotalSuccess As Boolean = True
        ' DidSomething is reset before each call that takes it, so a True from the BoxList step
        ' cannot be read as the CodeList step's result.
        Dim DidSomething As Boolean = False
        ' ItemMemList starts as Nothing, and this method only clears it, never creates it. Each
        ' list block tests it for Nothing after the helper call, so while it stays Nothing the
        ' box-marking branch is skipped.
        Dim ItemMemList As HashSet(Of String) = Nothing

        Try
            ' CleanupFlags is passed ByRef, so the object created here goes back to the caller.
            ' Passing that same object to later calls lets one removal's flags suppress repeated
            ' markings in the next.
            If CleanupFlags Is Nothing Then CleanupFlags = New DataSupport.DataCleanupFlags

            If TotalSuccess Then
                DidSomething = False

                ' Example: two devices are removed using one CleanupFlags object. The first call
                ' deletes BoxList rows, calls Boxes_SetUpdateRequiredForDevCondition for BoxList
                ' and sets BoxListFlagged. The second call may delete rows too, but it skips the
                ' marking because the flag is already True.
                If Not BoxList_DeleteItems(ItemMac, DidSomething) Then
                    TotalSuccess = False
                ElseIf DidSomething AndAlso (Not CleanupFlags.BoxListFlagged) Then
                    ' BoxListFlagged is set only after the marking succeeds. A failed marking
                    ' leaves it False, so a later call with the same flags tries again.
                    If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.BoxList) Then
                        TotalSuccess = False
                    Else
                        CleanupFlags.BoxListFlagged = True
                    End If
                End If
            End If

            If TotalSuccess Then
                DidSomething = False

                ' CodeList follows the BoxList pattern, using CodeListFlagged and the CodeList
                ' condition.
                If Not CodeList_DeleteItems(ItemMac, DidSomething) Then
                    TotalSuccess = False
                ElseIf DidSomething AndAlso (Not CleanupFlags.CodeListFlagged) Then
                    If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.CodeList) Then
                        TotalSuccess = False
                    Else
                        CleanupFlags.CodeListFlagged = True
                    End If
                End If
            End If

            If TotalSuccess Then
                ' Clearing the set stops MACs gathered for one list from counting toward the next
                ' list's marking decision.
                If ItemMemList IsNot Nothing Then ItemMemList.Clear()

                ' For this list and the three after it, the returned MAC set decides whether any
                ' box is marked. These steps take no DidSomething flag.
                If Not GroupMemList_DeleteItems(ItemMac, "", ItemMemList) Then
                    TotalSuccess = False
                ElseIf ItemMemList IsNot Nothing AndAlso ItemMemList.Count > 0 AndAlso _
                        Not CleanupFlags.GroupMemListFlagged Then
                    ' When the returned set holds "00-00-00-00-00-00",
                    ' Boxes_SetUpdateRequiredForDevCondition is called for the GroupMembers
                    ' condition and the flag is set. Otherwise Boxes_SetUpdateRequired is called
                    ' with only the collected MACs.
                    If ItemMemList.Contains("00-00-00-00-00-00") Then
                        ' Only this branch sets GroupMemListFlagged. The flag is set after the
                        ' condition marking succeeds.
                        If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMembers) Then
                            TotalSuccess = False
                        Else
                            CleanupFlags.GroupMemListFlagged = True
                        End If
                    Else
                        ' This branch marks only the collected boxes and leaves
                        ' GroupMemListFlagged False, so a later call with the same flags can still
                        ' reach either branch.
                        If Not Boxes_SetUpdateRequired(True, ItemMemList) Then
                            TotalSuccess = False
                        End If
                    End If
                End If
            End If

            If TotalSuccess Then
                If ItemMemList IsNot Nothing Then ItemMemList.Clear()

                ' The SIP address, lockdown and external supervision lists below repeat the
                ' GroupMemList logic, each with its own condition and its own flag.
                If Not SIPAddressList_DeleteItems(ItemMac, ItemMemList) Then
                    TotalSuccess = False
                ElseIf ItemMemList IsNot Nothing AndAlso ItemMemList.Count > 0 AndAlso _
                        Not CleanupFlags.SIPAddressListFlagged Then
                    If ItemMemList.Contains("00-00-00-00-00-00") Then
                        If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList) Then
                            TotalSuccess = False
                        Else
                            CleanupFlags.SIPAddressListFlagged = True
                        End If
                    Else
                        If Not Boxes_SetUpdateRequired(True, ItemMemList) Then
                            TotalSuccess = False
                        End If
                    End If
                End If
            End If

            If TotalSuccess Then
                If ItemMemList IsNot Nothing Then ItemMemList.Clear()

                If Not Lockdown_DeleteItems(ItemMac, ItemMemList) Then
                    TotalSuccess = False
                ElseIf ItemMemList IsNot Nothing AndAlso ItemMemList.Count > 0 AndAlso _
                        Not CleanupFlags.LockdownListFlagged Then
                    ' Once LockdownListFlagged is True, later calls still fill and clear
                    ' ItemMemList for this list but do not mark any boxes for it.
                    If ItemMemList.Contains("00-00-00-00-00-00") Then
                        If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.LockdownList) Then
                            TotalSuccess = False
                        Else
                            CleanupFlags.LockdownListFlagged = True
                        End If
                    Else
                        If Not Boxes_SetUpdateRequired(True, ItemMemList) Then
                            TotalSuccess = False
                        End If
                    End If
                End If
            End If

            If TotalSuccess Then
                If ItemMemList IsNot Nothing Then ItemMemList.Clear()

                ' This is the last list to use ItemMemList. The set is not read again after this
                ' block.
                If Not ExtSuperList_DeleteItems(ItemMac, ItemMemList) Then
                    TotalSuccess = False
                ElseIf ItemMemList IsNot Nothing AndAlso ItemMemList.Count > 0 AndAlso _
                        Not CleanupFlags.ExtSuperListFlagged Then
                    If ItemMemList.Contains("00-00-00-00-00-00") Then
                        If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.ExtSuperList) Then
                            TotalSuccess = False
                        Else
                            CleanupFlags.ExtSuperListFlagged = True
                        End If
                    Else
                        If Not Boxes_SetUpdateRequired(True, ItemMemList) Then
                            TotalSuccess = False
                        End If
                    End If
                End If
            End If

            If TotalSuccess Then
                DidSomething = False

                ' SecureBoxes_DeleteMain leads to no box marking here. It only raises
                ' SecurityChanged, which this method never resets, so the caller sees True if any
                ' call sharing the flags deleted something.
                If Not SecureBoxes_DeleteMain(ItemMac, DidSomething) Then
                    TotalSuccess = False
                ElseIf DidSomething Then
                    CleanupFlags.SecurityChanged = True
                End If
            End If

            ' True only when every helper and every marking that was attempted succeeded.
            Return TotalSuccess
        Catch ex As Exception
            ' An exception is traced and turned into False, the same as a helper failure. Flags
            ' set earlier in this call stay set in the caller's object.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
