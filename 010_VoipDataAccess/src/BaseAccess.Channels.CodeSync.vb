Imports VoipDeviceInfo
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "CHANNELS table - Volume functions"

    Public Function Channels_SetVolumes(ByVal MacNum As String, ByVal Channel As Integer, ByVal VolumeItems As Dictionary(Of DeviceEnums.VolumeTypes, Integer)) As Boolean
        'PURPOSE: Update Channels table with any changed volume settings.
        'INPUT:   VolumeItems - Collection of KeyValuePair entries, where 
        '         "Key" = Volume type to change, and "Value" = New value for volume.
        'RETURNS: False if Database could not be updated.
        Dim UpdateCmd As String
        Dim FieldName As String
        Dim NewValue As Integer
        Dim KeyValue As DeviceEnums.VolumeTypes
        Dim ValAdded As Boolean
        Dim Success As Boolean

        Try
            Success = False
            ' An empty dictionary returns False, the same result as a failed update. A Nothing
            ' dictionary throws on Count and also ends as False.
            If (VolumeItems.Count <= 0) Then Return Success

            'We need to update the database
            UpdateCmd = "UPDATE CHANNELS SET "

            ValAdded = False
            For Each kv In VolumeItems
                FieldName = String.Empty
                KeyValue = kv.Key
                NewValue = kv.Value
                Select Case KeyValue
                    Case DeviceEnums.VolumeTypes.RecVol
                        FieldName = "recvol"
                    Case DeviceEnums.VolumeTypes.XmtVol
                        FieldName = "xmtvol"
                    Case DeviceEnums.VolumeTypes.PageVol
                        FieldName = "PageVol"
                    Case DeviceEnums.VolumeTypes.ExtRecVol
                        FieldName = "ExtRecVol"
                    Case DeviceEnums.VolumeTypes.ExtXmtVol
                        FieldName = "ExtXmtVol"
                End Select
                ' Volume types with no column mapping are skipped. If none of them map, no command
                ' runs and False is returned.
                If (Not String.IsNullOrWhiteSpace(FieldName)) Then
                    If (ValAdded) Then UpdateCmd &= ", "
                    ' Builds text such as "recvol=5, xmtvol=7"; values are integers, so no quoting
                    ' is needed.
                    UpdateCmd &= FieldName & "=" & NewValue
                    ValAdded = True
                End If
            Next kv

            UpdateCmd &= " WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            If (ValAdded) Then
                ' True only if at least one row matched. An unknown MacNum or Channel gives False.
                If (PerformCommand(UpdateCmd) > 0) Then Success = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function

    Public Function Channels_SetVOX(ByVal MacNum As String, ByVal Channel As Integer, ByVal VOX As Boolean) As Boolean
        'PURPOSE: Updates the value for "VOX" for the specified tuner channel record.
        Dim UpdateCmd As String
        Try
            UpdateCmd = "UPDATE CHANNELS SET vox=" & FixBool(VOX) &
                        " WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"

            ' The affected row count is ignored, so True is returned even when no channel matched.
            ' False comes only from an exception.
            PerformCommand(UpdateCmd)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


#End Region 'CHANNELS table - Volume functions

#Region "CHANNELS table - Code Changes"

    Public Function Channels_SyncAfterCodeChange(ByVal ForceSync As Boolean,
                                                 ByVal IsVirtual As Boolean,
                                                 ByVal OldCode As String,
                                                 ByVal NewCode As String,
                                                 ByRef AnyChanged As Boolean) As Boolean

        'PURPOSE: To change the form in which any references are used to a dialing code or
        '         to a group of devices.
        'NOTES:   This handles the case of a code/group number change, where other devices
        '         reference the old code/group number (even address to different device/channel).
        'INPUT:   ForceSync - If True, then are fields updated regardless of whether there are
        '         actually any conflicts.
        '         IsVirtual - If True, then it checks if virtual codes conflict.
        '         OldCode - Original code/group.
        '         NewCode - New code/group.
        '         AnyChanged - Set to True if any devices were changed.
        'RETURNS: True if successful
        'NOTES:   (1) AnyChanged will be reset to False!
        '         (2) Any devices that are changed will have their UpdateRequired flags set.
        Dim Success As Boolean
        Dim NewCmd As String
        Dim UpdCmd As String
        Dim FlagCmd As String
        Dim CmdList As List(Of String)
        Dim State_Cond As String
        Dim ChangesMade As Boolean
        Dim GroupExists As Boolean
        Dim ReferencesFound As Boolean
        Dim IsConflicting As Boolean
        Dim ReferencesByFormat As String
        Dim VirtualInUse As Boolean
        Dim DialCodeInUse As Boolean

        Try
            Success = True
            CmdList = New List(Of String)
            AnyChanged = False

            ' A blank old code, or one that did not change, has nothing to carry over and counts
            ' as success with AnyChanged False.
            If (String.IsNullOrWhiteSpace(OldCode)) Then Return Success
            If (OldCode = NewCode) Then Return Success

            State_Cond = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
            ' Without a state condition the flag commands cannot be built, so the sync fails
            ' before anything is written.
            If (Len(State_Cond) = 0) Then Return False

            ' With ForceSync the lookups are skipped, so VirtualInUse, DialCodeInUse and
            ' IsConflicting stay False. Every table below is then synced, including rows whose
            ' format is OFF or None.
            If (Not ForceSync) Then
                'Check if group already exists. We allow this because of new TEK pages
                '  where a page group is transparently paged through the page number (dialing code).
                GroupExists = Groups_Exists(OldCode)

                'Check to see if there are other references to this virtual code.
                ReferencesFound = HybridProps_SystemAccessUsed(OldCode)
                VirtualInUse = VirtCodes_DialCodeUsed(OldCode)
                DialCodeInUse = DialCodes_UsedByChannel(OldCode, IsVirtual)
                IsConflicting = ReferencesFound Or VirtualInUse Or DialCodeInUse
            End If

            'NOTE: We always allow cases where new conflicts WOULD NOT be created.
            If ((IsVirtual And Not (VirtualInUse)) Or (Not IsVirtual And Not (DialCodeInUse))) Then
                'Codes are placed in SQL text, so quotes must be escaped.
                OldCode = FixString(OldCode)
                ' NewCode may be Nothing. Concatenation then writes '' and Len(Nothing) is 0, so a
                ' Nothing code takes the same delete or disable branches as a blank one.
                If (NewCode IsNot Nothing) Then NewCode = FixString(NewCode)

                ' Each flag command must run before the rename that follows it, because its EXISTS
                ' test looks for rows still holding OldCode; once renamed, no device would match
                ' and none would be flagged. {0} is the table and {1} its condition on alias A,
                ' and only boxes not already flagged and passing State_Cond are touched.
                FlagCmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) &
                                         " WHERE " & BoolCond("UpdateRequired", False) & " AND " & State_Cond & " AND (EXISTS (SELECT A.MacNum FROM {0} AS A WHERE (A.MacNum=BOXES.MacNum) AND {1}))"

                'Resync the code/field
                NewCmd = "UPDATE {0} SET {1}='" & NewCode & "' WHERE ({1}='" & OldCode & "')"

                'Table, Field names

                If (Not IsVirtual And Not GroupExists) Then
                    'CHANNELS table...
                    '   Can't use secure code that matches the new group number
                    UpdCmd = String.Format("((A.autodestination='{0}') OR (A.secautodestination='{0}'))", OldCode)
                    UpdCmd = String.Format(FlagCmd, "CHANNELS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    ' NewCmd renames one field per statement, so each referencing column needs its
                    ' own command.
                    UpdCmd = String.Format(NewCmd, "CHANNELS", "autodestination")
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "CHANNELS", "secautodestination")
                    CmdList.Add(UpdCmd)
                End If

                If (Not IsVirtual) Then
                    UpdCmd = String.Format("((A.fwdbusy='{0}') OR (A.fwdnoanswer='{0}'))", OldCode)
                    UpdCmd = String.Format(FlagCmd, "CHANNELS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "CHANNELS", "fwdbusy")
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "CHANNELS", "fwdnoanswer")
                    CmdList.Add(UpdCmd)
                End If

                'INPUTS table (Rev A.7+)
                '   Can't use secure code for CallSwitch input functions that match the new group number.
                If (Not IsVirtual) Then
                    ' Only inputs whose function is CallSwitch carry a dial code in DestCode. Other
                    ' functions use the field differently and are left alone.
                    UpdCmd = String.Format("(A.DestCode='{0}') AND (A.function=" & DeviceEnums.InputFuncsStnd.CallSwitch & ")", OldCode)
                    UpdCmd = String.Format(FlagCmd, "INPUTS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "INPUTS", "DestCode") & " AND (function=" & DeviceEnums.InputFuncsStnd.CallSwitch & ")"
                    CmdList.Add(UpdCmd)
                End If


                'CHANNELS table (Rev A.7+)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.SupExtDialCode='{0}')", OldCode)
                    UpdCmd = String.Format(FlagCmd, "CHANNELS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "CHANNELS", "SupExtDialCode")
                    CmdList.Add(UpdCmd)
                End If

                'INPUTCHANNELS table (Rev A.7+)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.SupExtDialCode='{0}')", OldCode)
                    UpdCmd = String.Format(FlagCmd, "INPUTCHANNELS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "INPUTCHANNELS", "SupExtDialCode")
                    CmdList.Add(UpdCmd)
                End If

                'PROPERTIES table (Rev A.7+)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.GfSupExtDialCode='{0}')", OldCode)
                    UpdCmd = String.Format(FlagCmd, "PROPERTIES", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "PROPERTIES", "GfSupExtDialCode")
                    CmdList.Add(UpdCmd)
                End If

                'INPUTS table (For Components with dial codes, Rev A.7+)
                If (Not IsVirtual And Not GroupExists) Then
                    UpdCmd = String.Format("((A.ValAuto='{0}') OR (A.ValSec='{0}'))", OldCode)
                    UpdCmd = String.Format(FlagCmd, "INPUTS", UpdCmd)
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "INPUTS", "ValAuto")
                    CmdList.Add(UpdCmd)
                    UpdCmd = String.Format(NewCmd, "INPUTS", "ValSec")
                    CmdList.Add(UpdCmd)
                End If

                'HUNTGROUPS table (Note: Not for virtual dial codes!)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.DialCode='{0}')", OldCode)
                    UpdCmd = String.Format(FlagCmd, "HUNTGROUPS", UpdCmd)
                    CmdList.Add(UpdCmd)

                    ' A blank new code removes the hunt group entries outright instead of renaming
                    ' them to an empty code.
                    If (Len(NewCode) = 0) Then
                        UpdCmd = "DELETE FROM HUNTGROUPS WHERE (DialCode='" & OldCode & "')"
                        CmdList.Add(UpdCmd)
                    Else
                        'We only do this *IF* there aren't devices/channels that already
                        'need configured for the new code/group number.
                        UpdCmd = "DELETE FROM HUNTGROUPS WHERE (DialCode='" & NewCode & "') AND (EXISTS (SELECT B.* FROM HUNTGROUPS AS B WHERE (B.MacNum=HUNTGROUPS.MacNum) AND (B.ItemIndex=HUNTGROUPS.ItemIndex) AND (B.ItemMode=HUNTGROUPS.ItemMode) AND (B.DialCode='" & OldCode & "')))"
                        ' This delete has to come before the rename below. It drops rows already
                        ' at NewCode that have a twin at OldCode with the same MacNum, ItemIndex
                        ' and ItemMode, so the rename does not leave two identical entries.
                        CmdList.Add(UpdCmd)
                        UpdCmd = String.Format(NewCmd, "HUNTGROUPS", "DialCode")
                        CmdList.Add(UpdCmd)
                    End If
                End If

                'DEVSUPERITEMS table (Virtual codes are device specific)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.ItemText='{0}') AND (A.ItemType={1})", OldCode, CInt(DevSuperModes.DialCode))
                    UpdCmd = String.Format(FlagCmd, "DEVSUPERITEMS", UpdCmd)
                    CmdList.Add(UpdCmd)

                    If (Len(NewCode) = 0) Then
                        UpdCmd = String.Format("DELETE FROM DEVSUPERITEMS WHERE (ItemText='{0}') AND (ItemType={1})", OldCode, CInt(DevSuperModes.DialCode))
                        CmdList.Add(UpdCmd)
                    Else
                        ' A device's existing NewCode entry is dropped only when that same device
                        ' also holds the OldCode phone-number entry. The rename below then gives
                        ' it the single NewCode entry.
                        UpdCmd = "DELETE FROM DEVSUPERITEMS WHERE (ItemText='" & NewCode & "') AND (EXISTS (SELECT B.* FROM DEVSUPERITEMS AS B WHERE (B.MacNum=DEVSUPERITEMS.MacNum) AND (B.ItemText='" & OldCode & "') AND (B.ItemType=" & DevSuperModes.DialCode & ")))"
                        CmdList.Add(UpdCmd)
                        UpdCmd = String.Format(NewCmd, "DEVSUPERITEMS", "ItemText") & " AND (ItemType=" & DevSuperModes.DialCode & ")"
                        CmdList.Add(UpdCmd)
                    End If
                End If

                'SIPINTERCOM (Note: Not for virtual dial codes!)
                If (Not IsVirtual) Then
                    UpdCmd = String.Format("(A.DialCode='{0}')", OldCode)
                    UpdCmd = String.Format(FlagCmd, "SIPINTERCOM", UpdCmd)
                    CmdList.Add(UpdCmd)
                    If (Len(NewCode) = 0) Then
                        UpdCmd = "DELETE FROM SIPINTERCOM WHERE (DialCode='" & OldCode & "')"
                        CmdList.Add(UpdCmd)
                    Else
                        ' Same de-duplication as for hunt groups, keyed only on MacNum.
                        UpdCmd = "DELETE FROM SIPINTERCOM WHERE (DialCode='" & NewCode & "') AND (EXISTS (SELECT B.* FROM SIPINTERCOM AS B WHERE (B.MacNum=SIPINTERCOM.MacNum) AND (B.DialCode='" & OldCode & "')))"
                        CmdList.Add(UpdCmd)
                        UpdCmd = String.Format(NewCmd, "SIPINTERCOM", "DialCode")
                        CmdList.Add(UpdCmd)
                    End If
                End If

                'RELAYS848 table
                Dim RelayOption_List As New List(Of Integer)
                Dim RelayOption_Cond As String
                RelayOption_List.Clear()

                'Sort option changes based on whether current record is virtual or not.
                If (IsVirtual) Then
                    'Only virtual codes are used in current record.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.VirtRelay)
                Else
                    'Device name/path or group are used in current record.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.CtrlGroup)
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.Device)
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.DevicePath)
                End If
                ' The FollowFormat values listed here are the only ones rewritten. OFF rows are
                ' included only under ForceSync or when the old code has no other references, so
                ' conflicting references left in OFF rows keep the old code.
                If (ForceSync) Then
                    'Always sync changes, even if being done transparently.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                Else
                    If (Not IsConflicting) Then
                        'If not being used elsewhere, then it's safe to always replace.
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                    End If
                End If

                'Now merge record update conditions
                RelayOption_Cond = Build_FieldMatchCond("A.FollowFormat", RelayOption_List)
                UpdCmd = String.Format("(A.FollowCode='{0}') AND {1}",
                                       OldCode, RelayOption_Cond)
                UpdCmd = String.Format(FlagCmd, "RELAYS848", UpdCmd)
                ' The flag command runs inside an EXISTS subquery on alias A, while the update
                ' below runs on RELAYS848 itself. For that reason the "A." prefix is removed from
                ' the condition next.
                CmdList.Add(UpdCmd)

                'For updating go replaced "A." with blank in select command.
                RelayOption_Cond = Replace(RelayOption_Cond, "A.FollowFormat", "FollowFormat")

                ' A blank new code disables following, with FollowCode 'OFF', FollowRelay 0 and
                ' FollowFormat OFF, instead of writing an empty code.
                If (Len(NewCode) = 0) Then
                    'New code is blank, so explicitly set relay value to "follow disabled".
                    UpdCmd = "UPDATE RELAYS848 SET " &
                             "FollowCode='OFF', " &
                             "FollowRelay=0, " &
                             "FollowFormat=" & DeviceEnums.CodeMapFormats.Unknown &
                             " WHERE (FollowCode='" & OldCode & "') AND " & RelayOption_Cond
                Else
                    'Do regular sync of codes.
                    UpdCmd = String.Format(NewCmd, "RELAYS848", "FollowCode") & " AND " & RelayOption_Cond
                End If
                CmdList.Add(UpdCmd)

                'INPUTS848 table
                RelayOption_List.Clear()

                'Sort option changes based on whether current record is virtual or not.
                If (IsVirtual) Then
                    'Only virtual codes are used in current record.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.VirtRelay)
                Else
                    'Device name/path or group are used in current record.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.CtrlGroup)
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.Device)
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.DevicePath)
                End If

                If (ForceSync) Then
                    'Always sync changes, even if being done transparently.
                    RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                Else
                    If (Not IsConflicting) Then
                        'If not being used elsewhere, then it's safe to always replace.
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                    End If
                End If

                'Now merge record update conditions
                RelayOption_Cond = Build_FieldMatchCond("A.DestFormat", RelayOption_List)
                ' Only rows with DestGroup False are flagged or changed. Group destinations in
                ' INPUTS848 keep their code.
                UpdCmd = String.Format("(A.DestCode='{0}') AND {1} AND {2}",
                                       OldCode, RelayOption_Cond, BoolCond("A.DestGroup", False))
                UpdCmd = String.Format(FlagCmd, "INPUTS848", UpdCmd)
                CmdList.Add(UpdCmd)

                'For updating go replaced "A." with blank in select command.
                RelayOption_Cond = Replace(RelayOption_Cond, "A.DestFormat", "DestFormat")

                ' A blank new code clears the destination completely: empty code, relay 0, not a
                ' group, format Unknown.
                If (Len(NewCode) = 0) Then
                    UpdCmd = "UPDATE INPUTS848 SET DestCode='', DestRelay=0, DestGroup=" & FixBool(False) & ", DestFormat=" & DeviceEnums.CodeMapFormats.Unknown & " WHERE (DestCode='" & OldCode & "') AND " & BoolCond("DestGroup", False) & " AND " & RelayOption_Cond
                Else
                    UpdCmd = "UPDATE INPUTS848 SET DestCode='" & NewCode & "' WHERE (DestCode='" & OldCode & "') AND " & BoolCond("DestGroup", False) & " AND " & RelayOption_Cond
                End If
                CmdList.Add(UpdCmd)

                'Perform all of the code syncs.
                If (Success) Then
                    Try
                        If (Not PerformMultiCommands(CmdList, ChangesMade)) Then
                            'One more Device Type(s) and channel(s) in the bundle did not 
                            'have their UpdateRequired flags set!
                            Success = False
                        End If
                    Catch ex As Exception
                        Success = False
                        Trace.WriteLine(ex.ToString)
                    End Try

                    ' AnyChanged follows ChangesMade even when the batch reported failure.
                    If (ChangesMade) Then AnyChanged = True
                End If

                'RELAYGROUPMEMS table (only if the previous syncs succeeded).
                If (Success) Then
                    ' RELAYGROUPMEMS runs as a second batch, only after the first one succeeded.
                    ' It adds no per-table flag command; the affected boxes are flagged together
                    ' by device condition once changes are made.
                    CmdList.Clear()
                    ChangesMade = False
                    RelayOption_List.Clear()

                    'Sort option changes based on whether current record is virtual or not.
                    If (IsVirtual) Then
                        'Only virtual codes are used in current record.
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.VirtRelay)
                    Else
                        'Device name/path or group are used in current record.
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.CtrlGroup)
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.Device)
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.DevicePath)
                    End If

                    If (ForceSync) Then
                        'Always sync changes, even if being done transparently.
                        RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                    Else
                        If (Not IsConflicting) Then
                            'If not being used elsewhere, then it's safe to always replace.
                            RelayOption_List.Add(DeviceEnums.CodeMapFormats.Unknown)
                        End If
                    End If


                    'Now merge record update conditions
                    RelayOption_Cond = Build_FieldMatchCond("DestFormat", RelayOption_List)

                    ' The condition has no alias here because it is used directly against
                    ' RELAYGROUPMEMS.
                    If (Len(NewCode) = 0) Then
                        UpdCmd = "DELETE FROM RELAYGROUPMEMS " &
                                 "WHERE (DestCode='" & OldCode & "') AND " & RelayOption_Cond
                        CmdList.Add(UpdCmd)
                    Else
                        'Build condition to check if code/group is already configured 
                        'for the new code.
                        ReferencesByFormat = Replace(RelayOption_Cond, "DestFormat", "B.DestFormat")
                        ' Rows already at NewCode are removed when a twin with the same DialCode
                        ' and DestRelay still holds OldCode in a matching format. The subquery
                        ' needs the "B." prefix, so DestFormat was rewritten into
                        ' ReferencesByFormat.
                        UpdCmd = "DELETE FROM RELAYGROUPMEMS " &
                                 "WHERE (DestCode='" & NewCode & "') AND " &
                                 "(EXISTS (SELECT B.* FROM RELAYGROUPMEMS AS B " &
                                         "WHERE " &
                                         "(B.DialCode=RELAYGROUPMEMS.DialCode) AND " &
                                         "(B.DestRelay=RELAYGROUPMEMS.DestRelay) AND " &
                                         "(B.DestCode='" & OldCode & "') AND " & ReferencesByFormat &
                                     "))"
                        CmdList.Add(UpdCmd)
                        UpdCmd = String.Format(NewCmd, "RELAYGROUPMEMS", "DestCode") & " AND " & RelayOption_Cond
                        CmdList.Add(UpdCmd)
                    End If

                    'Perform all of the code syncs.
                    If (Success) Then
                        Try
                            If (Not PerformMultiCommands(CmdList, ChangesMade)) Then
                                'One more Device Type(s) and channel(s) in the bundle did not 
                                'have their UpdateRequired flags set!
                                Success = False
                            End If
                        Catch ex As Exception
                            Success = False
                            Trace.WriteLine(ex.ToString)
                        End Try

                        If (ChangesMade) Then
                            AnyChanged = True
                            If (Success) Then
                                'For safety only, we reset the update required flag for
                                'box types that could be affected by these table changes.
                                Success = Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.UsesCodes)
                            End If
                        End If
                    End If
                End If

            End If 'Updates allowed.

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function Channels_SynchSingleDesc(ByVal MacNum As String,
                                              ByVal NewName As String, ByVal OldName As String,
                                              ByVal MaxDescLength As Integer, ByVal AlsoSynchCID As Boolean,
                                              ByRef CodeListChanged As Boolean) As Boolean
        'PURPOSE: Change the value of Channel zero's description to updated value (if changed).
        'NOTES:   * OldName and NewName must both be complete device path values.
        '         * The "NewName" value will be trimmed (if needed) before setting it 
        '           as the channel name value.
        '         * If the old channel name = NewName, or the old channel name wasn't OldName,
        '           or no name was set, then no change is made.
        Dim Success As Boolean
        Dim NameChanged As Boolean, DescChanged As Boolean
        Dim Dbms As System.Data.Common.DbDataAdapter
        Dim row As DataRow
        Dim dt As DataTable
        Dim SQL As String
        Dim tOld As String, tNew As String
        Dim DescOld As String = ""
        Dim DescNew As String = ""

        Try
            Success = True : CodeListChanged = False
            NameChanged = False : DescChanged = False

            SQL = "SELECT MacNum, Channel, CIDName, Description FROM CHANNELS WHERE (Channel=0) " &
                  "AND (MacNum='" & FixString(MacNum) & "')"
            dt = New DataTable("CHANNELS")
            Using dt
                Dbms = GetDbDataAdapter(SQL)
                Using Dbms
                    ' FillSchema loads the key columns, which DbCommandBuilder needs to generate
                    ' the UPDATE used further down.
                    Dbms.FillSchema(dt, SchemaType.Source)
                    Dbms.Fill(dt)

                    ' A device without a channel zero row succeeds with no change.
                    If (dt.Rows.Count > 0) Then
                        row = dt.Rows(0)

                        ' Caller ID names are capped at 15 characters. The stored name is replaced
                        ' only if it is empty or still equals the truncated old name, so a name
                        ' typed in by hand is kept. For example, with OldName "Main Hall/Door 1"
                        ' the old form is "Main Hall/Door" after trimming, and only a stored value
                        ' equal to that is overwritten.
                        If (AlsoSynchCID) Then
                            ' A null CIDName makes CStr throw; the outer handler then returns
                            ' False and nothing is written.
                            tOld = CStr(row.Item("CIDName"))
                            tNew = Trim(Mid(NewName, 1, 15))
                            If (StrComp(tOld, tNew) <> 0) Then
                                If (Len(tOld) = 0 And Len(tNew) > 0) Then
                                    row.Item("CIDName") = tNew : NameChanged = True
                                ElseIf (StrComp(tOld, Trim(Mid(OldName, 1, 15))) = 0) Then
                                    row.Item("CIDName") = tNew : NameChanged = True
                                End If
                            End If
                        End If

                        If (MaxDescLength > 0) Then
                            DescOld = CStr(row.Item("Description"))
                            DescNew = Trim(Mid(NewName, 1, MaxDescLength))
                            If (StrComp(DescOld, DescNew) <> 0) Then
                                If (Len(DescOld) = 0 And Len(DescNew) > 0) Then
                                    row.Item("Description") = DescNew : DescChanged = True
                                ElseIf (StrComp(DescOld, Trim(Mid(OldName, 1, MaxDescLength))) = 0) Then
                                    row.Item("Description") = DescNew : DescChanged = True
                                End If
                            End If
                        End If

                        If (NameChanged Or DescChanged) Then
                            Using objBuilder As System.Data.Common.DbCommandBuilder = GetDbCommandBuilder(Dbms)
                                Dbms.UpdateCommand = objBuilder.GetUpdateCommand
                                PerformUpdate(Dbms, dt)
                            End Using
                        End If

                        'Sync the code list if the description has changed.
                        'NOTE: Since channel zero is special, we leave the other channels
                        '  independent of the settings in channel zero.
                        If (DescChanged) Then
                            ' Only a description change is pushed to the code list. A caller ID
                            ' change alone leaves it as it is.
                            If (Not CodeList_UpdateDesc(MacNum, 0, 1, DescNew, DescOld, CodeListChanged)) Then
                                Success = False 'Code didn't get updated in the CODELIST records!
                            End If
                        End If

                    End If
                End Using
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Channels_TrimDescriptions(ByVal MacNum As String, ByVal MaxDescLength As Integer, ByRef AnyChanged As Boolean) As Boolean
        Dim Success As Boolean
        Dim SQL As String
        Dim Channel As Integer
        Dim DescOld As String, DescNew As String
        Dim row As DataRow
        Dim dt As DataTable
        Dim Cmd As System.Data.Common.DbCommand

        Try
            ' MaxDescLength of zero or less returns False here, whereas the single-description
            ' sync treats it as "skip descriptions".
            Success = True : AnyChanged = False

            'Quick out if we are not trimming entries.
            If (MaxDescLength <= 0) Then Return False

            SQL = "SELECT MacNum, Channel, Description FROM CHANNELS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY Channel"
            dt = FillDataTable("CHANNELS", SQL)
            Using dt
                ' A device with no channels succeeds with nothing to trim.
                If (dt.Rows.Count <= 0) Then Return True

                'Update the description so that the maximum length is honored.
                SQL = "UPDATE CHANNELS SET Description=? WHERE (MacNum=?) AND (Channel=?)"
                Cmd = GetDbCommand(SQL)
                Using Cmd
                    For Each row In dt.Rows
                        Try
                            Channel = CInt(row.Item("Channel"))
                            ' A null Description makes CStr throw; that row is skipped and Success
                            ' becomes False, but the remaining rows are still processed.
                            DescOld = CStr(row.Item("Description"))

                            ' Truncation does not trim spaces, unlike the sync. With a limit of
                            ' 10, "Front Door Left" becomes "Front Door", and "Front Door  Left"
                            ' with two spaces also becomes "Front Door" only because the cut
                            ' happens before the spaces.
                            If (DescOld IsNot Nothing) AndAlso (DescOld.Length > MaxDescLength) Then
                                'Truncate the name, and save it back.
                                DescNew = Mid(DescOld, 1, MaxDescLength)

                                'Update current channel in Database
                                Cmd.Parameters.Clear()
                                ' The ? placeholders are positional, so parameters must be added
                                ' in the order Description, MacNum, Channel.
                                Cmd.Parameters.Add(GetDbParameter("@Description", DescNew))
                                Cmd.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                Cmd.Parameters.Add(GetDbParameter("@Channel", Channel))
                                ' Exactly one row is expected per MacNum and Channel. Any other
                                ' count marks the trim as failed.
                                If (PerformCommand(Cmd) = 1) Then
                                    AnyChanged = True
                                Else
                                    Success = False
                                End If

                            End If

                        Catch ex As Exception
                            Success = False
                            Trace.WriteLine(ex.ToString)
                        End Try
                    Next row

                End Using
            End Using

            Return Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region 'CHANNELS table - Code Changes

End Class
