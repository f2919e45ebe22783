' Holds the tool's build-time switches, its shared global state (the database access object, the
' device table, the current dial code length and some MAC sets) and the helper functions that the
' forms call against that state. The helpers cover resolving dial codes to devices, turning codes
' into readable labels, checking for conflicts and failover duplicates, clearing or detecting
' local tool data, exporting conversion logs and launching the syslog viewer. Most helpers send
' exceptions to Trace and return a failure value instead of throwing. dbAccess and DEVINFO must be
' assigned before most functions here run. Database writes either join a transaction the caller
' already has open or begin their own and commit it in a Finally block.
Imports System.IO
Imports System.Threading
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipSearch
Imports VoipShell
Imports VIP102BTool.modRegSettings

''' <summary>
''' A Module, so every member is shared by the whole application and callers can use it without
''' qualifying the name.
''' </summary>
Module modVIPTool

    ''' <summary>
    ''' Each switch is a Const, so the compiler folds it into the code that tests it; changing one
    ''' needs a rebuild.
    ''' </summary>
    Public Const EASY_DEBUG As Boolean = False '************************************************************************************************* LEAVE FALSE

    Public Const ALLOW_MULTI_COMM_LIBRARY As Boolean = True '********************************************************************************************* LEAVE TRUE
    Public Const ALLOW_FULL_SHELL As Boolean = True '************************************************************************************************** LEAVE TRUE
    Public Const ALLOW_TOOL_REV_ROUNDING As Boolean = False '***************************************************************************************** LEAVE FALSE
    Public Const ALLOW_ENCRYPT_COMMS As Boolean = True '*********************************************************************************************** LEAVE TRUE
    Public Const ENFORCE_CACHE_CODE_LENGTH As Boolean = True '***************************************************************************************** LEAVE TRUE
    Public Const ALLOW_AUTO_ANS_VOICE_ANN As Boolean = False '***************************************************************************************** LEAVE FALSE
    Public Const ALLOW_SIP_ANNOUNCE As Boolean = False '*********************************************************************************************** LEAVE FALSE
    Public Const ALLOW_SAVE_DNS_ON_DEFAULTS As Boolean = False '************************************************************************************** LEAVE FALSE
    Public Const ALLOW_CISTERA_PORT As Boolean = False '*********************************************************************************************** LEAVE FALSE
    Public Const ALLOW_HOTP_USERS As Boolean = False '************************************************************************************************* LEAVE FALSE
    Public Const ALLOW_JOB_UPLOAD As Boolean = False '************************************************************************************************* LEAVE FALSE

    ''' <summary>
    ''' Enum constants from DataSupport.MiscSupport, fixed at build time like the Boolean switches
    ''' above.
    ''' </summary>
    Public Const TOOL_SYNCH_MODE As DataSupport.MiscSupport.SynchModes = DataSupport.MiscSupport.SynchModes.Normal '*************************** LEAVE SynchModes.Normal
    Public Const TOOL_JOURNAL_MODE As DataSupport.MiscSupport.JournalModes = DataSupport.MiscSupport.JournalModes.Persist '******************** LEAVE JournalModes.Persist

    Public Const TCP_MS_DELAY As Integer = 125 ' IF CHANGED MUST BE BELOW 1000
    ''' <summary>
    ''' Encrypted key that DataHelper.BuildWebPassHash puts in front of the web admin password. The
    ''' key is not part of this source, so it is empty like the other hidden keys (Decrypt("")).
    ''' </summary>
    Public Const WebAdmin_PassHashKey As String = ""
    ''' <summary>
    ''' Win32 ShowWindow command value that restores and shows a window; LaunchSyslogViewer passes
    ''' it for an already running viewer.
    ''' </summary>
    Private Const SW_SHOWNORMAL As Integer = 1
    Public Const DEF_TAB_HEIGHT As Integer = 18
    Public Const DEF_TAB_WIDTH_MIN As Integer = 24 'IF CHNAGED SEE DESIGN TIME RESIZE
    Public Const DEF_TAB_WIDTH_MAX As Integer = 45

    ''' <summary>
    ''' Filled by InitSysOptions from the assembly's title and version.
    ''' </summary>
    Public WhoAmITitle As String
    Public WhoAmIVers As Version
    ''' <summary>
    ''' Indexed by device type (DEVINFO(DevType)) to read per-type capabilities such as
    ''' Use848Values, HasSerialCards, UpdateNeedsCards and DialCodesRequired.
    ''' </summary>
    Public DEVINFO As DeviceInfo
    Public MRU_LIST As clsMRUList
    Public PASS_TRACK As clsPassTrack
    Public VOL_STATES As clsVolStates
    Public USE_SECURE_COMM As Boolean = False
    ''' <summary>
    ''' Starts at 3. SetCurrentCodeLength replaces it only when the database reports a valid length
    ''' from 1 to 11. CheckForAllConflicts and GetEnforceCodeLength read it.
    ''' </summary>
    Public CURRENT_CODE_LENGTH As Integer = 3
    Public ADD_SUPER_IPS As HashSet(Of String)
    Public ADD_SUPER_CODES As HashSet(Of String)
    ''' <summary>
    ''' CardsRequiredBeforeUpdate checks this set and treats Nothing as empty, so any listed MAC
    ''' skips the card requirement.
    ''' </summary>
    Public UNLOCKED_MACS As HashSet(Of String)
    ''' <summary>
    ''' Only ClearLocalToolData and HasLocalToolData test this for Nothing. The other functions
    ''' dereference it directly and rely on their Try blocks if it is unset.
    ''' </summary>
    Public dbAccess As BaseAccess ' Global DB Access Class
    Public AppMutex As Mutex

    ''' <summary>
    ''' Lets ResolveCodeLength call itself back through Control.Invoke on the owner form's UI
    ''' thread.
    ''' </summary>
    Private Delegate Function ResolveCodeLengthDelegate(OwnerForm As Form) As Boolean

    ''' <summary>
    ''' ReadOnly rather than Const because Color is a structure, and VB allows Const only for
    ''' primitive types, strings and enums.
    ''' </summary>
    Public ReadOnly CONF_COLOR As Color = Color.Red '***************************************************************************************************** CONFLICT
    Public ReadOnly FAIL_COLOR As Color = Color.Firebrick '**************************************************************************************************** FAILED
    Public ReadOnly GOOD_COLOR As Color = Color.ForestGreen '*********************************************************************************************** OK
    Public ReadOnly WAIT_COLOR As Color = Color.DarkViolet '************************************************************************************************ PARTIAL
    Public ReadOnly WORK_COLOR As Color = Color.RoyalBlue '************************************************************************************************* WORKING
    Public ReadOnly REPL_COLOR As Color = Color.Blue '****************************************************************************************************** REPLACED
    Public ReadOnly USED_COLOR As Color = Color.RoyalBlue '************************************************************************************************* ON NETWORK

    Public ReadOnly SECURE_GOOD_COLOR As Color = Color.LimeGreen
    Public ReadOnly SECURE_FAIL_COLOR As Color = Color.LightPink
    Public ReadOnly SECURE_ITEM_COLOR As Color = Color.SkyBlue
    Public ReadOnly SECURE_NONE_COLOR As Color = Color.Gainsboro

    ''' <summary>
    ''' user32 ShowWindow, used by LaunchSyslogViewer to bring an existing viewer window back to
    ''' normal size.
    ''' </summary>
    Private Declare Function ShowWindow Lib "user32" _
        (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' PinOnly and PinPasswd users are always allowed. HotpTime is allowed when it is the system's
    ''' default user type or at least one installer account exists. Any other type, and any
    ''' exception, returns False.
    ''' </summary>
    Public Function AllowSecureUserType(UserType As UserTypes) As Boolean

        Try
            ' Any type not listed has no Return, so the function yields its implicit default of
            ' False. For HotpTime the default-type query runs first, and the user count query runs
            ' only when the default is some other type.
            Select Case (UserType)

                Case UserTypes.PinOnly
                    Return True

                Case UserTypes.PinPasswd
                    Return True

                Case UserTypes.HotpTime
                    If dbAccess.SecureSystem_GetDefaultUserType = UserTypes.HotpTime Then
                        Return True
                    Else
                        Return (dbAccess.SecureUsers_GetNumUsers(UserTypes.HotpTime) > 0)
                    End If

            End Select
        Catch ex As Exception
            ' After a logged exception no Return has run, so the caller gets False.
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Starts at True, so when no boxes are loaded the function reports success without copying
    ''' anything. RequireRealLoaded goes straight to Boxes_GetNumLoaded, and only a failed copy or
    ''' an exception gives False.
    ''' </summary>
    Public Function AttemptAutoBackup(RequireRealLoaded As Boolean) As Boolean

        Try
            AttemptAutoBackup = True

            If dbAccess.Boxes_GetNumLoaded(RequireRealLoaded) > 0 Then
                If Not FileControl.CopyFile(SYSTEM_DB, BACKUP_DB, False) Then
                    AttemptAutoBackup = False
                End If
            End If
        Catch ex As Exception
            AttemptAutoBackup = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Finds which device item a dial code and item index map to by trying a list of map formats in
    ''' order and stopping at the first the device supports. Returns Nothing when DialCode is blank
    ''' or Index is negative. Otherwise it always returns an item, marked IsMissing when no format
    ''' matched, including after an exception once the item exists.
    ''' </summary>
    Public Function BuildCodeMapItem(MapMode As CodeMapModes, DialCode As String, Index As Integer, MapFormat As CodeMapFormats) As dbCodeMap

        Dim MacNum As String
        Dim DevType As Integer
        Dim DevVers As Version
        Dim FeatSet As FeatureSet
        Dim Supported As Boolean
        Dim ChanLoad As Boolean
        Dim Found As Boolean
        Dim ChanItem As dbChannel
        Dim dbBoxItem As dbBox
        Dim Item As dbCodeMap = Nothing
        Dim StdItem As dbRelay848 = Nothing
        Dim VirtItem As dbVirtRelay = Nothing
        Dim GrpItem As dbControlGroup = Nothing
        Dim ChanItem2 As dbChannel = Nothing
        Try
            ' Precondition: a blank code or a negative index skips all lookups and leaves Item as
            ' Nothing.
            If (Not String.IsNullOrWhiteSpace(DialCode)) AndAlso (Index >= 0) Then

                Item = New dbCodeMap
                Item.MapFormat = MapFormat
                Item.DialCode = DialCode
                Item.Index = Index

                ' A one-entry filter so that Features_GetDeviceSet loads only the server inputs
                ' feature, which is all the Device format tests.
                Dim InputFeats As New List(Of FeatureTypes)
                InputFeats.Add(FeatureTypes.GB_ServerInputs)

                Dim MapFmtAry As New List(Of CodeMapFormats)
                ' BoxNum and FeatMap cache box records and feature sets by MAC for the length of
                ' this call, so formats that resolve to the same device query the database once.
                Dim BoxNum As Dictionary(Of String, dbBox)
                Dim FeatMap As New Dictionary(Of String, FeatureSet)


                BoxNum = New Dictionary(Of String, dbBox)
                'Determine Map Formats
                If (Not MapFormat = CodeMapFormats.Unknown) Then
                    MapFmtAry.Add(MapFormat)
                Else
                    MapFmtAry.Add(CodeMapFormats.Relay)
                    MapFmtAry.Add(CodeMapFormats.VirtRelay)

                    Select Case MapMode
                        Case CodeMapModes.ControlItem
                            MapFmtAry.Add(CodeMapFormats.Device)
                            MapFmtAry.Add(CodeMapFormats.HybridStnCtrl)
                            MapFmtAry.Add(CodeMapFormats.CtrlGroup)
                        Case CodeMapModes.FollowItem
                            MapFmtAry.Add(CodeMapFormats.HybridStnFollow)
                            MapFmtAry.Add(CodeMapFormats.HybridSysFollow)
                    End Select
                End If

                For Each Map As CodeMapFormats In MapFmtAry

                    ' Reset each pass so a MAC, box, version or support flag from an earlier
                    ' format cannot carry over into this one.
                    MacNum = ""
                    dbBoxItem = Nothing
                    DevVers = Nothing
                    FeatSet = Nothing
                    Supported = False
                    ' Control groups are matched by the group table alone, with no device behind
                    ' them. A hit fills only the description and format and ends the search; a
                    ' miss moves to the next format.
                    If Map = CodeMapFormats.CtrlGroup Then
                        If dbAccess.RelayGroup_GetItem(DialCode, GrpItem) Then
                            Item.Description = GrpItem.GroupName
                            Item.MapFormat = Map
                            Found = True
                            Exit For
                        Else
                            Continue For
                        End If
                    ElseIf Map = CodeMapFormats.HybridSysFollow Then
                        ' HybridSysFollow and VirtRelay each have their own code-to-MAC table. All
                        ' other formats resolve through the code's channel record.
                        MacNum = dbAccess.HybridProps_GetMacForCode(DialCode)
                    ElseIf Map = CodeMapFormats.VirtRelay Then
                        MacNum = dbAccess.VirtCodes_GetMacForCode(DialCode)
                    Else
                        ' ChanLoad makes the channel query run at most once per call, even when it
                        ' returns Nothing. Relay, Device and the hybrid station formats then share
                        ' that one result.
                        If Not ChanLoad Then
                            ChanLoad = True
                            ChanItem2 = dbAccess.Channels_GetForCode(DialCode)
                        End If
                        If (Not ChanItem2 Is Nothing) Then
                            MacNum = ChanItem2.MacNum
                        End If
                    End If

                    ' No MAC for this format means it cannot apply, and the loop goes on to the
                    ' next format.
                    If (Not String.IsNullOrWhiteSpace(MacNum)) Then
                        If BoxNum.ContainsKey(MacNum) Then
                            dbBoxItem = BoxNum(MacNum)
                        Else
                            ' Boxes_GetItem fills dbBoxItem by reference. A failed lookup is reset
                            ' to Nothing and is not cached, so a later format with the same MAC
                            ' queries again.
                            If dbAccess.Boxes_GetItem(dbBoxItem, MacNum) Then
                                BoxNum.Add(MacNum, dbBoxItem)
                            Else
                                dbBoxItem = Nothing
                            End If
                        End If

                        If (Not dbBoxItem Is Nothing) Then
                            DevType = dbBoxItem.DevType
                            DevVers = dbBoxItem.GetVersion()

                            ' Supported depends only on the device type's capability. A missing
                            ' relay or channel record leaves Description unset but still ends the
                            ' search on this device.
                            Select Case Map
                                Case CodeMapFormats.Relay
                                    If DEVINFO(DevType).Use848Values Then
                                        Supported = True
                                        If dbAccess.Relays848_GetItem(MacNum, Index, StdItem) Then
                                            Item.Description = StdItem.Description
                                        End If
                                    End If

                                Case CodeMapFormats.VirtRelay
                                    If dbBoxItem.VirtRelays > 0 Then
                                        Supported = True
                                        If dbAccess.VirtRelays_GetItem(MacNum, Index, VirtItem) Then
                                            Item.Description = VirtItem.Description
                                        End If
                                    End If

                                Case CodeMapFormats.Device
                                    If FeatMap.ContainsKey(MacNum) Then
                                        FeatSet = FeatMap(MacNum)
                                    Else
                                        ' A failed feature lookup leaves FeatSet as Nothing and is
                                        ' not cached; HasFeature then receives Nothing along with
                                        ' the device version.
                                        If dbAccess.Features_GetDeviceSet(FeatSet, MacNum, InputFeats, False) Then
                                            FeatMap.Add(MacNum, FeatSet)
                                        Else
                                            FeatSet = Nothing
                                        End If
                                    End If

                                    If DEVINFO(DevType).ServerInputs.HasFeature(FeatSet, DevVers) Then
                                        Supported = True
                                        If (Not ChanItem2 Is Nothing) Then
                                            Item.Description = ChanItem2.Description
                                        End If
                                    End If

                                ' Only the hybrid station formats copy the channel number into
                                ' SubIndex.
                                Case CodeMapFormats.HybridStnCtrl, CodeMapFormats.HybridStnFollow
                                    If DEVINFO(DevType).HasSerialCards Then
                                        Supported = True
                                        If (Not ChanItem2 Is Nothing) Then
                                            Item.SubIndex = ChanItem2.Channel
                                            Item.Description = ChanItem2.Description
                                        End If
                                    End If

                                Case CodeMapFormats.HybridSysFollow
                                    If DEVINFO(DevType).HasSerialCards Then
                                        Supported = True
                                    End If
                            End Select

                            ' MapFormat is overwritten with the format that matched, so a caller
                            ' that passed Unknown learns which one applied. Example: ControlItem
                            ' with a channel on a device lacking 848 values, virtual relays and
                            ' server inputs but with serial cards ends as HybridStnCtrl.
                            If Supported Then
                                Item.MacNum = MacNum
                                Item.DevType = DevType
                                Item.BoxName = dbBoxItem.BoxName
                                Item.MapFormat = Map
                                Found = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on every path, including after an exception, and marks a created item whose
            ' formats all failed.
            If Not Found AndAlso Item IsNot Nothing Then
                Item.IsMissing = True
            End If
        End Try

        ' Nothing only when the precondition at the top failed.
        Return Item

    End Function

    ''' <summary>
    ''' Returns False when the database conflict query fails or throws. AnyFound reports whether the
    ''' returned list has entries. DetectOnly is passed to the query and also stops the dialog;
    ''' AlwaysShow opens the dialog even when the list is empty.
    ''' </summary>
    Public Function CheckForAllConflicts(OwnerForm As Form, DetectOnly As Boolean, AlwaysShow As Boolean, ByRef AnyFound As Boolean) As Boolean

        Dim ShowConfCheckbox As Boolean
        Dim ConfList As List(Of ConflictTypes) = Nothing

        Try
            CheckForAllConflicts = True
            AnyFound = False
            ' The registry feature conflict option is passed to the query as the show-checkbox
            ' flag.
            ShowConfCheckbox = GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS)
            If Not dbAccess.Devices_GetAllConflicts(CURRENT_CODE_LENGTH, DetectOnly, ShowConfCheckbox, ConfList) Then
                CheckForAllConflicts = False
            End If

            ' Even after a failed query, whatever list came back still decides AnyFound and the
            ' main form's indicator.
            If Not ConfList Is Nothing AndAlso ConfList.Count > 0 Then
                AnyFound = True
            End If
            ' The main form's indicator is set both ways here, so an empty result also clears it.
            frmMaine.DefInstance.SetConflictsExist(AnyFound)

            ' Or evaluates both sides, which is harmless because both are plain Boolean values.
            If Not DetectOnly AndAlso (AlwaysShow Or AnyFound) Then
                ' The dialog is created for each call and disposed once its modal ShowDialog
                ' returns.
                With New frmAllConflicts
                    .AllowScanCheckBox = True
                    .Conflicts = ConfList
                    .ShowDialog(OwnerForm)
                    .Dispose()
                End With
            End If

        Catch ex As Exception
            CheckForAllConflicts = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Can only turn the main form's conflict indicator on, never off. It skips the check while
    ''' that form is already showing conflicts.
    ''' </summary>
    Public Sub CheckForEmptyRelayGroups()

        Try
            If Not (frmMaine.DefInstance.ShowingConflicts) Then
                If dbAccess.RelayGroup_AnyEmpty() Then
                    frmMaine.DefInstance.SetConflictsExist(True)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' For each MAC in BoxesToCheck that has a failover entry, it gathers other devices that share
    ''' its VHID, virtual IP and device type, or that match its peer IP. It removes them: sample
    ''' devices are deleted and real ones are marked ignored. Each removal has its own transaction.
    ''' Failures set the result to False but the remaining MACs are still processed.
    ''' </summary>
    Public Function CheckForFailoverMatches(BoxesToCheck As HashSet(Of String), ByRef RemovedBoxes As HashSet(Of String)) As Boolean

        Dim Cleanup As String = ""
        Dim tMac As String
        Dim Supported As Boolean = True
        Dim UnknownList As List(Of String) = Nothing
        Dim UnknownMatches As List(Of dbFailover) = Nothing
        Dim UnknownSet As Dictionary(Of String, dbFailover) = Nothing
        Dim BaseItem As dbFailover, MacUnknown As dbFailover
        Dim RemoveMacs As HashSet(Of String)

        Try
            CheckForFailoverMatches = True
            ' RemovedBoxes is a new set before any early exit, so callers can always enumerate it.
            RemovedBoxes = New HashSet(Of String)

            ' A Nothing or empty input returns True with nothing removed.
            If Not BoxesToCheck Is Nothing AndAlso BoxesToCheck.Count > 0 Then
                ' UnknownSet holds failover records keyed by MAC. Only the MACs being checked are
                ' looked up in it.
                If Not dbAccess.Failover_GetAll(UnknownSet) Then
                    CheckForFailoverMatches = False
                    Exit Function
                End If

                If Not UnknownSet Is Nothing AndAlso UnknownSet.Count > 0 Then
                    RemoveMacs = New HashSet(Of String)

                    For Each Mac As String In BoxesToCheck
                        Try
                            ' One RemoveMacs set is reused for every checked MAC, so it is cleared
                            ' first to drop the previous MAC's candidates.
                            RemoveMacs.Clear()

                            If UnknownSet.ContainsKey(Mac) Then
                                BaseItem = UnknownSet(Mac)

                                'Check for a VHID match
                                If BaseItem.VHID > 0 And Len(BaseItem.VirtualIP) > 0 Then
                                    'Get all items with matching virtual IP who are not in the configured set and remove them
                                    If Not dbAccess.Failover_GetMatches(BaseItem, True, UnknownMatches) Then
                                        ' A failed match query only sets the result to False; the
                                        ' peer IP check below still runs for this MAC.
                                        CheckForFailoverMatches = False
                                    ElseIf Not UnknownMatches Is Nothing Then
                                        For Each MacUnknown In UnknownMatches
                                            tMac = MacUnknown.MacNum
                                            ' Matches from the data layer are filtered again here,
                                            ' requiring an exact VHID, virtual IP and device type
                                            ' match before a MAC becomes a candidate.
                                            If BaseItem.VHID = MacUnknown.VHID And BaseItem.VirtualIP = MacUnknown.VirtualIP And BaseItem.DevType = MacUnknown.DevType Then
                                                If Not RemoveMacs.Contains(tMac) Then
                                                    RemoveMacs.Add(tMac)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                'Check for a Peer Match
                                If Len(BaseItem.PeerIP) > 0 Then
                                    'Get all items with matching Peer IP who are not in the configured set and remove them
                                    If Not dbAccess.Boxes_GetUnknownFailoverMatches(BaseItem, UnknownList) Then
                                        ' The peer match list is merged into the same candidate
                                        ' set, and the HashSet check keeps a MAC found by both
                                        ' queries from appearing twice.
                                        CheckForFailoverMatches = False
                                    ElseIf Not UnknownList Is Nothing Then
                                        For Each tMac In UnknownList
                                            If Not RemoveMacs.Contains(tMac) Then
                                                RemoveMacs.Add(tMac)
                                            End If
                                        Next
                                    End If
                                End If

                                If RemoveMacs.Count > 0 Then
                                    For Each tMac In RemoveMacs
                                        Try
                                            Cleanup = ""
                                            ' The base device and any device that is itself in
                                            ' BoxesToCheck are never removed. Example: checking
                                            ' {A, B} where A matches {A, B, C} removes only C.
                                            If Not BaseItem.MacNum = tMac Then
                                                If Not BoxesToCheck.Contains(tMac) Then
                                                    ' Transaction_Begin returns a token in Cleanup, and
                                                    ' the catch below passes it to Transaction_Rollback.
                                                    If Not dbAccess.Transaction_Begin(Cleanup) Then
                                                        CheckForFailoverMatches = False
                                                    Else
                                                        Supported = True
                                                        ' Sample devices are deleted outright; real devices
                                                        ' are only marked ignored.
                                                        If DeviceInfo.IsSampleDevice(tMac) Then
                                                            If Not dbAccess.Boxes_Delete(tMac) Then
                                                                Supported = False
                                                            End If
                                                        Else
                                                            If Not dbAccess.Boxes_SetIgnored(tMac) Then
                                                                Supported = False
                                                            End If
                                                        End If

                                                        If Not Supported Then
                                                            dbAccess.Transaction_Rollback()
                                                            CheckForFailoverMatches = False
                                                        ElseIf Not dbAccess.Transaction_Commit() Then
                                                            CheckForFailoverMatches = False
                                                        Else
                                                            ' Cleanup is emptied after a successful commit, as
                                                            ' it is at the start of each pass, so the catch
                                                            ' holds a token only while this pass's transaction
                                                            ' is open.
                                                            Cleanup = ""
                                                            RemovedBoxes.Add(tMac)
                                                            If UnknownSet.ContainsKey(tMac) Then
                                                                UnknownSet.Remove(tMac)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            CheckForFailoverMatches = False
                                            ' Each candidate has its own Try, so a failure rolls
                                            ' back only that device's change and the loop
                                            ' continues with the next candidate.
                                            dbAccess.Transaction_Rollback(Cleanup)
                                            Trace.WriteLine(ex.ToString)
                                        End Try
                                    Next
                                End If
                            End If
                        Catch ex As Exception
                            ' This outer per-MAC Try keeps one failing checked MAC from stopping
                            ' the rest.
                            CheckForFailoverMatches = False
                            Trace.WriteLine(ex.ToString)
                        End Try
                    Next
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            CheckForFailoverMatches = False
        End Try

    End Function

    ''' <summary>
    ''' Turns the conflict indicator on only when the registry feature conflict option is enabled
    ''' and feature definitions exist. It never clears the indicator and does nothing while
    ''' conflicts are being shown.
    ''' </summary>
    Public Sub CheckForFeatureConflicts()

        Try
            If Not (frmMaine.DefInstance.ShowingConflicts) Then
                If GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS) Then
                    If dbAccess.FeatureDefs_Exists() Then
                        frmMaine.DefInstance.SetConflictsExist(True)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Public Function CheckForSecurityWarning(OwnerForm As Form, JustScannedOnly As Boolean, SelectedMacs As HashSet(Of String)) As Boolean

        Dim SecureList As List(Of dbBox) = Nothing
        Dim InsecureList As List(Of dbBox) = Nothing
        Dim BoxSecureSet As Dictionary(Of String, dbSecureBox) = Nothing

        Try
            CheckForSecurityWarning = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            CheckForSecurityWarning = False
        End Try

    End Function

    ''' <summary>
    ''' Deletes each category of tool-local data whose clear option is set in the registry. It joins
    ''' a caller's open transaction and leaves committing to that caller; otherwise it begins and
    ''' commits its own. Returns False if dbAccess is Nothing or any step fails.
    ''' </summary>
    Public Function ClearLocalToolData() As Boolean

        Dim DoCommit As Boolean
        Dim DoRollBack As Boolean
        Dim tCleanup As String = ""

        Try
            ClearLocalToolData = True

            If dbAccess Is Nothing Then
                ClearLocalToolData = False
                Exit Function
            End If

            Try
                ' Despite its name, DoRollBack here only records that a transaction is available,
                ' the caller's or a new one. With neither, no category is touched.
                If dbAccess.Transaction_InProgress Then
                    DoRollBack = True
                ElseIf dbAccess.Transaction_Begin(tCleanup) Then
                    DoRollBack = True
                    DoCommit = True
                End If

                If DoRollBack Then
                    ' Categories are independent. A failed delete marks the result False but the
                    ' later categories still run.
                    If GetBoolFromReg(REG_KEY_CLEAR_IGNORE, REG_DEF_CLEAR_IGNORE) Then
                        If Not dbAccess.IgnoreList_DeleteAll() Then
                            ClearLocalToolData = False
                        End If
                    End If

                    ' Job contacts and job notes are deleted before job info itself.
                    If GetBoolFromReg(REG_KEY_CLEAR_JOB_INFO, REG_DEF_CLEAR_JOB_INFO) Then
                        If Not dbAccess.JobContacts_DeleteAll() Then
                            ClearLocalToolData = False
                        End If

                        If Not dbAccess.JobNotes_DeleteAll() Then
                            ClearLocalToolData = False
                        End If

                        If Not dbAccess.JobInfo_DeleteAll() Then
                            ClearLocalToolData = False
                        End If
                    End If

                    If GetBoolFromReg(REG_KEY_CLEAR_CSR, REG_DEF_CLEAR_CSR) Then
                        If Not dbAccess.CSRInfo_DeleteAll() Then
                            ClearLocalToolData = False
                        End If
                    End If

                    ' The network option clears three tables: the IP pool, the IP ranges and the
                    ' subnets.
                    If GetBoolFromReg(REG_KEY_CLEAR_NETWORKS, REG_DEF_CLEAR_NETWORKS) Then
                        If Not dbAccess.IPPool_DeleteAll() Then
                            ClearLocalToolData = False
                        End If

                        If Not dbAccess.IPRanges_DeleteAll Then
                            ClearLocalToolData = False
                        End If

                        If Not dbAccess.Subnets_DeleteAll() Then
                            ClearLocalToolData = False
                        End If
                    End If

                    ' Tool settings are not deleted. A new dbNetOption filled by InitDefaults is
                    ' written over the stored one.
                    If GetBoolFromReg(REG_KEY_CLEAR_TOOL_SETTINGS, REG_DEF_CLEAR_TOOL_SETTINGS) Then
                        Dim netOpt As New dbNetOption
                        InitDefaults(netOpt)
                        If Not dbAccess.NetOptions_Update(netOpt) Then
                            ClearLocalToolData = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ClearLocalToolData = False
                Trace.WriteLine(ex.ToString)
            Finally
                ' Runs after an exception too, so a transaction this function began is committed
                ' with whatever deletes had already succeeded.
                If DoCommit Then
                    If Not dbAccess.Transaction_Commit(tCleanup) Then
                        ClearLocalToolData = False
                    End If
                End If
            End Try

        Catch ex As Exception
            ClearLocalToolData = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' As the two-argument form, and also names hunt group codes. Macs holds the MACs of all
    ''' devices; a hunt group whose device is not among them is marked as such.
    ''' </summary>
    Public Function CodeDescription(CodeItem As dbCodeItem, Macs As HashSet(Of String), BoxNames As Dictionary(Of String, String)) As String
        Try
            ' Only hunt group codes are handled here. A Nothing item and all other code types go
            ' to the two-argument overload.
            If (CodeItem IsNot Nothing) AndAlso (CodeItem.CodeType = CodeTypes.HuntGroupCode) Then
                Dim Name As String = CodeItem.MacNum
                ' The raw MAC is the fallback name. Passing Nothing for Macs skips the not-found
                ' check. Example: MAC "M1" absent from both collections gives "Hunt Group Dial
                ' Code : M1 (device not found) : Input " plus the port string.
                If (BoxNames IsNot Nothing) AndAlso BoxNames.ContainsKey(CodeItem.MacNum) Then Name = BoxNames(CodeItem.MacNum)
                If (Macs IsNot Nothing) AndAlso Not Macs.Contains(CodeItem.MacNum) Then Name &= " (device not found)"
                Return ("Hunt Group Dial Code : " & Name & " : Input " & DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, CodeItem.BaseIndex))
            End If
            Return CodeDescription(CodeItem, BoxNames)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return "Unknown"
        End Try
    End Function

    ''' <summary>
    ''' Builds a one-line label for a dial code from its type, its device name and a port string
    ''' from DEVINFO. Channel-based types pass -1 as the base index to GetPortIndexString, while
    ''' input-based types pass the item's BaseIndex. Types it does not list give "Unknown".
    ''' </summary>
    Public Function CodeDescription(CodeItem As dbCodeItem, BoxNames As Dictionary(Of String, String)) As String

        Dim Res As String
        Dim Name As String
        Dim Port As String

        Try
            Res = ""
            Name = ""

            ' A Nothing item returns an empty string, not "Unknown".
            If Not CodeItem Is Nothing Then
                If (CodeItem.MacNum IsNot Nothing) AndAlso (CodeItem.MacNum.Length > 0) Then
                    If (BoxNames IsNot Nothing) AndAlso BoxNames.ContainsKey(CodeItem.MacNum) Then
                        Name = BoxNames(CodeItem.MacNum)
                    End If
                    ' A box name that is present but empty also falls back to the raw MAC.
                    If (Name.Length = 0) Then
                        Name = CodeItem.MacNum
                    End If
                End If

                ' Several types (CID destination, cache, translation, control group) ignore the
                ' device name entirely and return a fixed label.
                Select Case CodeItem.CodeType()
                    Case CodeTypes.AutoDestCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Auto Destination : " & Name & " : Channel " & Port)

                    Case CodeTypes.SecAutoDestCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Sec Auto Destination : " & Name & " : Channel " & Port)

                    Case CodeTypes.InputValAutoCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, CodeItem.BaseIndex)
                        Res = ("Auto Destination : " & Name & " : Input " & Port)

                    Case CodeTypes.InputValSecCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, CodeItem.BaseIndex)
                        Res = ("Sec Auto Destination : " & Name & " : Input " & Port)

                    Case CodeTypes.ChannelCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Channel Dial Code : " & Name & " : Channel " & Port)

                    Case CodeTypes.CodeListChannelCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Channel Dial Code ( ? ) : " & Name & " : Channel " & Port)

                    Case CodeTypes.LockdownCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Lockdown Confirmation : " & Name & " : Channel " & Port)

                    Case CodeTypes.CIDDestCode
                        Res = ("CID Ringing Destination")

                    Case CodeTypes.FwdBusyCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Call Fwd Busy : " & Name & " : Channel " & Port)

                    Case CodeTypes.FwdNoAnswerCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Call Fwd No Answer : " & Name & " : Channel " & Port)

                    Case CodeTypes.GroupCacheCode
                        Res = ("Audio Group Dial Code")

                    Case CodeTypes.StaticCacheCode
                        Res = ("Phone Book Dial Code")

                    Case CodeTypes.TranslateCode
                        Res = ("Code Translation Dial Code")

                    Case CodeTypes.TranslateDestCode
                        Res = ("Code Translation Destination")

                    Case CodeTypes.ControlGroupCode
                        Res = ("Control Group Dial Code")

                    Case CodeTypes.SuperInputFuncCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, CodeItem.BaseIndex)
                        Res = ("Supervision Ext Dest Code : " & Name & " : Input " & Port)

                    Case CodeTypes.SuperInputChnlCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Supervision Ext Dest Code : " & Name & " : Input Channel " & Port)

                    Case CodeTypes.SuperChannelCode
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Supervision Ext Dest Code : " & Name & " : Channel " & Port)

                    Case CodeTypes.SuperGroundCode
                        Res = ("Supervision Ext Dest Code : " & Name & " : Ground Fault")

                    Case CodeTypes.SuperItemCode
                        Res = ("Supervision Dial Code : " & Name)

                    Case CodeTypes.InputControlItem
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Input Control Item : " & Name & " : Input " & Port)

                    Case CodeTypes.InputControlGroup
                        Port = DEVINFO.GetPortIndexString(CodeItem.DevType, CodeItem.ItemIndex, -1)
                        Res = ("Input Control Group : " & Name & " : Input " & Port)

                    Case CodeTypes.RelayFollowCode
                        ' Relay and aux indexes are zero-based in the item but shown one-based:
                        ' ItemIndex 0 reads "Relay 1".
                        Res = ("Follow Relay Destination : " & Name & " : Relay " & (CodeItem.ItemIndex + 1))

                    Case CodeTypes.ControlGroupMemCode
                        ' Control group members are labelled by the group's current code instead
                        ' of by device.
                        Res = ("Control Group Member - ( Group " & CodeItem.CurrentCode & " )")

                    Case CodeTypes.SystemAccessCode
                        Res = ("System Access Dial Code : " & Name)

                    Case CodeTypes.VirtRelayCode
                        Res = ("Virtual Relay Dial Code : " & Name)

                    Case CodeTypes.AuxInputCode
                        Res = ("Aux Input Dial Code : " & Name & " : Aux " & (CodeItem.ItemIndex + 1))

                    Case CodeTypes.CodeListAuxCode
                        Res = ("Aux Input Dial Code ( ? ) : " & Name & " : Aux " & (CodeItem.ItemIndex + 1))

                    Case CodeTypes.IOControlCode
                        Res = ("I/O Access Dial Code : " & Name)

                    Case CodeTypes.CodeListIOCode
                        Res = ("I/O Access Dial Code ( ? ) : " & Name)

                    Case CodeTypes.SIPIntercomCode
                        Res = ("SIP Call Forward Dial Code : " & Name)

                    ' HuntGroupCode also lands here when this overload is called directly, because
                    ' only the three-argument form handles it.
                    Case Else
                        Res = ("Unknown")
                End Select
            End If

            Return Res

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return "Unknown"
        End Try

    End Function

    ''' <summary>
    ''' True means the update must wait for cards. That happens only for a real (non-sample) device
    ''' whose type needs cards for updates, whose MAC is not in UNLOCKED_MACS, and where the caller
    ''' reports cards missing or the database has not detected known cards. On an exception it
    ''' returns the value reached so far.
    ''' </summary>
    Public Function CardsRequiredBeforeUpdate(MacNum As String, DevType As Integer, Optional CardsAreMissing As Boolean = False) As Boolean

        Dim Res As Boolean = False
        Dim IsUnlocked As Boolean

        Try
            If Not DeviceInfo.IsSampleDevice(MacNum) Then
                If DEVINFO(DevType).UpdateNeedsCards Then
                    'If Required, determine if we previously unlocked video
                    If UNLOCKED_MACS IsNot Nothing AndAlso UNLOCKED_MACS.Contains(MacNum) Then
                        IsUnlocked = True
                    End If

                    If Not IsUnlocked Then
                        ' When the caller already knows cards are missing, the database query is
                        ' skipped.
                        If CardsAreMissing Then
                            Res = True
                        ElseIf Not dbAccess.SerialCards_KnownCardsDetected(
                                ) Then
                            Res = True
                        End If
                    End If
                End If
            End If

            Return Res

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Res
        End Try

    End Function

    ''' <summary>
    ''' True only for a non-sample device whose type requires dial codes and whose channels still
    ''' need them. Because False is set first, an exception yields False.
    ''' </summary>
    Public Function CodesRequiredBeforeUpdate(MacNum As String, DevType As Integer) As Boolean

        Try
            CodesRequiredBeforeUpdate = False

            If Not DeviceInfo.IsSampleDevice(MacNum) Then
                If DEVINFO(DevType).DialCodesRequired Then
                    If dbAccess.Channels_NeedsCodes(MacNum) Then
                        CodesRequiredBeforeUpdate = True
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Exports the database log to a .log file in the conversion logs folder. This happens when the
    ''' log has entries flagged for display, or has any entries after a system upgrade. The result
    ''' stays at its defaults when nothing was exported.
    ''' </summary>
    Public Function ExportConvertLogRecords(WasSystemUpgrade As Boolean, SrcDataFile As String) As ExportLogResult

        Dim Worked As Boolean
        Dim HadError As Boolean
        Dim HasEntries As Boolean
        Dim HasDiaplayEntries As Boolean
        Dim tName As String
        Dim tDir As String
        Dim AppVer As String
        Dim TempFile As String = ""
        Dim Result As New ExportLogResult

        Try
            HasEntries = dbAccess.DBLog_AnyEntries()
            If HasEntries Then
                ' The display-only query runs only when some entries exist.
                HasDiaplayEntries = dbAccess.DBLog_AnyEntries(True)
            End If

            If HasDiaplayEntries Or (HasEntries And WasSystemUpgrade) Then
                tName = String.Empty
                If WasSystemUpgrade Then
                    ' After an upgrade the file is named for the tool version, with dots changed
                    ' to underscores so they do not add extra dots to the file name.
                    AppVer = My.Application.Info.Version.ToString.Replace(".", "_")
                    tName = String.Format("VIP102BTool_DB_Convert_{0}.log", AppVer)
                ElseIf Not String.IsNullOrWhiteSpace(SrcDataFile) Then
                    ' Otherwise the name comes from the source data file. Example: "site.vdb"
                    ' becomes "site.log". A blank or unnamed source gives no export.
                    tName = Path.GetFileNameWithoutExtension(SrcDataFile)
                    If Not String.IsNullOrWhiteSpace(tName) Then
                        tName = tName & ".log"
                    End If
                End If

                If Not String.IsNullOrWhiteSpace(tName) Then
                    tDir = DataFiles.CreateConvertLogsDir(PATH_DATA)
                    If Not String.IsNullOrWhiteSpace(tDir) Then
                        tName = Path.Combine(tDir, tName)
                        ' The log is written to a new temporary file first and copied to the final
                        ' path only if that export succeeds.
                        TempFile = Path.GetTempFileName()

                        If dbAccess.DBLog_ExportToFile(TempFile) Then
                            If FileControl.CopyFile(TempFile, tName, True) Then
                                ' AnyErrors is true only when entries flagged for display exist;
                                ' upgrade-only exports report False.
                                Result.AnyErrors = HasDiaplayEntries
                                Result.LogFile = tName
                                Result.WasExported = True
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' The temporary file is removed on every path, including after a failed export or an
            ' exception.
            If Not String.IsNullOrWhiteSpace(TempFile) Then
                FileControl.RemoveFile(TempFile)
            End If
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Returns the length last set by SetCurrentCodeLength, or the initial 3.
    ''' </summary>
    Public Function GetEnforceCodeLength() As Integer

        GetEnforceCodeLength = CURRENT_CODE_LENGTH

    End Function

    ''' <summary>
    ''' The description stored for device type 19 names the CPU in the message, with "System CPU"
    ''' when that description is blank. A negative DevType leaves out the device clause.
    ''' </summary>
    Public Function GetCardsRequiredMessage(Optional DevType As Integer = -1) As String

        Dim CpuName As String
        Dim DevName As String

        Try
            If DevType >= 0 Then
                DevName = dbAccess.DevTypes_GetDesc(DevType)
            Else
                DevName = String.Empty
            End If

            CpuName = dbAccess.DevTypes_GetDesc(19)
            CpuName = If(String.IsNullOrWhiteSpace(CpuName), "System CPU", CpuName)

            If String.IsNullOrWhiteSpace(DevName) Then
                Return String.Format("{0} must be detected and configured.", CpuName)
            Else
                Return String.Format("{0} must be detected and configured to utilize the {1}.", CpuName, DevName)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return "System CPU must be detected and configured."
        End Try

    End Function

    ''' <summary>
    ''' Reads the release date from the executing assembly's AssemblyDateReleasedAttribute and
    ''' returns an empty string when the attribute is absent or reading it fails.
    ''' </summary>
    Public Function GetDateReleased() As String

        Dim tAttrib As Type
        Dim tAssem As Reflection.Assembly
        Dim tDateAttribute As AssemblyDateReleasedAttribute

        Dim DateReleased As String = ""

        Try
            tAttrib = GetType(AssemblyDateReleasedAttribute)
            tAssem = Reflection.Assembly.GetExecutingAssembly
            If Attribute.IsDefined(tAssem, tAttrib) Then
                tDateAttribute = CType(Attribute.GetCustomAttribute(tAssem, tAttrib), AssemblyDateReleasedAttribute)
                If Not tDateAttribute Is Nothing Then
                    DateReleased = tDateAttribute.DateReleased
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return DateReleased

    End Function

    ''' <summary>
    ''' Box name, host name and setup values come from the registry with True as the fallback. DNS
    ''' and security are always reported as not saved.
    ''' </summary>
    Public Function GetDefaultItemsSaved() As DEFAULT_ITEMS_SAVED

        Dim tItems As New DEFAULT_ITEMS_SAVED

        Try
            tItems.BoxName = GetBoolFromReg(REG_KEY_DEF_SAVE_BOXNAME, True)
            tItems.HostName = GetBoolFromReg(REG_KEY_DEF_SAVE_HOSTNAME, True)
            tItems.SetupValues = GetBoolFromReg(REG_KEY_DEF_SAVE_SETUP, True)
            tItems.DNS = False
            tItems.Security = False

            Return tItems
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return tItems
        End Try

    End Function

    Public Function GetDNSToolTip() As String

        Return ("When using DNS, please double check that valid and accessible" + ControlChars.CrLf +
                "servers are entered to avoid potential communication errors.")

    End Function

    ''' <summary>
    ''' Lists the data kinds to carry over when loading local tool data. A kind is included when its
    ''' clear option is off, the reverse of ClearLocalToolData. After an exception the caller gets
    ''' the flags added so far, which always includes EncryptCache.
    ''' </summary>
    Public Function GetLocalToolLoadItems() As HashSet(Of DBConvert.DataFlags)

        Dim data As New HashSet(Of DBConvert.DataFlags)

        Try
            'In setting the load flags, we have the opposite logic as
            'our user prompts.  Default checked in the clear options
            'is the meaning of default unchecked here.

            'Always include multi-user support data
            data.Add(DBConvert.DataFlags.EncryptCache)

            ' Must be Unchecked and Enabled to load
            If Not GetBoolFromReg(REG_KEY_CLEAR_IGNORE, REG_DEF_CLEAR_IGNORE) Then
                data.Add(DBConvert.DataFlags.IgnoreList)
            End If

            ' Must be Unchecked and Enabled to load
            If Not GetBoolFromReg(REG_KEY_CLEAR_JOB_INFO, REG_DEF_CLEAR_JOB_INFO) Then
                data.Add(DBConvert.DataFlags.JobInfo)
            End If

            ' Must be Unchecked and Enabled to load
            If Not GetBoolFromReg(REG_KEY_CLEAR_NETWORKS, REG_DEF_CLEAR_NETWORKS) Then
                ' The one Subnets flag stands for the networks option, which ClearLocalToolData
                ' spreads over the IP pool, IP range and subnet tables.
                data.Add(DBConvert.DataFlags.Subnets)
            End If

            ' Must be Unchecked and Enabled to load
            If Not GetBoolFromReg(REG_KEY_CLEAR_TOOL_SETTINGS, REG_DEF_CLEAR_TOOL_SETTINGS) Then
                data.Add(DBConvert.DataFlags.NetOptions)
            End If

            ' Must be Unchecked and Enabled to load
            If Not GetBoolFromReg(REG_KEY_CLEAR_CSR, REG_DEF_CLEAR_CSR) Then
                data.Add(DBConvert.DataFlags.CSRInfo)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return data

    End Function

    ''' <summary>
    ''' Returns the six replacement steps in the order written. After an exception the list may be
    ''' partial or Nothing.
    ''' </summary>
    Public Function GetReplaceStepStrings() As List(Of String)

        Dim list As List(Of String) = Nothing

        Try
            list = New List(Of String)
            list.Add("Specify replacements and assign IP addresses")
            list.Add("Distribute replaced devices onto the network")
            list.Add("Program firmware in devices as needed")
            list.Add("Verify devices to prepare for data updates")
            list.Add("Update data settings in replaced devices")
            list.Add("Reset replaced devices to apply changes")

            Return list
        Catch ex As Exception
            Return list
        End Try

    End Function

    ''' <summary>
    ''' Reads the legacy comm and full shell settings from the registry on every call and returns a
    ''' new options object each time.
    ''' </summary>
    Public Function GetVoipShellOptions() As ShellOptions

        Return New ShellOptions With {.UseLegacyComm = GetBoolFromReg(REG_KEY_LEGACY_COMM, REG_DEF_LEGACY_COMM), .UseFullShell = GetBoolFromReg(REG_KEY_FULL_SHELL, REG_DEF_FULL_SHELL)}

    End Function

    ''' <summary>
    ''' Reports whether any local tool data exists. With VolatileOnly True, a category counts only
    ''' when its registry clear option is set; with False, every category counts. The encryption
    ''' cache is always checked, with VolatileOnly passed on. Example: VolatileOnly True, networks
    ''' option off and two subnets present gives no match from networks.
    ''' </summary>
    Public Function HasLocalToolData(VolatileOnly As Boolean) As Boolean

        Try
            HasLocalToolData = False

            If dbAccess IsNot Nothing Then
                ' Or evaluates both operands, so the registry is read even when VolatileOnly is
                ' False.
                If Not HasLocalToolData AndAlso (GetBoolFromReg(REG_KEY_CLEAR_NETWORKS, REG_DEF_CLEAR_NETWORKS) Or Not VolatileOnly) Then
                    If dbAccess.Subnets_GetNum() > 0 Then
                        Return True
                    ElseIf dbAccess.IPRanges_GetNumRanges() > 0 Then
                        Return True
                    End If
                End If

                ' JobInfo_Exists is given 1, and AndAlso makes that query run only when the
                ' category counts.
                If Not HasLocalToolData AndAlso (GetBoolFromReg(REG_KEY_CLEAR_JOB_INFO, REG_DEF_CLEAR_JOB_INFO) Or Not VolatileOnly) AndAlso dbAccess.JobInfo_Exists(1) Then
                    Return True
                End If

                If Not HasLocalToolData AndAlso (GetBoolFromReg(REG_KEY_CLEAR_IGNORE, REG_DEF_CLEAR_IGNORE) Or Not VolatileOnly) AndAlso dbAccess.IgnoreList_GetNumEntries() > 0 Then
                    Return True
                End If

                If Not HasLocalToolData AndAlso (GetBoolFromReg(REG_KEY_CLEAR_CSR, REG_DEF_CLEAR_CSR) Or Not VolatileOnly) AndAlso dbAccess.CSRInfo_GetNumEntries() > 0 Then
                    Return True
                End If

                If Not HasLocalToolData AndAlso dbAccess.EncryptCache_Exists(VolatileOnly) Then
                    Return True
                End If
            End If

            Return HasLocalToolData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return HasLocalToolData
        End Try

    End Function

    ''' <summary>
    ''' Copies five comm settings into the shell settings; the comm ResetOverride becomes the shell
    ''' ResetCommand.
    ''' </summary>
    Public Sub InitFromComm(ShellVals As ShellSettings, CommSettings As COMM_SETTINGS)

        ShellVals.UserName = CommSettings.UserName
        ShellVals.ResetCommand = CommSettings.ResetOverride
        ShellVals.RequireSync = CommSettings.RequireSync
        ShellVals.ForceCleanup = CommSettings.ForceCleanup
        ShellVals.ForceTarTime = CommSettings.ForceTarTime

    End Sub

    ''' <summary>
    ''' Stores the application title and version for later use and returns False when either is
    ''' blank. Or evaluates both operands, so a missing version throws in ToString and the catch
    ''' also returns False.
    ''' </summary>
    Public Function InitSysOptions() As Boolean

        Try
            WhoAmITitle = My.Application.Info.Title
            WhoAmIVers = My.Application.Info.Version

            If String.IsNullOrWhiteSpace(WhoAmITitle) Or String.IsNullOrWhiteSpace(WhoAmIVers.ToString) Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Makes sure the caller's variable holds a token source that has not been cancelled. It
    ''' creates one when Nothing and swaps a cancelled one for a new one. A live, uncancelled token
    ''' is kept.
    ''' </summary>
    Public Sub InitCancelToken(ByRef Token As CancellationTokenSource)

        Dim tToken As CancellationTokenSource = Nothing

        Try
            If Token Is Nothing Then
                Token = New CancellationTokenSource

            ElseIf Token.IsCancellationRequested Then
                tToken = Token
                Token = New CancellationTokenSource
            End If

            ' The old source is disposed only after the caller's variable points at its
            ' replacement, so the caller never holds the disposed one.
            If Not tToken Is Nothing Then
                tToken.Dispose()
                tToken = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs a single SyslogViewer instance from the application folder. It starts the viewer when
    ''' no process of that name exists; otherwise it restores and activates the first one found. It
    ''' returns True only when a process was started or activated.
    ''' </summary>
    Public Function LaunchSyslogViewer() As Boolean

        Dim Res As Boolean = False
        Dim AppName As String
        Dim ProcName As String

        Try
            ProcName = "SyslogViewer"
            AppName = Path.Combine(My.Application.Info.DirectoryPath, "SyslogViewer.exe")

            'Verify the viewer application exists
            If Not File.Exists(AppName) Then
                MsgBox("The Syslog Viewer could not be found.  Please be sure the program is installed correctly.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "File Not Found")
            Else
                'Get a list of viewer processes
                Dim procList() As Process = System.Diagnostics.Process.GetProcessesByName(ProcName)

                'If the viewer has not been started, do so now
                If procList.Length = 0 Then
                    If System.Diagnostics.Process.Start(AppName) IsNot Nothing Then
                        Res = True
                    End If
                Else
                    'If the viewer has already been started, bring it into view and make it active
                    Dim aProc As Process = procList(0)
                    ' The window handle is narrowed with CInt to fit the Integer parameter of the
                    ' ShowWindow declaration.
                    ShowWindow(CInt(aProc.MainWindowHandle), SW_SHOWNORMAL)
                    AppActivate(aProc.Id)
                    Res = True
                End If
            End If

            Return Res

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Res
        End Try

    End Function

    ''' <summary>
    ''' Flags boxes that have IP conflicts, using the same transaction pattern as
    ''' ClearLocalToolData: it joins a caller's transaction or opens and commits its own. Unlike
    ''' that function, a failure to begin a transaction returns False.
    ''' </summary>
    Public Function PerformFlagIPConflicts() As Boolean

        Dim tcomm As String = ""
        Dim DoCommit As Boolean
        Dim DoRoll As Boolean

        PerformFlagIPConflicts = True

        Try
            If dbAccess.Transaction_InProgress() Then
                DoRoll = True
            ElseIf dbAccess.Transaction_Begin(tcomm) Then
                DoCommit = True
                DoRoll = True
            Else
                PerformFlagIPConflicts = False
            End If

            If DoRoll Then
                If Not dbAccess.Boxes_FlagWithIPConflict() Then
                    PerformFlagIPConflicts = False
                End If
            End If

        Catch ex As Exception
            PerformFlagIPConflicts = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Commit runs in Finally, so a transaction this function began is committed even after
            ' an exception in the flagging step.
            If DoCommit Then
                If Not dbAccess.Transaction_Commit(tcomm) Then
                    PerformFlagIPConflicts = False
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Shows the dial code length dialog in conflict mode, marshalling through Invoke when called
    ''' off the owner's UI thread. It returns True once the dialog closes, whatever the user did,
    ''' and False when there is no owner form.
    ''' </summary>
    Private Function ResolveCodeLength(OwnerForm As Form) As Boolean

        Try
            ResolveCodeLength = False

            If OwnerForm IsNot Nothing Then
                If OwnerForm.InvokeRequired Then
                    ResolveCodeLength = CBool(OwnerForm.Invoke(New ResolveCodeLengthDelegate(AddressOf ResolveCodeLength), OwnerForm))
                Else
                    With New frmDialCodeLength()
                        .FoundConflicts = True
                        .ShowDialog(OwnerForm)
                        .Dispose()
                        ResolveCodeLength = True
                    End With
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Applies the dial code length stored across the boxes. Returns False without any dialog when
    ''' the database query fails.
    ''' </summary>
    Public Function SetCurrentCodeLength(OwnerForm As Form) As Boolean

        Dim CodeLength As Integer
        Dim IsValid As Integer

        SetCurrentCodeLength = False

        Try
            If dbAccess.Boxes_GetDialCodeLength(CodeLength, IsValid) Then

                ' IsValid 0 is accepted as success and leaves CURRENT_CODE_LENGTH unchanged.
                If IsValid = 0 Then
                    SetCurrentCodeLength = True

                Else
                    ' IsValid 1 with a length from 1 to 11 is adopted directly: a length of 4 sets
                    ' CURRENT_CODE_LENGTH to 4. IsValid 1 with 12, or any other IsValid value,
                    ' goes to the dialog.
                    If IsValid = 1 AndAlso (CodeLength >= 1 And CodeLength <= 11) Then
                        CURRENT_CODE_LENGTH = CodeLength
                        SetCurrentCodeLength = True
                    End If

                    If Not SetCurrentCodeLength Then
                        SetCurrentCodeLength = ResolveCodeLength(OwnerForm)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Uses the system renderer on Windows XP or older systems and the manager render mode
    ''' everywhere else.
    ''' </summary>
    Public Function GetRenderMode() As ToolStripRenderMode

        If WinXpOrOlder() Then
            Return ToolStripRenderMode.System
        Else
            Return ToolStripRenderMode.ManagerRenderMode
        End If

    End Function

    ''' <summary>
    ''' Windows 9x, and NT-family systems with a major version of 5 or lower, count as XP or older.
    ''' Any other platform, and a failed check, returns False.
    ''' </summary>
    Public Function WinXpOrOlder() As Boolean

        WinXpOrOlder = False

        Try
            Select Case Environment.OSVersion.Platform

                Case PlatformID.Win32Windows
                    'This is Windows 95, 98, or ME
                    Return True

                Case PlatformID.Win32NT
                    'This is Windows NT 3.51, NT 4.0, 2000, XP, or Server 2003
                    If Environment.OSVersion.Version.Major <= 5 Then
                        Return True
                    End If

            End Select
        Catch ex As Exception

        End Try

    End Function


End Module
