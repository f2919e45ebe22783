#Region "Imports statements"

Imports System.Text

Imports SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.DBSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo.DeviceEnums

#End Region

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Boxes database methods"

#Region "Private routines"

    ''' <summary>
    ''' Returns an SQL condition deciding whether a device row meets Params.CondType. It returns
    ''' "" when it cannot build one or on error.
    ''' </summary>
    Private Function DevConds_Build(ByVal Params As DevConditionParams) As String
        'Builds a WHERE condition

        Dim Cond As String
        Dim Prefix As String
        Dim CheckVer As Boolean
        Dim FeatType As FeatureTypes
        Dim Txt As StringBuilder

        DevConds_Build = ""
        FeatType = FeatureTypes.Unknown

        ' A Nothing Params, or a Nothing field name read via .Length, throws here, and the
        ' catch returns "". An empty DevTypeField also yields "", so callers must handle an
        ' empty condition.
        Try
            'Create the string builder
            Txt = New StringBuilder(800)

            'Check the main table
            If String.IsNullOrWhiteSpace(Params.MainTable) Then
                ' With no main table the BOXES columns are used. "A" and "A." both become
                ' "A.", so the field names are always qualified.
                Prefix = "BOXES."
            ElseIf Params.MainTable.EndsWith(".") Then
                Prefix = Params.MainTable
            Else
                Prefix = Params.MainTable & "."
            End If

            'See if we can do anything
            If Prefix.Length > 0 And Params.DevTypeField.Length > 0 Then
                'See if checking all versions
                If Params.CondType = DevConditionTypes.AnyDevice Then
                    'Build a condition that checks all device types
                    'Note: This is not a certain value, we are including units we do not yet support
                    Cond = "({0}{1} >= 0)"
                    ' For example, with the default prefix this gives "(BOXES.DevType >= 0)".
                    ' It matches every row with a non-negative type and ignores DEVCONDS,
                    ' versions and features.
                    Cond = String.Format(Cond, Prefix, Params.DevTypeField)
                    Txt.Append(Cond)
                Else
                    'Translate the condition type to a bool flag
                    Select Case Params.CondType
                        Case DevConditionTypes.AddressCalls
                            CheckVer = True
                            FeatType = FeatureTypes.IPMic
                        Case DevConditionTypes.AdjProxy
                            CheckVer = True
                            FeatType = FeatureTypes.DeviceSoftware3
                        Case DevConditionTypes.AudioMaster
                            CheckVer = True
                            FeatType = FeatureTypes.AnnunciatorSupport
                        Case DevConditionTypes.AudioMonitor
                            CheckVer = True
                            FeatType = FeatureTypes.DeviceMonitoring
                        Case DevConditionTypes.AudioPlay
                            CheckVer = True
                        Case DevConditionTypes.AutoSerial
                            CheckVer = True
                        Case DevConditionTypes.Built100G
                            CheckVer = True
                            FeatType = FeatureTypes.Ethernet100Mb
                        Case DevConditionTypes.Built1G
                            CheckVer = True
                            FeatType = FeatureTypes.Ethernet1Gb
                        Case DevConditionTypes.Built485
                            CheckVer = True
                        Case DevConditionTypes.BuiltMWire
                            CheckVer = True
                            FeatType = FeatureTypes.BuiltMWire
                        Case DevConditionTypes.CallTerm
                            CheckVer = True
                        Case DevConditionTypes.CardInfo
                            CheckVer = True
                            FeatType = FeatureTypes.DeviceSoftware
                        Case DevConditionTypes.CHMC48
                            CheckVer = True
                        Case DevConditionTypes.CICode
                            CheckVer = True
                        Case DevConditionTypes.CodeMapping
                            CheckVer = True
                        Case DevConditionTypes.Channelize
                            CheckVer = True
                        Case DevConditionTypes.DelaySettings
                            CheckVer = True
                        Case DevConditionTypes.DevVolumeOffset
                            CheckVer = True
                        Case DevConditionTypes.DirAnn
                            CheckVer = True
                            FeatType = FeatureTypes.FeatureLicense
                        Case DevConditionTypes.DispatchConsole
                            CheckVer = True
                            FeatType = FeatureTypes.DispatchConsole
                        Case DevConditionTypes.DispatchStrobe
                            CheckVer = True
                            FeatType = FeatureTypes.DispatchStrobe
                        Case DevConditionTypes.ECSupport
                            CheckVer = True
                            FeatType = FeatureTypes.ECSupport
                        Case DevConditionTypes.EncryptionSupport
                            CheckVer = True
                        Case DevConditionTypes.EthernetSpeed
                            CheckVer = True
                        Case DevConditionTypes.FailSafe
                            CheckVer = True
                        Case DevConditionTypes.FlashGroups
                            CheckVer = True
                        Case DevConditionTypes.FlashOverrideBox
                            CheckVer = True
                        Case DevConditionTypes.GatewaySupport
                            CheckVer = True
                        Case DevConditionTypes.GlobalPause
                            CheckVer = True
                        Case DevConditionTypes.GPIOSupport
                            CheckVer = True
                            FeatType = FeatureTypes.GPIOSupport
                        Case DevConditionTypes.GroupPriority
                            CheckVer = True
                            FeatType = FeatureTypes.AudioPriority
                        Case DevConditionTypes.GroupSiren
                            CheckVer = True
                            FeatType = FeatureTypes.SirenSupport
                        Case DevConditionTypes.GSMCellSupport
                            CheckVer = True
                        Case DevConditionTypes.HHPGPIO
                            CheckVer = True
                        Case DevConditionTypes.HiddenOutputs
                            ' HiddenOutputs and the SerialCM cases set only a feature type, so
                            ' no version test is added for them. The DEVCONDS type match or
                            ' the enabled feature alone decides.
                            FeatType = FeatureTypes.RCAControl
                        Case DevConditionTypes.IPCamBasic
                            CheckVer = True
                        Case DevConditionTypes.IPRelayAudio
                            CheckVer = True
                        Case DevConditionTypes.IPRelayControl
                            CheckVer = True
                        Case DevConditionTypes.Serial485
                            CheckVer = True
                        Case DevConditionTypes.SpeedDial
                            CheckVer = True
                        Case DevConditionTypes.StaticCache
                            CheckVer = True
                            FeatType = FeatureTypes.StaticCacheSize
                        Case DevConditionTypes.StaticCaching
                            CheckVer = True
                            FeatType = FeatureTypes.StaticCaching
                        Case DevConditionTypes.TimeZones
                            CheckVer = True

                        Case DevConditionTypes.SerialCM108
                            FeatType = FeatureTypes.VirtualCOM
                        Case DevConditionTypes.SerialCM14
                            FeatType = FeatureTypes.UtilityMode
                        Case DevConditionTypes.SerialCM200
                            FeatType = FeatureTypes.SystemControl
                        Case DevConditionTypes.SerialCM300
                            FeatType = FeatureTypes.RS232to485Support

                        ' Unlisted condition types get neither a version test nor a feature
                        ' alternative. They reduce to the plain DEVCONDS type match.
                        Case Else
                            CheckVer = False
                            FeatType = FeatureTypes.Unknown
                    End Select

                    'Build the basic condition
                    Cond = "(EXISTS (SELECT CondType FROM DEVCONDS WHERE (DEVCONDS.CondType={0}) AND (DEVCONDS.DevType={1}{2})"
                    ' This opens two parentheses that are closed later by "))". For example,
                    ' with the default prefix it gives "(EXISTS (SELECT CondType FROM DEVCONDS
                    ' WHERE (DEVCONDS.CondType=n) AND
                    ' (DEVCONDS.DevType=BOXES.<DevTypeField>)". A device type qualifies only
                    ' when a DEVCONDS row exists for this condition and type.
                    Cond = String.Format(Cond, CInt(Params.CondType), Prefix, Params.DevTypeField)
                    Txt.Append(Cond)

                    'Add the version
                    If CheckVer And Not Params.SkipVersion Then
                        ' These clauses reference DEVCONDS columns, so they must be appended
                        ' before the closing "))" to stay inside the sub-query's WHERE. Both
                        ' the major and minor field names are needed; with only one of them,
                        ' no version test is added at all.
                        If Params.VersMajorField.Length > 0 And Params.VersMinorField.Length > 0 Then
                            'We have build fields to use
                            If Params.VersBuildField.Length > 0 Then
                                'We do have the ability to check the build
                                Cond = " AND (({0}{1} > DEVCONDS.VersMajor) OR (({0}{1}=DEVCONDS.VersMajor) AND ({0}{2} > DEVCONDS.VersMinor)) OR (({0}{1}=DEVCONDS.VersMajor) AND ({0}{2}=DEVCONDS.VersMinor) AND ({0}{3} >= DEVCONDS.VersBuild)))"
                                ' This is a lexicographic compare of (major, minor, build)
                                ' against the DEVCONDS minimum. For example, with a minimum of
                                ' 2.5.7, a device at 2.5.10 or 3.0.0 passes, and one at 2.5.6
                                ' or 2.4.99 fails.
                                Cond = String.Format(Cond, Prefix, Params.VersMajorField, Params.VersMinorField, Params.VersBuildField)
                            Else
                                'We do not have the ability to check the build
                                Cond = " AND (({0}{1} > DEVCONDS.VersMajor) OR (({0}{1}=DEVCONDS.VersMajor) AND ({0}{2} >= DEVCONDS.VersMinor)))"
                                ' Without a build field only major and minor are compared, so
                                ' the build is ignored. For example, with a minimum of 2.5.7,
                                ' a device at 2.5.0 passes.
                                Cond = String.Format(Cond, Prefix, Params.VersMajorField, Params.VersMinorField)
                            End If

                            'Add new version info
                            Txt.Append(Cond)
                        End If
                    End If

                    'Close the sub-query
                    Txt.Append("))")

                    'Add any order part from the feature type
                    If FeatType <> FeatureTypes.Unknown Then
                        If Params.MacNumField.Length > 0 Then
                            Cond = "(EXISTS (SELECT FeatType FROM FEATURES WHERE ({0}{1}=FEATURES.MacNum) AND (FEATURES.FeatType={2}) AND " & MiscSupport.BoolCond("FEATURES.FeatState", True) & "))"
                            Cond = String.Format(Cond, Prefix, Params.MacNumField, CInt(FeatType))

                            'Add the new condition to the device condition
                            Txt.Insert(0, "(")
                            ' Together with the "(" inserted at the start, this gives
                            ' "((EXISTS devconds...) OR (EXISTS features...))". A device then
                            ' qualifies either by its type and version or by an enabled
                            ' FEATURES record for its MacNum. Without MacNumField the feature
                            ' alternative is silently left out.
                            Txt.Append(" OR ")
                            Txt.Append(Cond)
                            Txt.Append(")")
                        End If
                    End If

                    'Check for a CHMC minimum version
                    If CheckVer And Not Params.SkipVersion Then
                        If Params.CondType = DevConditionTypes.CHMC48 Then
                            If Params.ToolMajorField.Length > 0 And Params.ToolMinorField.Length > 0 Then
                                ' This clause is appended after the EXISTS sub-query is
                                ' closed, so it applies to the outer row's tool version and
                                ' not to DEVCONDS. The result is not wrapped in outer
                                ' parentheses: "(EXISTS (...)) AND ((Tool major > 2) OR ((Tool
                                ' major = 2) AND (Tool minor >= 3)))". A caller that joins it
                                ' with OR must add its own brackets. For example, tool 2.3 and
                                ' 3.0 pass, and 2.2 fails.
                                Cond = " AND (({0}{1} > {3}) OR (({0}{1}={3}) AND ({0}{2} >= {4})))"
                                Cond = String.Format(Cond, Prefix, Params.ToolMajorField, Params.ToolMinorField, 2, 3)

                                'Add new version info
                                Txt.Append(Cond)
                            End If
                        End If
                    End If
                End If
            End If

            'Store the value
            Return Txt.ToString

        Catch Ex As Exception
            'Report the error
            Trace.WriteLine(Ex.ToString)

            Return ""

        End Try

    End Function

#End Region


#Region "Public routines"

#Region "Cleanup methods"

    Public Function Devices_CheckForCleanup(ByRef CleanupPossible As Boolean,
                                             ByRef CleanupNeeded As Boolean) As Boolean
        'Check for cleanup of devices

        Dim UseSecurity As Boolean

        ' Both flags are reset first, but an exception can leave CleanupPossible already True.
        ' Check the return value before using the flags.
        Try
            'Init defaults
            CleanupPossible = False
            CleanupNeeded = False

            'We can not cleanup minor boxes if security is not on as we use the encryption
            'code to mark the type of device, not its status
            If SecureSystem_GetUseSecurity(UseSecurity) Then
                ' A failed security read is treated as security off, and the device-condition
                ' checks below then decide.
                If UseSecurity Then CleanupPossible = True
            End If

            'Now, check for devices that could be set to minor
            'This means we find anything that can not use RCA, HHP, RS232, Strobe, or Dispatch Console
            'This also allows us to detect all devices that use any form of streaming
            If Not CleanupPossible Then
                ' The ElseIf chain stops at the first condition that any box meets, so later
                ' queries are skipped once cleanup is known to be possible.
                If Boxes_ExistForDevCondition(DevConditionTypes.AudioPlay) Then
                    CleanupPossible = True
                ElseIf Boxes_ExistForDevCondition(DevConditionTypes.DirAnn) Then
                    CleanupPossible = True
                ElseIf Boxes_ExistForDevCondition(DevConditionTypes.HHPGPIO) Then
                    CleanupPossible = True
                ElseIf Boxes_ExistForDevCondition(DevConditionTypes.GlobalPause) Then
                    CleanupPossible = True
                ElseIf Boxes_ExistForDevCondition(DevConditionTypes.SerialCM14) Then
                    CleanupPossible = True
                ElseIf Boxes_ExistForDevCondition(DevConditionTypes.SerialCM108) Then
                    CleanupPossible = True
                End If
            End If

            'See if we can clean anything
            If CleanupPossible Then
                'Check for missing record in SECUREBOXES
                If SecureBoxes_MissingRecsExist() Then
                    ' The missing-record checks run only when cleanup is possible and stop at
                    ' the first table with missing records. CleanupNeeded does not say which
                    ' table.
                    CleanupNeeded = True

                    'Check for missing records in BOXLIST
                ElseIf BoxList_MissingRecsExist() Then
                    CleanupNeeded = True

                    'Check for missing items in CODELIST
                ElseIf CodeList_MissingRecsExist() Then
                    CleanupNeeded = True

                    'Check for any missing records in the tables with SubItems
                ElseIf GroupMemList_MissingRecsExist() Then
                    CleanupNeeded = True
                ElseIf SIPAddressList_MissingRecsExist() Then
                    CleanupNeeded = True
                ElseIf Lockdown_MissingRecsExist() Then
                    CleanupNeeded = True
                ElseIf ExtSuperList_MissingRecsExist() Then
                    CleanupNeeded = True
                End If
            End If

            'Report success
            Return True

        Catch Ex As Exception
            'Report the error
            Trace.WriteLine(Ex.ToString)

            'Report failure
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns True when the queries ran. AnyPresent alone carries the answer, and it is False
    ''' after an exception.
    ''' </summary>
    Public Function Devices_CheckForLargeChannelData(ByVal ChannelSize As Integer,
                                                      ByRef AnyPresent As Boolean) As Boolean
        'Looks for any channel data larger than the specified value

        Dim Cmd As String

        Try
            'Init defaults
            AnyPresent = False

            'Look for any boxes
            If Not AnyPresent Then
                'Now, look for any records that use any form of channelization
                Cmd = "SELECT COUNT(*) FROM BOXES WHERE (Channels > " & ChannelSize & ") AND (ScanState <> " & CInt(ScanStates.StateIgnored) & ")"
                ' Only BOXES leaves out ignored scan states. The other tables count every row.
                ' Each later step runs only while nothing has been found, so the search stops
                ' at the first table with a hit.
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'Now, check BOXLIST
            If Not AnyPresent Then
                ' Channel counts use ">", so a count equal to ChannelSize is not flagged. The
                ' index columns below use ">=". For example, with ChannelSize 16, Channels=16
                ' passes but ItemIndex=16 or Channel=16 is flagged.
                Cmd = "SELECT COUNT(*) FROM BOXLIST WHERE (Channels > " & ChannelSize & ")"
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'Look in the codelist for anything with a channel index
            If Not AnyPresent Then
                Cmd = "SELECT COUNT(*) FROM CODELIST WHERE (ItemType=" & CInt(CodeListItemTypes.Channel) & ") AND (ItemIndex >= " & ChannelSize & ")"
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'Now look in the channel cache
            If Not AnyPresent Then
                Cmd = "SELECT COUNT(*) FROM STATICCACHE WHERE (Channel >= " & ChannelSize & ")"
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'Now, etc boxes to lockdown
            If Not AnyPresent Then
                Cmd = "SELECT COUNT(*) FROM LOCKDOWN WHERE (ItemIndex >= " & ChannelSize & ")"
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'And, also look for any extended speed list records in the channel range
            If Not AnyPresent Then
                Cmd = "SELECT COUNT(*) FROM EXTSUPERLIST WHERE (Channel >= " & ChannelSize & ")"
                If ExecuteIntQuery(Cmd) > 0 Then AnyPresent = True
            End If

            'Return success
            Return True

        Catch ex As Exception
            'Report the error
            Trace.WriteLine(ex.ToString)

            'Report failure
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The result reports only whether the checks themselves ran. Conflicts found do not make
    ''' it False. Valid turns False when a check that builds its own list fails, or on an
    ''' exception. In that case ConflictItems keeps whatever was added before the failure.
    ''' </summary>
    Public Function Devices_GetAllConflicts(ByVal CodeLength As Integer,
                                             ByVal DetectOnly As Boolean,
                                             ByVal CheckFeatures As Boolean,
                                             ByRef ConflictItems As List(Of ConflictTypes)) As Boolean
        'Returns a list of any general configuration conflicts

        Dim Valid As Boolean = True
        Dim AllIPConflicts As List(Of dbIPItem) = Nothing
        Dim CodeConflicts As List(Of dbCodeItem) = Nothing
        Dim TransConflicts As List(Of dbCodeItem) = Nothing
        Dim DialCode As Boolean

        Try
            'Init defaults
            ConflictItems = New List(Of ConflictTypes)

            'Val num codes
            DialCode = Boxes_ExistForDevCondition(DevConditionTypes.UsesCodes)

            'See if we need to check for feature defs
            If CheckFeatures Then
                ' In DetectOnly mode every check runs only while the list is still empty, so
                ' the first conflict found stops the rest. The order of the checks below is
                ' therefore their priority in that mode.
                If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                    If FeatureDefs_Exists(Nothing) Then ConflictItems.Add(ConflictTypes.ConflictFeatureDefs)
                End If
            End If

            'Check for IP conflicts
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                ' A failed lookup marks the result invalid but still lets any returned items
                ' raise the conflict.
                If Not Boxes_GetAllIPConflicts(AllIPConflicts) Then Valid = False
                If AllIPConflicts IsNot Nothing AndAlso AllIPConflicts.Count > 0 Then
                    ConflictItems.Add(ConflictTypes.ConflictIPAddr)
                End If
            End If

            'Check for communication encryption conflicts
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If EncryptComms_AnyConflicts() Then ConflictItems.Add(ConflictTypes.ConflictEncryptComms)
            End If

            'Check for the static cache being assigned to all boxes (no conflict yet) but boxes missing
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If StaticCache_DataConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictStatic)
            End If

            'Now, check for paging groups
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If Groups_DataConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictGroup)
            End If

            'And, flash groups
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If FlashGroups_AnyConflicts() Then ConflictItems.Add(ConflictTypes.ConflictFlashGroups)
            End If

            'Check for descriptions not being assigned to code translation
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                ' Both the missing-description and equal-data errors report the same conflict
                ' type, so callers cannot tell them apart.
                If CodeTrans_DataConflictsExist() Then
                    ConflictItems.Add(ConflictTypes.ConflictCodeTrans)
                ElseIf CodeTrans_DataEqualErrors() Then
                    ConflictItems.Add(ConflictTypes.ConflictCodeTrans)
                End If
            End If

            'Check for CID ringing missing records
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If CIDRinging_DataConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictCID)
            End If

            'Check the network table
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If Network_DataConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictNetwork)
            End If

            'Now, check the scope items
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If ScopeItems_DataConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictScope)
            End If


            'Check SIP addresses
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If SIPAddress_ConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictSIPAddress)
            End If

            'Now, check for volume offset conflicts
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If VolumeOffsets_ConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictVolumeOffsets)
            End If

            'Now, check for the existence of RelayGroup records
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                ' All three relay-group problems report ConflictControlGroup, and only the first
                ' one found is added.
                If RelayGroup_DataConflictsExist() Then
                    ConflictItems.Add(ConflictTypes.ConflictControlGroup)
                    'Now, check for missing memebrs
                ElseIf RelayGroupMems_MaxExceeded() Then
                    ConflictItems.Add(ConflictTypes.ConflictControlGroup)
                    'Now, check for a missing MIC
                ElseIf RelayGroup_AnyEmpty() Then
                    ConflictItems.Add(ConflictTypes.ConflictControlGroup)
                End If
            End If

            'Now, check that all strobe relays always have the same state in all configs
            If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                If Strobe_SyncConflictsExist() Then ConflictItems.Add(ConflictTypes.ConflictStrobeSync)
            End If

            'See if any devices use dial codes
            If DialCode Then
                'Check for code lists larger than num code length
                If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                    ' The dial-code checks run only when some box meets the UsesCodes
                    ' condition, which is worked out once before any check. CodeLength is
                    ' passed through unchanged.
                    If Not DialCodes_CheckLengths(CodeLength, True, CodeConflicts) Then Valid = False
                    If CodeConflicts IsNot Nothing AndAlso CodeConflicts.Count > 0 Then
                        ConflictItems.Add(ConflictTypes.ConflictCodeLength)
                    End If
                End If

                'Check for dial code translation conflicts (number reserved in code list and code translation)
                If Not DetectOnly Or (DetectOnly And ConflictItems.Count = 0) Then
                    If Not DialCodes_GetAllConflicts(True, TransConflicts) Then Valid = False
                    If TransConflicts IsNot Nothing AndAlso TransConflicts.Count > 0 Then
                        ConflictItems.Add(ConflictTypes.ConflictDialCode)
                    End If
                End If
            End If

            'Return success or failure based on the Valid flag on errors
            Return Valid

        Catch ex As Exception
            'Report the error
            Trace.WriteLine(ex.ToString)

            'Return failure
            Return False

        End Try

    End Function

#End Region

#Region "UI methods"

    ''' <summary>
    ''' The UNION both merges and de-duplicates the addresses across the sources. The first
    ''' alias names the single result column IPAddr. Box addresses are taken whatever their scan
    ''' state, including ignored boxes. NETWORK file and edit addresses count only when their
    ''' DHCP flag is off. DefaultIP counts only when it is non-blank and edit DHCP is on.
    ''' </summary>
    Public Function Devices_GetAllUsedIP(ByRef IPSet As HashSet(Of String)) As Boolean
        'Returns a hash set of all used IP addresses from all eligbile tables
        'Note: This includes failover IP values and other devices.  
        'So, it needs to be excluded when adding IP addresses

        Dim Temp As String
        Dim Cmd As String

        Try
            'Init defaults
            IPSet = New HashSet(Of String)

            'Build the query
            Cmd = "SELECT DISTINCT IPAddress AS IPAddr FROM BOXES" _
                & " UNION SELECT DISTINCT FileIP AS IPAddr FROM NETWORK" _
                    & " WHERE " & BoolCond("FileDHCP", False) _
                & " UNION SELECT DISTINCT EditIP AS IPAddr FROM NETWORK" _
                    & " WHERE " & BoolCond("EditDHCP", False) _
                & " UNION SELECT DISTINCT VirtualIP AS IPAddr FROM FAILOVER" _
                & " UNION SELECT DISTINCT PeerIP AS IPAddr FROM FAILOVER" _
                & " UNION SELECT DISTINCT DefaultIP AS IPAddr FROM NETWORK" _
                    & " WHERE (DefaultIP <> '') AND " & BoolCond("EditDHCP", True)

            'Get the data
            Using Info As DataTable = FillDataTable("IPTABLE", Cmd)

                'Process
                For Each Row As DataRow In Info.Rows
                    ' A NULL in any source column makes CStr throw. The call then returns
                    ' False with the set partly filled.
                    Temp = CStr(Row("IPAddr"))
                    ' Blank and whitespace-only addresses are never added, so the set holds
                    ' only non-blank strings.
                    If Not String.IsNullOrWhiteSpace(Temp) Then IPSet.Add(Temp)
                Next

            End Using

            'Report success
            Return True

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)

            'Report failure
            Return False

        End Try

    End Function

    ''' <summary>
    ''' An ignored box's address is returned only if no non-ignored box, static or default
    ''' NETWORK address, or FAILOVER virtual or peer address uses it. These NETWORK rules mirror
    ''' Devices_GetAllUsedIP and must change with it.
    ''' </summary>
    Public Function Devices_GetIgnoredOnlyIP(ByRef IPSet As HashSet(Of String)) As Boolean
        'Returns a hash set of all IP addresses from ignored boxes not in use anywhere else

        Dim Temp As String
        Dim Cmd As String

        Try
            'Init defaults
            IPSet = New HashSet(Of String)

            'Build the query
            Cmd = "SELECT DISTINCT A.IPAddress FROM BOXES AS A" _
                 & " WHERE (A.ScanState=" & CInt(ScanStates.StateIgnored) _
                     & ") AND (NOT EXISTS (SELECT B.IPAddress FROM BOXES AS B" _
                        & " WHERE (B.ScanState <> " & CInt(ScanStates.StateIgnored) _
                            & ") AND (B.IPAddress=A.IPAddress)))" _
                     & " AND (NOT EXISTS (SELECT N.MacNum FROM NETWORK AS N" _
                         & " WHERE (" & BoolCond("N.FileDHCP", False) & " AND (N.FileIP=A.IPAddress))" _
                             & " OR (" & BoolCond("N.EditDHCP", False) & " AND (N.EditIP=A.IPAddress))" _
                             & " OR (" & BoolCond("N.EditDHCP", True) & " AND (N.DefaultIP=A.IPAddress))))" _
                     & " AND (NOT EXISTS (SELECT F.MacNum FROM FAILOVER AS F" _
                         & " WHERE (F.VirtualIP=A.IPAddress) OR (F.PeerIP=A.IPAddress)))"

            'Get the data
            Using Info As DataTable = FillDataTable("IPTABLE", Cmd)

                'Process
                For Each Row As DataRow In Info.Rows
                    ' As above, a NULL address throws and the call returns False.
                    Temp = CStr(Row("IPAddress"))
                    If Not String.IsNullOrWhiteSpace(Temp) Then IPSet.Add(Temp)
                Next

            End Using

            'Report success
            Return True

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)

            'Report failure
            Return False

        End Try

    End Function

#End Region

#Region "Addressing"

    ''' <summary>
    ''' DHCP is tested before failover, so a DHCP device never reports a failover virtual IP.
    ''' Static devices report the failover virtual IP when one exists, otherwise their edit IP.
    ''' </summary>
    Public Function Devices_GetIPForCache(ByVal MacNum As String,
                                          ByVal UseActiveForDHCP As Boolean,
                                          ByRef IPAddr As String) As Boolean
        'Returns the primary IP address for the device
        'Either from the network table or the failover table

        Dim Info As dbNetwork = Nothing
        Dim Fail As dbFailover = Nothing

        Dim Temp As String

        Try
            'Init defaults
            IPAddr = ""

            'Get the network item
            If Not Network_GetItem(Info, MacNum) Then
                ' A missing or unreadable network record fails with IPAddr left "". If the
                ' lookup succeeds but leaves Info as Nothing, reading EditDHCP throws and the
                ' call also returns False.
                Return False

                'If we are in DHCP mode, then we need to get this from the active table (in RAM)
            ElseIf Info.EditDHCP Then
                If Not UseActiveForDHCP Then
                    IPAddr = "0.0.0.0"
                Else
                    'Active IP address
                    Temp = Boxes_GetIPAddress(MacNum)
                    ' An empty live address counts as failure, not as an unknown address.
                    If Len(Temp) = 0 Then
                        Return False
                    Else
                        IPAddr = Temp
                    End If
                End If

                'If failover is assigned, then use the virtual IP
            ElseIf Not Failover_GetItem(Fail, MacNum) Then
                ' A failed failover read fails the call rather than falling back to the edit
                ' IP.
                Return False
            ElseIf Fail Is Nothing Then
                '(None)
                IPAddr = Info.EditIP
            Else
                IPAddr = Fail.VirtualIP
            End If

            'Report success
            Return True

        Catch ex As Exception
            'Report the error
            Trace.WriteLine(ex.ToString)

            'Report failure
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns True at the first source that uses the address. The function's own variable is
    ''' never set True, so any exception returns False, the same as "not in use".
    ''' </summary>
    Public Function Devices_IPAddressInUse(ByVal IPAddr As String,
                                           ByVal MacNum As String) As Boolean
        'Returns TRUE if IP address is in use elsehere

        Dim BoxInUse As Boolean

        ' The checks run in order: other boxes, failover virtual IPs, then other devices'
        ' default IPs.
        Try
            'Init defaults
            Devices_IPAddressInUse = False

            'See if the IP address is used by another box
            If Not Devices_IPAddressInUse AndAlso
                Boxes_IPAddressInUse(IPAddr, MacNum, BoxInUse) Then Return True

            'Check failover data
            If Not Devices_IPAddressInUse AndAlso
                Failover_VirtualIPUsed(IPAddr) Then Return True

            'See if IP address is used as another default IP address
            If Not Devices_IPAddressInUse AndAlso
                Network_DefaultIpInUse(IPAddr, MacNum) Then Return True

            'Report success
            Return Devices_IPAddressInUse

        Catch ex As Exception
            'Report the error
            Trace.WriteLine(ex.ToString)

            'Report failure
            Return Devices_IPAddressInUse

        End Try

    End Function


    ''' <summary>
    ''' Nothing and "" have zero Len, so both return False without any lookups. A whitespace
    ''' string is still checked. A Nothing Params is replaced by a new AddrCheckParams with its
    ''' default flags. Only the group, Polycom and RCA checks can be switched off. Scope items
    ''' and the network table are always searched, apart from the excluded scope ID and address
    ''' types. An exception returns False.
    ''' </summary>
    Public Function Devices_MulticastAddrInUse(ByVal MulticastAddr As String,
                                               ByVal Params As AddrCheckParams) As Boolean
        'Returns TRUE if a multicast address is in use
        'Null or blank are considered unused addresses

        Try
            'Init defaults
            Devices_MulticastAddrInUse = False

            'Make sure we have a string
            If Len(MulticastAddr) > 0 Then
                'Make sure we have the necessary paramaters
                If Params Is Nothing Then Params = New AddrCheckParams

                'See if we need to check groups
                If Not Devices_MulticastAddrInUse AndAlso
                    Params.CheckGroups AndAlso Groups_MulticastAddrInUse(MulticastAddr) Then Return True

                'Now, look in the polycom info
                If Not Devices_MulticastAddrInUse AndAlso
                    Params.CheckPolycom AndAlso Polycom_MulticastAddrInUse(MulticastAddr) Then Return True

                'Now, check the control channel
                If Not Devices_MulticastAddrInUse AndAlso
                    Params.CheckRcaCtl AndAlso RCAProps_CtlMCastInUse(MulticastAddr) Then Return True

                'Now, check the hidden addresses
                If Not Devices_MulticastAddrInUse AndAlso
                    Params.CheckRcaHidden AndAlso RCAProps_HiddenAddrInUse(MulticastAddr) Then Return True

                'Then, check scope items
                If Not Devices_MulticastAddrInUse AndAlso
                        ScopeItems_MulticastAddrInUse(MulticastAddr, Params.ExcludeScopeID) Then Return True

                'And, last finally look at the network table
                If Not Devices_MulticastAddrInUse AndAlso
                    Network_MulticastAddrInUse(MulticastAddr, Params.ExcludeAddrTypes) Then Return True
            End If

            'Report success
            Return Devices_MulticastAddrInUse

        Catch ex As Exception
            'Report the error
            Trace.WriteLine(ex.ToString)

            'Report failure
            Return Devices_MulticastAddrInUse

        End Try

    End Function

#End Region

#End Region

#End Region

End Class
