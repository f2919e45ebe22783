' Loads one category of device configuration into the database per private function: groups,
' static cache, caller-ID ringing, code translation, comments, control groups, 848 inputs, relays,
' syslog and network settings, broadcast subnets, SIP channels, group DTMF, code, lockdown and
' supervisor lists, time zones, group members and the box list. Every function follows the same
' path. It clears ReadVals.NeedsUpdate, checks DEVINFO for the device type, version or feature
' set, calls the matching ReadMulti reader to fill lists through ByRef arguments, and writes them
' through dbAccess only when ReadVals.ChangeDB is set. In MissingOnly mode most categories are
' skipped outright, while comments, the 848 items, syslog, advanced network and SIP channels look
' up what is already stored and read only the gaps. Each function returns True when it succeeds or
' has nothing to do, and False when a reader or database call fails or an exception is caught and
' traced.
#Region " Imports "

Imports VoipDataAccess.DataItems

#End Region

Partial Friend Class clsFileReader

#Region " Private Methods "

    ''' <summary>
    ''' Reads the device's group cache and its group members, then stores both for the box.
    ''' UsedGroups is replaced with a fresh empty list near the start of the function. It is filled
    ''' with the group keys only when the read yields at least one group, so callers get an empty
    ''' list in MissingOnly mode or when the device has no group cache.
    ''' </summary>
    Private Function ReadBaseGroups(ByRef ReadVals As clsReadVals, ByRef UsedGroups As List(Of String)) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String
            Dim DevVers As System.Version
            Dim ToolVers As System.Version
            Dim NeedUpdate As Boolean
            Dim HasScope As Boolean
            Dim HasDefault As Boolean
            Dim HasMembers As Boolean
            Dim HasMulticast As Boolean
            Dim GroupList As Dictionary(Of String, dbGroup) = Nothing
            Dim GroupMemList As Dictionary(Of String, dbGroupMember) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj
            UsedGroups = New List(Of String)

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                ' Scope, member and multicast support are all judged by device version alone. They
                ' are passed on to the reader and to the database add, so both see the same
                ' feature set.
                If DEVINFO(DevType).HasGroupCache Then
                    HasScope = DEVINFO(DevType).ScopeDefs.HasFeature(DevVers)
                    HasMembers = DEVINFO(DevType).GroupMembers.HasFeature(DevVers)
                    HasMulticast = DEVINFO(DevType).GroupMulticast.HasFeature(DevVers)

                    'get required version if needed
                    If HasMulticast Then
                        ToolVers = Nothing
                        If Not dbAccess.Boxes_GetToolVersion(MacNum, ToolVers) Then
                            CanProcess = False
                        ElseIf Not VoipDeviceInfo.VersFuncs.ProperToolForGroupMulticast(ToolVers) Then
                            HasMulticast = False
                        End If
                    End If

                    'read groups
                    If CanProcess Then
                        ' GroupList and GroupMemList start as Nothing and are filled by the reader
                        ' through ByRef arguments. The three feature flags go with them so the
                        ' reader knows which optional parts apply to this device.
                        If Not ReadMultiGroups(ReadVals, HasMembers, HasMulticast, HasScope, GroupList, GroupMemList) Then
                            CanProcess = False
                        Else
                            ' The null and count check keeps UsedGroups as the empty list from
                            ' init when no groups were parsed. For example, keys "1", "5" and
                            ' "999" become a three-item UsedGroups list.
                            If GroupList IsNot Nothing AndAlso GroupList.Count > 0 Then
                                UsedGroups = GroupList.Keys.ToList
                            End If

                            'process them
                            If ReadVals.ChangeDB Then
                                'populate
                                If CanProcess Then
                                    ' The box's default-group flag is set exactly when the parsed
                                    ' groups contain the key "999". It is written before the
                                    ' groups themselves, so a failure here stops the group and
                                    ' member writes.
                                    HasDefault = GroupList.ContainsKey("999")
                                    If Not dbAccess.Boxes_SetHasDefaultGroup(MacNum, HasDefault) Then CanProcess = False
                                End If
                                If CanProcess Then
                                    ' The add reports through NeedUpdate whether further updating
                                    ' is required. That result is copied into ReadVals.NeedsUpdate
                                    ' only when the add itself succeeded.
                                    If Not dbAccess.Groups_AddForBoxOnLoad(MacNum, HasMulticast, HasScope, GroupList, NeedUpdate) Then
                                        CanProcess = False
                                    ElseIf NeedUpdate Then
                                        ReadVals.NeedsUpdate = True
                                    End If
                                End If
                                If CanProcess Then
                                    ' Members are written only after the default flag and the
                                    ' groups have both been stored. Any earlier failure leaves the
                                    ' member table untouched for this box.
                                    If Not dbAccess.GroupMemList_AddForBoxOnLoad(MacNum, GroupMemList) Then CanProcess = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            ' Any exception in this loader is written to Trace and turned into a False result. No
            ' exception is rethrown to the caller, and the same handling closes every function
            ' below.
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the static cache and, on devices that keep one, the set of used codes. Both are then
    ''' stored for the box together with its dial code length.
    ''' </summary>
    Private Function ReadBaseStaticCache(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim MacNum As String
            Dim DevType As Integer
            Dim UseUsedCache As Boolean
            Dim HasUsedCache As Boolean
            Dim DialCodeLength As Integer
            Dim UsedCodes As HashSet(Of String) = Nothing
            Dim CacheList As List(Of dbStaticCache) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).HasStaticCache Then
                    'read used codes if any
                    If DEVINFO(DevType).HasUsedCache Then
                        UseUsedCache = True
                        ' If the used codes cannot be read, the static cache read is skipped as
                        ' well. The function then returns False.
                        If Not ReadMultiUsedCodes(ReadVals, UsedCodes) Then CanProcess = False
                    End If
                    If CanProcess Then
                        If Not ReadMultiStaticCache(ReadVals, CacheList) Then
                            CanProcess = False
                        ElseIf ReadVals.ChangeDB Then
                            'process static cache
                            DialCodeLength = dbAccess.Boxes_GetDialCodeLength(MacNum)
                            ' HasUsedCache is an output of the add. When it comes back True, the
                            ' caller is told through NeedsUpdate that an update is needed.
                            If Not dbAccess.StaticCache_AddForBoxOnLoad(MacNum, CacheList, UseUsedCache, DialCodeLength, UsedCodes, HasUsedCache) Then
                                CanProcess = False
                            ElseIf HasUsedCache Then
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the caller-ID ringing entries when the device type supports them. The returned list is
    ''' written as is, with no MacNum argument at this level.
    ''' </summary>
    Private Function ReadBaseCIDRinging(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim RingList As List(Of dbCIDRinging) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).HasCIDRinging Then
                    If Not ReadMultiCIDRinging(ReadVals, RingList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.CIDRinging_Add(RingList) Then
                            CanProcess = False
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads code translations. Support is checked against both the feature set and the version,
    ''' unlike the version-only checks used for groups and the box list.
    ''' </summary>
    Private Function ReadBaseCodeTrans(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim TransList As List(Of dbCodeTrans) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).CodeTranslation.HasFeature(DevFeat, DevVers) Then
                    If Not ReadMultiCodeTrans(ReadVals, TransList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.CodeTrans_Add(TransList) Then
                            CanProcess = False
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Comments are the only category here read in both modes without a device capability check. In
    ''' MissingOnly mode the database is checked first.
    ''' </summary>
    Private Function ReadBaseComments(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim MacNum As String = ""
            Dim CommentText As String = ""
            Dim DoReadComments As Boolean

            'init
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum

            'we always read comments, so if in missing only
            'mode, then those are only read if there is no
            'comment for the updated box in the db
            If Not ReadVals.MissingOnly Then
                DoReadComments = True
            ElseIf Not dbAccess.Comments_Exists(MacNum) Then
                DoReadComments = True
            End If

            ' When MissingOnly is set and the box already has a comment, DoReadComments stays
            ' False. The function then returns True without reading anything.
            If DoReadComments Then
                If Not ReadMultiComments(ReadVals, CommentText) Then
                    CanProcess = False
                ElseIf ReadVals.ChangeDB Then
                    ' A single AddEdit call keyed by MacNum stores the text whether or not a
                    ' comment row already exists.
                    If Not dbAccess.Comments_AddEdit(MacNum, CommentText) Then
                        CanProcess = False
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads control groups and their members and stores them as relay groups for the box. An empty
    ''' device list is not written; instead it is compared with what the database already holds.
    ''' </summary>
    Private Function ReadBaseControlGroups(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String
            Dim NeedUpdate As Boolean
            Dim GroupList As List(Of dbControlGroup) = Nothing
            Dim GroupMemList As List(Of dbControlGroupMems) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).HasControlGroups Then
                    If Not ReadMultiControlGroups(ReadVals, GroupList, GroupMemList) Then
                        CanProcess = False
                    ElseIf GroupList.Count = 0 Then
                        If dbAccess.RelayGroup_GetNumGroups(True) > 0 Then ReadVals.NeedsUpdate = True
                    ElseIf Not dbAccess.RelayGroup_AddForBoxOnLoad(MacNum, GroupList, NeedUpdate) Then
                        CanProcess = False
                    Else
                        If NeedUpdate Then ReadVals.NeedsUpdate = True
                        ' Empty member lists follow the same rule as empty group lists: no write,
                        ' and NeedsUpdate is raised if any members are already stored.
                        If GroupMemList.Count = 0 Then
                            If dbAccess.RelayGroupMems_GetNumMembers > 0 Then ReadVals.NeedsUpdate = True
                        ElseIf Not dbAccess.RelayGroupMems_AddForBoxOnLoad(GroupMemList, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads one record per 848 input, numbered 0 to Inputs-1. This loader does not skip
    ''' MissingOnly mode; it narrows the read to the input numbers missing from the database.
    ''' </summary>
    Private Function ReadBase848Inputs(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Dim NumInputs As Integer
            Dim LoadedList As HashSet(Of Integer) = Nothing
            Dim NeededList As List(Of Integer) = Nothing
            Dim ItemList As List(Of dbInput848) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            'how many
            NumInputs = ReadVals.Inputs

            'process if device has this capability
            If DEVINFO(DevType).Use848Values And (NumInputs > 0) Then
                'get loaded nums if only adding missing
                LoadedList = New HashSet(Of Integer)
                ' Both sets are created fresh. In full mode LoadedList stays empty, so every input
                ' number counts as needed.
                NeededList = New List(Of Integer)
                ' Loaded numbers are fetched only in MissingOnly mode. A failed lookup stops the
                ' read instead of reloading everything.
                If CanProcess AndAlso ReadVals.MissingOnly AndAlso Not dbAccess.Inputs848_GetLoadedNums(MacNum, LoadedList) Then CanProcess = False

                'build list of items we need to load
                If CanProcess Then
                    ' For example, 4 inputs with {0, 2} already loaded gives a needed list of 1
                    ' and 3. In full mode the same device gives 0 through 3.
                    For InNum As Integer = 0 To NumInputs - 1
                        If Not LoadedList.Contains(InNum) Then NeededList.Add(InNum)
                    Next
                End If

                'add if needed
                If CanProcess AndAlso NeededList.Count > 0 Then
                    ' The reader receives the needed numbers. When every input is already loaded,
                    ' the list is empty, this call is skipped and the function returns True.
                    If Not ReadMulti848Inputs(ReadVals, ItemList, NeededList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.Inputs848_Add(ItemList) Then CanProcess = False
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads one record per 848 relay. It follows the same missing-number scheme as the input
    ''' loader, using the relay count and the relay tables.
    ''' </summary>
    Private Function ReadBase848Relays(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Dim NumRelays As Integer
            Dim LoadedList As HashSet(Of Integer) = Nothing
            Dim NeededList As List(Of Integer) = Nothing
            Dim ItemList As List(Of dbRelay848) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            'how many
            NumRelays = ReadVals.Relays

            'process if device has this capability
            If DEVINFO(DevType).Use848Values And (NumRelays > 0) Then
                'get loaded nums if only adding missing
                LoadedList = New HashSet(Of Integer)
                NeededList = New List(Of Integer)
                ' Only MissingOnly mode consults the database. Otherwise the empty LoadedList
                ' makes every relay number from 0 to Relays-1 needed.
                If CanProcess AndAlso ReadVals.MissingOnly AndAlso Not dbAccess.Relays848_GetLoadedNums(MacNum, LoadedList) Then CanProcess = False

                'build list of items we need to load
                If CanProcess Then
                    ' For example, 8 relays in full mode gives needed numbers 0 through 7. In
                    ' MissingOnly mode with {0..7} stored, nothing is needed and no read happens.
                    For InNum As Integer = 0 To NumRelays - 1
                        If Not LoadedList.Contains(InNum) Then NeededList.Add(InNum)
                    Next
                End If

                'add if needed
                If CanProcess AndAlso NeededList.Count > 0 Then
                    ' ItemList is filled by the reader only for the numbers in NeededList. It is
                    ' written only when ChangeDB is set.
                    If Not ReadMulti848Relays(ReadVals, ItemList, NeededList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.Relays848_Add(ItemList) Then CanProcess = False
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the single syslog settings record for devices using 848 values. In MissingOnly mode it
    ''' reloads only when the box has no stored record.
    ''' </summary>
    Private Function ReadBase848Syslog(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Dim ParamsList As dbSyslog = Nothing
            Dim curSyslog As dbSyslog = Nothing
            Dim IsNeeded As Boolean

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            'process if device has this capability
            If DEVINFO(DevType).Use848Values Then
                'see if need to load it
                If Not ReadVals.MissingOnly Then
                    ' Full mode reads the record unconditionally once the capability check passes.
                    IsNeeded = True
                ElseIf Not dbAccess.Syslog_GetItem(curSyslog, MacNum) Then
                    IsNeeded = True
                ElseIf curSyslog Is Nothing Then
                    IsNeeded = True
                End If

                'read if needed
                If IsNeeded Then
                    ' ParamsList is filled by the reader and written as a whole. No per-field
                    ' merge with curSyslog takes place.
                    If Not ReadMulti848Syslog(ReadVals, ParamsList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.Syslog_Add(ParamsList) Then CanProcess = False
                    End If
                End If
            End If

            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the advanced network settings record. It uses the same needed-check as the syslog
    ''' loader: always in full mode, and in MissingOnly mode only when no stored record can be
    ''' fetched.
    ''' </summary>
    Private Function ReadBaseAdvNetwork(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Dim ParamsList As dbAdvNetwork = Nothing
            Dim curAdvNetwork As dbAdvNetwork = Nothing
            Dim IsNeeded As Boolean

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            'process if device has this capability
            If DEVINFO(DevType).Use848Values Then
                'see if need to load it
                If Not ReadVals.MissingOnly Then
                    IsNeeded = True
                ElseIf Not dbAccess.AdvNetwork_GetItem(curAdvNetwork, MacNum) Then
                    IsNeeded = True
                ElseIf curAdvNetwork Is Nothing Then
                    IsNeeded = True
                End If

                'read if needed
                If IsNeeded Then
                    If Not ReadMultiAdvNetwork(ReadVals, ParamsList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.AdvNetwork_Add(ParamsList) Then CanProcess = False
                    End If
                End If
            End If

            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads broadcast subnets for devices using 848 values. This category is skipped entirely in
    ''' MissingOnly mode.
    ''' </summary>
    Private Function ReadBaseBroadSubnets(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim SubList As List(Of dbBroadSubnet) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).Use848Values Then
                    If Not ReadMultiBroadSubnets(ReadVals, SubList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.BroadSubnets_Add(SubList) Then
                            CanProcess = False
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads SIP channels, extensions, controls, audio groups and servers in one pass. In
    ''' MissingOnly mode it loads only the channel numbers whose channel, first extension or control
    ''' is not yet stored.
    ''' </summary>
    Private Function ReadBaseSIPChannels(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Dim NumSIPChannels As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim NumChannels As Integer
            Dim HasSIPControl As Boolean
            Dim LoadedList As HashSet(Of Integer) = Nothing
            Dim LoadedFirstExtChanList As HashSet(Of Integer) = Nothing
            Dim LoadedSipControls As HashSet(Of Integer) = Nothing
            Dim NeededChanList As HashSet(Of Integer) = Nothing
            Dim NeededExtList As HashSet(Of Integer) = Nothing
            Dim NeededSipControlsList As HashSet(Of Integer) = Nothing
            Dim ChanList As List(Of dbSIPChannel) = Nothing
            Dim ExtList As List(Of dbSIPExtension) = Nothing
            Dim ControlsList As List(Of dbSIPControl) = Nothing
            Dim GroupList As List(Of dbSIPAudioGroup) = Nothing
            Dim SrvrList As List(Of dbSIPServer) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet
            NumChannels = ReadVals.Channels

            'see if they have it
            HasSIPControl = DEVINFO(DevType).SIPControl.HasFeature(DevVers)

            'how many
            NumSIPChannels = DEVINFO.GetNumSIPChannels(DevType, DevFeat, DevVers, NumChannels)

            'process if device has this capability
            If NumSIPChannels > 0 Then
                'create lists
                LoadedList = New HashSet(Of Integer)
                ' All six sets are created before any lookup. In full mode the loaded sets stay
                ' empty, so every channel number counts as needed in each category.
                LoadedFirstExtChanList = New HashSet(Of Integer)
                LoadedSipControls = New HashSet(Of Integer)
                NeededChanList = New HashSet(Of Integer)
                NeededExtList = New HashSet(Of Integer)
                NeededSipControlsList = New HashSet(Of Integer)
                'get loaded nums if only adding missing
                If CanProcess AndAlso ReadVals.MissingOnly Then
                    ' The lookups run in order and stop at the first failure. The control lookup
                    ' runs only when the device version supports SIP control.
                    If CanProcess AndAlso Not dbAccess.SIPChannels_GetLoadedNums(MacNum, LoadedList) Then CanProcess = False
                    If CanProcess AndAlso Not dbAccess.SIPExtensions_GetLoadedFirstExtChannels(MacNum, LoadedFirstExtChanList) Then CanProcess = False
                    If CanProcess And HasSIPControl AndAlso Not dbAccess.SIPControl_GetLoadedNums(MacNum, LoadedSipControls) Then CanProcess = False
                End If

                'build list of items we need to load
                If CanProcess Then
                    ' Each channel number 0 to NumSIPChannels-1 is checked against the three
                    ' loaded sets separately. For example, with 2 channels, stored channels {0}
                    ' and stored first extensions {0, 1}, only channel 1 is needed and no
                    ' extension is needed.
                    For ChanNum As Integer = 0 To NumSIPChannels - 1
                        If Not LoadedList.Contains(ChanNum) Then NeededChanList.Add(ChanNum)
                        If Not LoadedFirstExtChanList.Contains(ChanNum) Then NeededExtList.Add(ChanNum)
                        If HasSIPControl AndAlso Not LoadedSipControls.Contains(ChanNum) Then NeededSipControlsList.Add(ChanNum)
                    Next
                End If

                'add if needed
                If CanProcess AndAlso ((NeededChanList.Count > 0) Or (NeededExtList.Count > 0) Or (NeededSipControlsList.Count > 0)) Then
                    ' One reader fills all five lists. Audio groups and servers are read even in
                    ' MissingOnly mode, but they are stored only in full mode.
                    If Not ReadMultiSIPChannels(ReadVals, ChanList, ExtList, GroupList, SrvrList, ControlsList, NeededChanList, NeededExtList, NeededSipControlsList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' Channels are written first. Extensions, audio groups, controls and
                        ' servers are attempted only when the channel write succeeded.
                        If Not dbAccess.SIPChannels_Add(ChanList) Then
                            CanProcess = False
                        Else
                            If Not dbAccess.SIPExtensions_Add(ExtList) Then
                                CanProcess = False
                            ElseIf Not ReadVals.MissingOnly AndAlso Not dbAccess.SIPAudioGroups_Add(GroupList) Then   'only when adding/replacing all
                                CanProcess = False
                            End If
                            ' Controls are written only on devices with SIP control, matching the
                            ' version check used when building NeededSipControlsList.
                            If HasSIPControl AndAlso Not dbAccess.SIPControl_Add(ControlsList) Then CanProcess = False
                            If Not ReadVals.MissingOnly AndAlso Not dbAccess.SIPServers_Add(SrvrList) Then  'only when adding/replacing all
                                CanProcess = False
                            End If
                        End If
                    End If
                End If
            End If

            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads group auto-dial entries. It runs when the device supports either automatic DTMF or
    ''' automatic SIP for groups, and both flags go to the reader.
    ''' </summary>
    Private Function ReadBaseGroupDTMF(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim HasDTMF As Boolean
            Dim HasSIP As Boolean
            Dim DTMFList As List(Of dbGroupDTMF) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet

            'only read if not adding missing
            If Not ReadVals.MissingOnly Then
                'ignore if only adding missing and config info is already in db
                HasDTMF = DEVINFO(DevType).HasGroupAutoDTMF(DevFeat, DevVers)
                ' Either flag alone is enough to trigger the read, so the reader must cope with
                ' only one of the two being supported.
                HasSIP = DEVINFO(DevType).HasGroupAutoSIP(DevFeat, DevVers)
                If HasDTMF Or HasSIP Then
                    If Not ReadMultiGroupDTMF(ReadVals, DTMFList, HasDTMF, HasSIP) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.GroupDTMF_Add(DTMFList) Then
                            CanProcess = False
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the code list. The add reports whether a further update is needed, and an empty read
    ''' is compared with the database instead of being written.
    ''' </summary>
    Private Function ReadBaseCodeList(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim MacNum As String
            Dim DevType As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim NeedUpdate As Boolean
            Dim ListOut As List(Of dbCodeList) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).CodeList.HasFeature(DevFeat, DevVers) Then
                    If Not ReadMultiCodeList(ReadVals, ListOut) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' An empty list is not stored. If the database holds any code list
                        ' records, NeedsUpdate is raised and the result stays True.
                        If ListOut.Count = 0 Then
                            If dbAccess.CodeList_GetNumRecs(True) > 0 Then ReadVals.NeedsUpdate = True
                        ElseIf Not dbAccess.CodeList_AddForBoxOnLoad(MacNum, ListOut, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the lockdown list. CanProcess is declared outside the Try block so the Catch can set
    ''' it and it serves directly as the return value.
    ''' </summary>
    Private Function ReadBaseLockdownList(ByRef ReadVals As clsReadVals) As Boolean
        Dim CanProcess As Boolean
        Try
            Dim MacNum As String
            Dim DevType As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim NeedUpdate As Boolean
            Dim ListOut As List(Of dbLockdown) = Nothing

            'init
            CanProcess = True
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).LockdownList.HasFeature(DevFeat, DevVers) Then
                    If Not ReadMultiLockdownList(ReadVals, ListOut) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' As with the code list, an empty read is not written. Any stored lockdown
                        ' records raise NeedsUpdate instead.
                        If ListOut.Count = 0 Then
                            If dbAccess.Lockdown_GetNumRecs(True) > 0 Then ReadVals.NeedsUpdate = True
                        ElseIf Not dbAccess.Lockdown_AddForBoxOnLoad(MacNum, ListOut, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CanProcess = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return CanProcess
    End Function

    ''' <summary>
    ''' Reads the ext super list with the same structure as the lockdown loader: feature set and
    ''' version check, empty-list comparison, and NeedUpdate propagation.
    ''' </summary>
    Private Function ReadBaseExtSuperList(ByRef ReadVals As clsReadVals) As Boolean
        Dim CanProcess As Boolean
        Try
            Dim MacNum As String
            Dim DevType As Integer
            Dim DevVers As System.Version
            Dim DevFeat As VoipDeviceInfo.FeatureSet
            Dim NeedUpdate As Boolean
            Dim ListOut As List(Of dbExtSuperList) = Nothing

            'init
            CanProcess = True
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            DevFeat = ReadVals.FeatSet

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).ExtSuperList.HasFeature(DevFeat, DevVers) Then
                    If Not ReadMultiExtSuperList(ReadVals, ListOut) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' An empty list leaves the table untouched. If any records already exist,
                        ' NeedsUpdate is set.
                        If ListOut.Count = 0 Then
                            If dbAccess.ExtSuperList_GetNumRecs(True) > 0 Then ReadVals.NeedsUpdate = True
                        ElseIf Not dbAccess.ExtSuperList_AddForBoxOnLoad(MacNum, ListOut, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CanProcess = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return CanProcess
    End Function

    ''' <summary>
    ''' Reads named time zones, only for devices whose time level is NamedZones. Every other time
    ''' level is skipped with a True result.
    ''' </summary>
    Private Function ReadBaseTimeZones(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim TimeList As List(Of dbTimeZone) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).TimeLevel = VoipDeviceInfo.DeviceEnums.TimeLevels.NamedZones Then
                    If Not ReadMultiTimeZones(ReadVals, TimeList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        If Not dbAccess.TimeZones_Add(TimeList) Then
                            CanProcess = False
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the group member list. Scope support is worked out before the MissingOnly check, but
    ''' it is used only by the database add.
    ''' </summary>
    Private Function ReadBaseGroupMemList(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String
            Dim DevVers As System.Version
            Dim NeedUpdate As Boolean
            Dim HasScope As Boolean
            Dim MemList As List(Of dbGroupMember) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj

            'see if have scope
            HasScope = DEVINFO(DevType).ScopeDefs.HasFeature(DevVers)

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                ' Both the member list feature and the scope check depend on the version alone,
                ' not on the feature set.
                If DEVINFO(DevType).GroupMemList.HasFeature(DevVers) Then
                    If Not ReadMultiGroupMemList(ReadVals, MemList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' HasScope tells the add whether scope data applies. NeedUpdate from the
                        ' add is copied into ReadVals only on success.
                        If Not dbAccess.GroupMemList_AddOnLoad(MacNum, HasScope, MemList, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the box list. The database add also receives the device type and version object,
    ''' alongside MacNum and the list that was read.
    ''' </summary>
    Private Function ReadBaseBoxList(ByRef ReadVals As clsReadVals) As Boolean
        Dim Result As Boolean
        Try
            Dim CanProcess As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String
            Dim DevVers As System.Version
            Dim NeedUpdate As Boolean
            Dim MemList As List(Of dbBoxList) = Nothing

            'init
            ReadVals.NeedsUpdate = False
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj

            'ignore if only adding missing and config info is already in db
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).BoxList.HasFeature(DevVers) Then
                    If Not ReadMultiBoxList(ReadVals, MemList) Then
                        CanProcess = False
                    ElseIf ReadVals.ChangeDB Then
                        ' A successful add can request a further update through NeedUpdate, which
                        ' is passed on to ReadVals.NeedsUpdate.
                        If Not dbAccess.BoxList_AddOnLoad(MacNum, DevType, DevVers, MemList, NeedUpdate) Then
                            CanProcess = False
                        ElseIf NeedUpdate Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If

            'done
            Result = CanProcess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try
        Return Result
    End Function

#End Region

End Class
