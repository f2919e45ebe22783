' Copies input data from the source input or input channel held in m_MacNum, m_BaseIndex and
' m_ItemNum to a list of destinations, marks each destination's row with its result and returns an
' overall CopyResults. CopyInputSingle copies one input's settings and group selections.
' CopyInputConfig copies an input channel's configuration and supervision details and, when
' configuration is copied, each input's settings under it. Both methods first read the source
' records and the destinations' feature sets once. They then open one database transaction for
' each destination, flag the box for update when anything changed, and commit or roll back.
' CopyInputGroupSelect is the shared group-selection step, and it fills a per-MAC scope cache that
' the caller keeps across all destinations.
Option Strict On

Imports Nortavio.Common.clsValDebug
Imports ValTrace = System.Diagnostics.Trace

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Imports VoipShell

Imports VIP102BTool.modVIPTool

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "  Constants   "

    '
    '   List view column index for the current input info.
#End Region

#Region "  Variable Declarations   "

#End Region

#Region "  Methods - Input Settings   "

    ''' <summary>
    ''' Copies the input settings from a single source input to 1 or more listview items.
    ''' </summary>
    Private Function CopyInputSingle(ByVal CopyItems As HashSet(Of VoipDeviceInfo.DeviceEnums.ItemsToCopy), _
                                     ByVal DestItems As List(Of CopyDestItem), _
                                     ByRef SuccessItems As List(Of String), _
                                     ByRef RestoreData As RestoreVals) As CopyResults

        ' Per-destination working values, reset or reassigned at the top of each loop pass so
        ' nothing from one destination leaks into the next.
        Dim TransErrMessage As String = ""
        Dim DestMacNum As String
        Dim DestDevType As Integer
        Dim DestBaseIndex As Integer
        Dim DestItemNum As Integer
        Dim DestVersObj As Version
        Dim DestFeatureSet As FeatureSet
        Dim ContinueCopy As Boolean
        Dim ItemCopied As Boolean
        Dim ItemIncomplete As Boolean
        Dim CopyRestoreItems As Boolean
        Dim OperationFailed As Boolean
        Dim OperationIncomplete As Boolean

        Dim SourceIO As dbInput = Nothing
        Dim AudioGroups As List(Of String) = Nothing
        Dim AllFeatureSets As Dictionary(Of String, VoipDeviceInfo.FeatureSet) = Nothing
        ' Created lazily by CopyInputGroupSelect and passed back ByRef, so each destination box's
        ' group scopes are read from the database at most once per copy operation.
        Dim CopyDestGroupSelectScopeCache As Dictionary(Of String, Dictionary(Of String, Integer)) = Nothing

        Try

            SuccessItems = New List(Of String)
            ' Both ByRef outputs are replaced up front, so the caller gets fresh objects even when
            ' the method fails early. RestoreData is tied to the InputDataCol column whose text
            ' this method may overwrite.
            RestoreData = New RestoreVals(Me.InputDataCol)

            ContinueCopy = True
            OperationFailed = False
            OperationIncomplete = False

            Dim RestoreInputSettings As Boolean = False

            Dim CopyInputItems As Boolean = False
            Dim CopyGroupSelect As Boolean = False

            Dim CopySourceData As Boolean = False

            ' Any requested item turns on the settings copy and the source read. InputGroupSelect
            ' also counts toward Count, so a request for group select alone still runs the
            ' settings copy.
            If CopyItems.Count > 0 Then
                CopyInputItems = True
                RestoreInputSettings = True
            End If

            ' Group selection needs its own source read (the audio group list) and its own
            ' per-destination step, so it is tracked by a separate flag.
            If CopyItems.Contains(ItemsToCopy.InputGroupSelect) Then
                CopyInputItems = True
                CopyGroupSelect = True
            End If

            If CopyInputItems Then
                If ContinueCopy Then
                    If RestoreInputSettings Then
                        ' Loads the single source input record once. Every destination is later
                        ' copied from this same SourceIO.
                        If dbAccess.Inputs_GetItem(SourceIO, m_MacNum, m_BaseIndex, m_ItemNum) = False Then
                            ContinueCopy = False
                        End If
                    End If
                End If
                If ContinueCopy Then
                    If CopyGroupSelect Then
                        ' Reads the group IDs the source input selects. A failure here stops all
                        ' destinations, because CopySourceData stays False.
                        If dbAccess.GroupSelect_GetGroups(m_MacNum, m_BaseIndex, m_ItemNum, AudioGroups) = False Then
                            ContinueCopy = False
                        End If
                    End If
                End If


                If ContinueCopy Then
                    ' Feature types for the global, input and group-select feature groups are used
                    ' to fetch each destination box's FeatureSet in one batch rather than once per
                    ' destination.
                    Dim RestoreTypes As List(Of FeatureTypes) = VoipDeviceInfo.DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups) _
                    From {FeatureGroups.GlobalVals, FeatureGroups.Inputs, FeatureGroups.InputGroupSelect})

                    ' A HashSet collapses repeated MACs, so several inputs on the same box cause a
                    ' single feature fetch for that box.
                    Dim DestMacs As New HashSet(Of String)

                    If Not (DestItems Is Nothing) Then
                        For Each DestItem As CopyDestItem In DestItems
                            DestMacs.Add(DestItem.MacNum)
                        Next
                    End If

                    ' The batch fetch is skipped when there are no destinations or no feature
                    ' types. AllFeatureSets then stays Nothing and each destination is copied with
                    ' a Nothing feature set.
                    If ((RestoreTypes.Count > 0) And ((DestMacs.Count > 0))) Then
                        If dbAccess.Features_GetMultiSet(AllFeatureSets, RestoreTypes, DestMacs, False) = False Then
                            ContinueCopy = False
                        End If
                    End If
                End If
            End If

            ' A failed source read does not return at once. The destination loop still runs so
            ' that each row is marked Failed in the Finally block.
            If ContinueCopy = False Then
                OperationFailed = True
            Else
                CopySourceData = True
            End If

            If (DestItems IsNot Nothing) Then

                If (DestItems.Count > 0) Then
                    For Each DestItem As CopyDestItem In DestItems
                        Try

                            ' Every destination starts from a clean error message and clean flags.
                            ' DestInputFunction starts at -1, so the list text is updated only if
                            ' the settings copy reports a function.
                            TransErrMessage = ""

                            ContinueCopy = True

                            ItemCopied = False
                            ItemIncomplete = False

                            Dim CopyDev As Boolean = False
                            Dim DestChanged As Boolean = False
                            Dim DestInputFunction As Integer = -1

                            ' Exit For still runs this iteration's Finally block, so the item
                            ' being processed when Stop is pressed is marked Failed and later
                            ' items are left untouched.
                            If m_StopPressed Then
                                OperationFailed = True
                                Exit For
                            End If

                            If CopySourceData = False Then
                                ContinueCopy = False
                            Else

                                DestFeatureSet = Nothing
                                DestMacNum = DestItem.MacNum
                                DestDevType = DestItem.DevType
                                DestBaseIndex = DestItem.BaseIndex
                                DestItemNum = DestItem.ItemNum
                                DestVersObj = DestItem.VersObj

                                ' A box with no fetched feature set keeps DestFeatureSet as
                                ' Nothing. The DEVINFO lookups and the copy routines receive that
                                ' Nothing as is.
                                If AllFeatureSets Is Nothing OrElse Not AllFeatureSets.ContainsKey(DestMacNum) Then
                                Else
                                    DestFeatureSet = AllFeatureSets(DestMacNum)
                                End If

                                Dim DestInputStyle As InputStyles = DEVINFO(DestDevType).InputStyle
                                Dim DestConfigStyle As InputConfigStyles = DEVINFO(DestDevType).GetInputConfigStyle(DestFeatureSet, DestVersObj)

                                If CopyInputItems Then

                                    ' Each destination gets its own transaction, so destinations
                                    ' that were already committed stay written when a later one
                                    ' fails.
                                    If dbAccess.Transaction_Begin(TransErrMessage) = False Then
                                        ContinueCopy = False
                                    Else

                                        If ContinueCopy Then
                                            If RestoreInputSettings Then
                                                CopyDev = False
                                                ' Copies the chosen items from SourceIO onto the
                                                ' destination input. It reports through CopyDev
                                                ' whether anything changed, through
                                                ' DestInputFunction the resulting input function,
                                                ' and through ItemIncomplete whether only part could
                                                ' be applied.
                                                If dbAccess.Inputs_CopySettings(SourceIO, DestItem, DestFeatureSet, CopyItems, False, CopyDev, _
                                                                                CopyRestoreItems, DestInputFunction, ItemIncomplete) = False Then
                                                    ContinueCopy = False
                                                ElseIf CopyDev Then
                                                    DestChanged = True
                                                End If
                                            End If
                                        End If

                                        If ContinueCopy Then
                                            If CopyGroupSelect Then
                                                CopyDev = False
                                                ' Runs after the settings step inside the same
                                                ' transaction. It uses the source groups read
                                                ' earlier and the shared scope cache.
                                                If CopyInputGroupSelect(DestItem, AudioGroups, CopyDestGroupSelectScopeCache, CopyDev) = False Then
                                                    ContinueCopy = False
                                                ElseIf CopyDev Then
                                                    DestChanged = True
                                                End If
                                            End If
                                        End If

                                        If ContinueCopy Then
                                            If DestChanged Then
                                                ' The update-required flag is written inside the
                                                ' transaction, so it is rolled back together with
                                                ' the data if the commit does not happen, and it is
                                                ' only set when a step reported a change.
                                                If dbAccess.Boxes_SetUpdateRequired(True, DestMacNum) = False Then
                                                    ContinueCopy = False
                                                End If
                                            End If
                                        End If

                                        ' Any failed step rolls back the whole destination. A
                                        ' failed commit also leaves ItemCopied False, so the row
                                        ' is reported as Failed.
                                        If ContinueCopy = False Then
                                            dbAccess.Transaction_Rollback()
                                        ElseIf dbAccess.Transaction_Commit = False Then
                                            ContinueCopy = False
                                        Else

                                            TransErrMessage = ""
                                            ItemCopied = True

                                            If ItemIncomplete Then OperationIncomplete = True

                                            ' InputDataCol below zero means the list has no
                                            ' input-data column to refresh.
                                            If DestInputFunction >= 0 AndAlso Me.InputDataCol >= 0 Then
                                                Dim CurListItem As ListViewItem = m_ListTracker.GetItem(DestItem.ItemKey)
                                                If Not CurListItem Is Nothing Then

                                                    Dim CurrDesc As String = CurListItem.SubItems(Me.InputDataCol).Text
                                                    Dim NewDesc As String = GetInputFunctionDesc(DestInputStyle, DestInputFunction)

                                                    ' A binary, case-sensitive comparison, so only text
                                                    ' that actually differs is replaced and recorded.
                                                    ' Its old value goes into RestoreData under the item
                                                    ' key before the row is updated.
                                                    If StrComp(CurrDesc, NewDesc, CompareMethod.Binary) <> 0 Then
                                                        RestoreData.Values.Add(DestItem.ItemKey, CurrDesc)
                                                        UpdateItemDesc(CurListItem, Me.InputDataCol, NewDesc)
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                        Catch ex As Exception
                            ' An exception in one destination rolls back its transaction and moves
                            ' on to the next destination instead of ending the whole copy.
                            ContinueCopy = False
                            Call dbAccess.Transaction_Rollback(TransErrMessage)
                            Call ValTrace.WriteLine(ex.ToString)

                        Finally
                            ' Rows are reported only for items with a non-empty key. Failed
                            ' outranks Incomplete, which outranks Success, and only fully
                            ' successful keys go into SuccessItems.
                            If Len(DestItem.ItemKey) > 0 Then
                                If Not ItemCopied Then
                                    OperationFailed = True
                                    UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                                Else
                                    If ItemIncomplete Then
                                        OperationIncomplete = True
                                        UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)
                                    Else
                                        SuccessItems.Add(DestItem.ItemKey)
                                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                                    End If
                                End If
                            End If
                        End Try
                    Next
                End If

            End If

            ' Incomplete is checked first, so a run with both failed and incomplete destinations
            ' returns Incomplete. For example, one Success, one Failed and one Incomplete give
            ' Incomplete.
            If OperationIncomplete Then
                Return CopyResults.Incomplete
            ElseIf OperationFailed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If

        Catch ex As Exception
            ' An exception outside the per-destination handler still keeps an Incomplete already
            ' seen. Otherwise it reports Failed, even if no destination was tried.
            Call ValTrace.WriteLine(ex.ToString)
            If OperationIncomplete Then
                Return CopyResults.Incomplete
            Else
                Return CopyResults.Failed
            End If

        End Try

    End Function

    ''' <summary>
    ''' Replaces a destination input's group selections with the source groups that fall within the
    ''' destination box's scope. It returns False on any database failure and sets RecsChanged when
    ''' rows were deleted or added. It does nothing, and returns True, if the device lacks the
    ''' group-select feature for its version or if the destination input's function is not
    ''' GroupSelect.
    ''' </summary>
    Private Function CopyInputGroupSelect(ByVal CurrItem As CopyDestItem, ByVal AudioGroups As List(Of String), _
                                          ByRef ScopeCache As Dictionary(Of String, Dictionary(Of String, Integer)), _
                                          ByRef RecsChanged As Boolean) As Boolean
        Dim GroupID As String
        Dim CurrNewItem As dbGroupSelect
        Dim ScopeChanged As Boolean
        Dim ScopeElement As Boolean
        Dim GrpScopeAll As Boolean

        Dim CurrIO As dbInput = Nothing
        Dim NewItems As List(Of dbGroupSelect) = Nothing


        Dim CurrScopeInfo As Dictionary(Of String, Integer) = Nothing

        Dim MacNum As String
        Dim CurrDevType As Integer
        Dim CurrBaseIndex As Integer
        Dim CurrInputNum As Integer
        Dim CurrVersObj As Version

        Try

            Dim ContinueCopy As Boolean = True

            ' Cleared first so that a True result with no work done reports no change to the
            ' caller.
            RecsChanged = False

            MacNum = CurrItem.MacNum
            CurrDevType = CurrItem.DevType
            CurrBaseIndex = CurrItem.BaseIndex
            CurrInputNum = CurrItem.ItemNum
            CurrVersObj = CurrItem.VersObj

            If DEVINFO(CurrDevType).InputGroupSelect.HasFeature(CurrVersObj) Then

                If dbAccess.Inputs_GetItem(CurrIO, MacNum, CurrBaseIndex, CurrInputNum) = False Then
                    ContinueCopy = False

                ElseIf CurrIO.InputFunction = InputFuncsStnd.GroupSelect Then

                    ' The caller may pass Nothing. The cache is created here and handed back
                    ' through the ByRef parameter, so later calls reuse it.
                    If ScopeCache Is Nothing Then ScopeCache = New Dictionary(Of String, Dictionary(Of String, Integer))

                    If ContinueCopy Then
                        ' A box's scope map is fetched once and cached under its MAC. A failed
                        ' fetch is not cached, so the next destination on that box tries again.
                        If ScopeCache.ContainsKey(MacNum) Then
                            CurrScopeInfo = ScopeCache.Item(MacNum)
                        Else
                            If dbAccess.Groups_GetScopeByBox(MacNum, CurrScopeInfo) Then
                                ScopeCache.Add(MacNum, CurrScopeInfo)
                            Else
                                ContinueCopy = False
                            End If
                        End If
                    End If

                    If ContinueCopy Then
                        ScopeChanged = False
                        ' Existing selections are always removed first, so after success the
                        ' destination holds exactly the rows added below. When AudioGroups is
                        ' empty or Nothing, the input is simply left with no groups.
                        If dbAccess.GroupSelect_DeleteInput(MacNum, CurrBaseIndex, CurrInputNum, ScopeChanged) = False Then
                            ContinueCopy = False
                        Else
                            If ScopeChanged Then RecsChanged = True
                        End If
                    End If


                    If ContinueCopy AndAlso AudioGroups IsNot Nothing AndAlso AudioGroups.Count > 0 Then
                        NewItems = New List(Of dbGroupSelect)
                        ' With scope definitions supported, every group present in the box's scope
                        ' map qualifies. Without them, only groups whose scope value is zero
                        ' qualify.
                        GrpScopeAll = DEVINFO(CurrDevType).ScopeDefs.HasFeature(CurrVersObj)
                        For Each GroupID In AudioGroups
                            ScopeElement = False
                            ' Example: source groups A, B and C with box scope {A:0, B:2}. Without
                            ' scope definitions only A is added; with them A and B are added. C is
                            ' never added because the box has no scope entry for it.
                            If CurrScopeInfo IsNot Nothing AndAlso CurrScopeInfo.ContainsKey(GroupID) Then
                                If GrpScopeAll Then
                                    ScopeElement = True
                                ElseIf CurrScopeInfo(GroupID) = 0 Then 'Page All
                                    ScopeElement = True
                                End If
                            End If
                            If ScopeElement Then
                                CurrNewItem = New dbGroupSelect
                                CurrNewItem.MacNum = MacNum
                                CurrNewItem.BaseIndex = CurrBaseIndex
                                CurrNewItem.InputNum = CurrInputNum
                                CurrNewItem.GroupID = GroupID
                                NewItems.Add(CurrNewItem)
                            End If
                        Next
                        ' All new rows are written in one call, and only when at least one group
                        ' qualified.
                        If NewItems.Count > 0 Then
                            If dbAccess.GroupSelect_Add(NewItems) Then
                                RecsChanged = True
                            Else
                                ContinueCopy = False
                            End If
                        End If
                    End If

                End If
            End If

            ' ContinueCopy starts True and is cleared only by a failing database call, so skipped
            ' cases return True.
            Return ContinueCopy

        Catch ex As Exception
            ' Any exception is traced and reported as a failure to the caller, which then rolls
            ' back its transaction.
            Call ValTrace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Copies the input configuration from a single source input to 1 or more listview items.
    ''' </summary>
    Private Function CopyInputConfig(ByVal CopyItems As HashSet(Of VoipDeviceInfo.DeviceEnums.ItemsToCopy), _
                                     ByVal DestItems As List(Of CopyDestItem), _
                                     ByRef SuccessItems As List(Of String), _
                                     ByRef RestoreData As RestoreVals) As CopyResults

        ' Per-destination working values. SingleCompleted receives the completion flag from each
        ' per-input settings copy.
        Dim TransErrMessage As String = ""
        Dim DestMacNum As String
        Dim DestDevType As Integer
        Dim DestBaseIndex As Integer
        Dim DestNumChannels As Integer
        Dim DestVersObj As Version
        Dim DestFeatureSet As FeatureSet
        Dim DestInputFunction As Integer
        Dim ContinueCopy As Boolean
        Dim ItemCopied As Boolean
        Dim ItemIncomplete As Boolean
        Dim SingleCompleted As Boolean
        Dim CopyDev As Boolean
        Dim CopyRestoreItems As Boolean
        Dim OperationFailed As Boolean
        Dim OperationIncomplete As Boolean

        Dim SourceIoChanInfo As dbInputChannel = Nothing
        Dim SourceInput As dbInput = Nothing
        Dim AudioGroups As List(Of String) = Nothing
        Dim AllFeatureSets As Dictionary(Of String, VoipDeviceInfo.FeatureSet) = Nothing
        ' SourceIOs holds every source input of the channel, keyed by zero-based index.
        ' AllDestBoxes holds the box record for each destination MAC that the box query returned.
        Dim SourceIOs As Dictionary(Of Integer, dbInput) = Nothing
        Dim AllDestBoxes As Dictionary(Of String, dbBox) = Nothing
        Dim CopyDestGroupSelectScopeCache As Dictionary(Of String, Dictionary(Of String, Integer)) = Nothing

        Try

            SuccessItems = New List(Of String)
            RestoreData = New RestoreVals(Me.InputDataCol)

            ContinueCopy = True
            OperationFailed = False
            OperationIncomplete = False

            Dim CopyInputItems As Boolean = False

            Dim CopyRestoreItemConfig As Boolean = False
            Dim CopyRestoreItemSupDetails As Boolean = False

            Dim CopySourceData As Boolean = False
            Dim InputConfig As Integer
            Dim InputConfigDesc As String = String.Empty

            Dim CopyInputNum As Integer
            Dim InputIndex As Integer

            Dim NumInputs As Integer = 0

            ' The configuration to copy is taken from the form's m_InputConfig field, not from a
            ' database read in this method.
            InputConfig = Me.m_InputConfig

            ' Only InputConfigFull is ever placed here. The per-input settings copy below
            ' therefore applies just that item, whatever else the caller asked for.
            Dim CopyRestoreItemList As New HashSet(Of DeviceEnums.ItemsToCopy)

            ' Maps a zero-based source input index to its group IDs. Only GroupSelect inputs with
            ' at least one group get an entry.
            Dim CopyGroupSelectParam As New Dictionary(Of Integer, List(Of String))

            If CopyItems.Contains(ItemsToCopy.InputConfigFull) Then
                CopyInputItems = True
                CopyRestoreItemConfig = True
                CopyRestoreItemList.Add(ItemsToCopy.InputConfigFull)
            End If
            ' Supervision details can be copied without the configuration. The later steps handle
            ' that case separately.
            If CopyItems.Contains(ItemsToCopy.InputSuperBase) Then
                CopyInputItems = True
                CopyRestoreItemSupDetails = True
            End If

            If CopyInputItems Then
                If ContinueCopy Then
                    ' The configuration must be a defined InputConfigs value and must not be 254,
                    ' or nothing is copied. For 255, NumInputs stays 0, so no source inputs are
                    ' read and no per-input copy runs.
                    If Not (System.Enum.IsDefined(GetType(DeviceEnums.InputConfigs), InputConfig)) Then
                        ContinueCopy = False
                    ElseIf InputConfig = 254 Then
                        ContinueCopy = False
                    Else
                        ' The description is computed once and later written into every successful
                        ' destination's list row.
                        InputConfigDesc = GetInputConfigDesc(InputConfig, "False")
                        If InputConfig <> 255 Then
                            NumInputs = GetTBInputCount(CType(InputConfig, DeviceEnums.InputConfigs))
                        End If
                    End If
                End If


                If ContinueCopy Then
                    If CopyRestoreItemSupDetails Then
                        ' The source channel record is read only when supervision details are
                        ' requested. SourceIoChanInfo stays Nothing otherwise.
                        If dbAccess.InputChannels_GetItem(SourceIoChanInfo, m_MacNum, m_BaseIndex) = False Then
                            ContinueCopy = False
                        End If
                    End If
                End If

                If ContinueCopy AndAlso CopyRestoreItemConfig And NumInputs > 0 Then

                    If dbAccess.Inputs_GetAll(m_MacNum, m_BaseIndex, SourceIOs) = False Then
                        ContinueCopy = False
                    Else
                        ' Inputs are numbered from one in the loop but stored from zero. For
                        ' example, NumInputs 4 reads indices 0 to 3, and any missing index fails
                        ' the whole source read.
                        For CopyInputNum = 1 To NumInputs
                            InputIndex = CopyInputNum - 1
                            SourceInput = Nothing
                            AudioGroups = Nothing
                            If SourceIOs.TryGetValue(InputIndex, SourceInput) = False Then
                                ContinueCopy = False
                                Exit For
                            Else
                                If SourceInput.InputFunction = InputFuncsStnd.GroupSelect Then
                                    ' Group lists are read now, before any transaction, so the
                                    ' per-destination loop only reads from this map.
                                    If dbAccess.GroupSelect_GetGroups(m_MacNum, m_BaseIndex, InputIndex, AudioGroups) = False Then
                                        ContinueCopy = False
                                    ElseIf (AudioGroups IsNot Nothing AndAlso AudioGroups.Count > 0) Then
                                        CopyGroupSelectParam.Add(InputIndex, AudioGroups)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If ContinueCopy Then
                    ' Adds the supervision and countdown feature groups to those CopyInputSingle
                    ' uses, because the validation below checks supervision and countdown
                    ' features.
                    Dim RestoreTypes As List(Of FeatureTypes) = VoipDeviceInfo.DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups) _
                    From {FeatureGroups.GlobalVals, FeatureGroups.Inputs, FeatureGroups.InputGroupSelect, _
                          FeatureGroups.InputSupervision, FeatureGroups.SignCountdown})

                    Dim DestMacs As New HashSet(Of String)

                    If Not (DestItems Is Nothing) Then
                        For Each DestItem As CopyDestItem In DestItems
                            DestMacs.Add(DestItem.MacNum)
                        Next
                    End If

                    ' Unlike CopyInputSingle, having no destination MACs counts as a failure here,
                    ' so an empty or missing destination list returns Failed.
                    If DestMacs.Count = 0 Or RestoreTypes.Count = 0 Then
                        ContinueCopy = False
                    Else
                        ' Box records are fetched only for the destination MACs and for the scan
                        ' state set on the condition. A destination whose box is not returned
                        ' fails at the ContainsKey check below.
                        Dim BoxCond As New BoxConditions
                        BoxCond.UseScanState = True
                        BoxCond.ScanState = 4
                        BoxCond.SelectedMacs = DestMacs
                        If dbAccess.Boxes_GetAll(AllDestBoxes, BoxCond) = False Then
                            ContinueCopy = False
                        ElseIf dbAccess.Features_GetMultiSet(AllFeatureSets, RestoreTypes, DestMacs, False) = False Then
                            ContinueCopy = False
                        End If
                    End If
                End If
            End If

            ' A failed source read leaves CopySourceData False. Every destination is then marked
            ' Failed in the loop's Finally block.
            If ContinueCopy = False Then
                OperationFailed = True
            Else
                CopySourceData = True
            End If

            If (DestItems IsNot Nothing) Then

                If (DestItems.Count > 0) Then
                    For Each DestItem As CopyDestItem In DestItems
                        Try

                            TransErrMessage = ""

                            ContinueCopy = True

                            ItemCopied = False
                            ItemIncomplete = False

                            Dim DestChanged As Boolean = False
                            Dim CopyHWChanged As Boolean = False
                            Dim CopyDestInputSupp As Boolean = False
                            Dim DestIoChannelSupListSupported As Boolean = False

                            Dim DestBox As dbBox = Nothing
                            Dim DestIoChanInfo As dbInputChannel = Nothing
                            Dim DestPropInfo As dbProperties = Nothing

                            Dim OnlyInOneDest As Boolean
                            ' Starts as 255 so that the supervision check and the config
                            ' comparison below see that value when no configuration could be read.
                            Dim DestItemConfig As InputConfigs = CType(255, InputConfigs)
                            Dim DestConfigStyle As InputConfigStyles

                            Dim DestIoConfigSupported As Boolean = False

                            DestFeatureSet = Nothing
                            DestMacNum = DestItem.MacNum
                            DestDevType = DestItem.DevType
                            DestBaseIndex = DestItem.BaseIndex
                            DestNumChannels = DestItem.NumChannels
                            DestVersObj = DestItem.VersObj

                            ' As in CopyInputSingle, stopping marks the item being processed as
                            ' Failed and leaves later items unprocessed.
                            If m_StopPressed Then
                                OperationFailed = True
                                Exit For
                            End If

                            If CopySourceData = False Then
                                ContinueCopy = False
                            Else
                                ' OnlyInOneDest lets a destination accept a different
                                ' configuration or a larger input count than its stored values, as
                                ' the checks below show.
                                OnlyInOneDest = VoipDeviceInfo.DeviceInfo.IsSampleDevice(DestMacNum)

                                If AllFeatureSets Is Nothing OrElse Not AllFeatureSets.ContainsKey(DestMacNum) Then
                                Else
                                    DestFeatureSet = AllFeatureSets(DestMacNum)
                                End If

                                Dim DestInputStyle As InputStyles = DEVINFO(DestDevType).InputStyle
                                DestConfigStyle = DEVINFO(DestDevType).GetInputConfigStyle(DestFeatureSet, DestVersObj)

                                ' Config copy is limited to Standard input-style devices with a
                                ' SingleConfig or MultiConfig config style; all others
                                ' fail.
                                If DestInputStyle <> InputStyles.Standard Then
                                    ContinueCopy = False
                                ElseIf DestConfigStyle <> InputConfigStyles.SingleConfig And DestConfigStyle <> InputConfigStyles.MultiConfig Then
                                    ContinueCopy = False
                                End If

                                If ContinueCopy Then
                                    ' Every destination must be present in the scan-state-filtered
                                    ' box query, or it fails.
                                    If AllDestBoxes.ContainsKey(DestMacNum) = False Then
                                        ContinueCopy = False
                                    Else
                                        DestBox = AllDestBoxes(DestMacNum)
                                        DestItemConfig = CType(DestBox.InputConfig, InputConfigs)
                                        ' A box InputConfig of 254 sets DestIoConfigSupported.
                                        ' That changes where the current configuration is read
                                        ' from and lets a mismatched configuration be written.
                                        DestIoConfigSupported = (CInt(DestItemConfig) = 254)
                                        If ContinueCopy And CopyRestoreItemConfig Then
                                            ' Example: copying a 4-input configuration to a box
                                            ' with 2 inputs fails, unless OnlyInOneDest is set,
                                            ' the box config is not 254 and the style is
                                            ' SingleConfig. That is the case where the box config
                                            ' itself is rewritten further down.
                                            If NumInputs > DestBox.Inputs Then
                                                ContinueCopy = False
                                                If OnlyInOneDest Then
                                                    If Not DestIoConfigSupported And (DestConfigStyle = InputConfigStyles.SingleConfig) Then
                                                        ContinueCopy = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If ContinueCopy Then
                                            ' SingleConfig reads the box properties and takes its
                                            ' current configuration from them only when the box
                                            ' config is 254. MultiConfig takes the configuration
                                            ' of this base index's channel record.
                                            Select Case DestConfigStyle
                                                Case InputConfigStyles.SingleConfig
                                                    If dbAccess.Properties_GetItem(DestPropInfo, DestMacNum) = False Then
                                                        ContinueCopy = False
                                                        DestItemConfig = CType(255, InputConfigs)
                                                    ElseIf DestIoConfigSupported Then
                                                        DestItemConfig = CType(DestPropInfo.InputConfig, InputConfigs)

                                                    End If
                                                Case InputConfigStyles.MultiConfig
                                                    If dbAccess.InputChannels_GetItem(DestIoChanInfo, DestMacNum, DestBaseIndex) = False Then
                                                        ContinueCopy = False
                                                        DestItemConfig = CType(255, InputConfigs)
                                                    Else
                                                        DestItemConfig = CType(DestIoChanInfo.InputConfig, InputConfigs)
                                                    End If
                                            End Select
                                        End If

                                        If ContinueCopy And CopyRestoreItemConfig Then
                                            ' A differing configuration is accepted only when
                                            ' OnlyInOneDest or DestIoConfigSupported is set. The
                                            ' new configuration must also suit the device type and
                                            ' features; 255 skips the device-type list check.
                                            If CInt(DestItemConfig) <> InputConfig Then
                                                If Not OnlyInOneDest And Not DestIoConfigSupported Then
                                                    ContinueCopy = False
                                                Else
                                                    Dim SupportedList As List(Of Integer) = VoipDeviceInfo.DeviceInfo.GetInputConfigTypes(CType(DestDevType, VoipDeviceInfo.DeviceEnums.DeviceTypes))

                                                    If InputConfig <> 255 AndAlso Not SupportedList.Contains(InputConfig) Then
                                                        ContinueCopy = False
                                                    ElseIf InputConfig = InputConfigs.VolumeUpDown Then
                                                        If Not DEVINFO(DestDevType).Inputs_VolumeUpDown.HasFeature(DestFeatureSet, DestVersObj) Then
                                                            ContinueCopy = False
                                                        End If
                                                    ElseIf InputConfig = InputConfigs.CountdownTimer Then
                                                        If DestConfigStyle <> InputConfigStyles.MultiConfig Then
                                                            ContinueCopy = False
                                                        ElseIf Not DEVINFO(DestDevType).SignCD_Main.HasFeature(DestFeatureSet, DestVersObj) Then
                                                            ContinueCopy = False
                                                        ElseIf Not VoipDeviceInfo.DeviceInfo.InputChannelAllowsCountdown(DestBaseIndex) Then
                                                            ContinueCopy = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'copy IO and IO chan
                                        If ContinueCopy Then
                                            ' Supervision handling applies only to devices with
                                            ' input-channel supervision. The extra fields (log
                                            ' message, dial code, report interval) also need the
                                            ' main supervision feature.
                                            If DEVINFO(DestDevType).HasInputChannelSupervision(DestFeatureSet, DestVersObj) Then

                                                CopyDestInputSupp = True

                                                If DEVINFO(DestDevType).InputSuper_Main.HasFeature(DestFeatureSet, DestVersObj) Then
                                                    DestIoChannelSupListSupported = True
                                                End If

                                                ' When only supervision is copied and the source is
                                                ' supervised, a destination whose configuration is
                                                ' 255 or 254 fails.
                                                If CopyRestoreItemSupDetails And Not CopyRestoreItemConfig Then
                                                    If SourceIoChanInfo.Supervised Then
                                                        If CInt(DestItemConfig) = 255 Or CInt(DestItemConfig) = 254 Then
                                                            ContinueCopy = False
                                                        End If
                                                    End If
                                                End If
                                                ' SingleConfig devices have not loaded the channel
                                                ' record yet. It is read here so that supervision
                                                ' and configuration can be written to it.
                                                If ContinueCopy And (DestIoChanInfo Is Nothing) Then
                                                    If dbAccess.InputChannels_GetItem(DestIoChanInfo, DestMacNum, DestBaseIndex) = False Then
                                                        ContinueCopy = False
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                End If


                                If ContinueCopy AndAlso CopyInputItems Then

                                    If dbAccess.Transaction_Begin(TransErrMessage) = False Then
                                        ContinueCopy = False
                                    Else


                                        ' Only OnlyInOneDest SingleConfig boxes whose config is
                                        ' not 254 get their box-level configuration rewritten.
                                        ' This is the case the input-count check above allowed.
                                        If ContinueCopy AndAlso CopyRestoreItemConfig AndAlso OnlyInOneDest Then
                                            If Not DestIoConfigSupported AndAlso (DestConfigStyle = InputConfigStyles.SingleConfig) Then
                                                If InputConfig <> DestBox.InputConfig Then
                                                    If dbAccess.Boxes_SetInputConfig(DestMacNum, InputConfig) = False Then
                                                        ContinueCopy = False
                                                    Else
                                                        DestChanged = True
                                                        CopyHWChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' For SingleConfig, DestPropInfo is always loaded by this
                                        ' point, because a failed properties read cleared
                                        ' ContinueCopy. A changed property counts as a device
                                        ' change only when the box config is 254.
                                        If ContinueCopy AndAlso CopyRestoreItemConfig AndAlso DestConfigStyle = InputConfigStyles.SingleConfig Then
                                            If InputConfig <> DestPropInfo.InputConfig Then
                                                If dbAccess.Properties_SetInputConfig(DestMacNum, InputConfig) = False Then
                                                    ContinueCopy = False
                                                Else
                                                    If DestIoConfigSupported Then
                                                        DestChanged = True
                                                        CopyHWChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If ContinueCopy Then
                                            CopyDev = False
                                            ' Each supervision field is copied only when it
                                            ' differs, so CopyDev stays False and nothing is
                                            ' written when the destination already matches.
                                            If CopyRestoreItemSupDetails And CopyDestInputSupp And DestIoChanInfo IsNot Nothing Then
                                                If DestIoChanInfo.Supervised <> SourceIoChanInfo.Supervised Then
                                                    DestIoChanInfo.Supervised = SourceIoChanInfo.Supervised
                                                    CopyDev = True
                                                End If
                                                If DestIoChannelSupListSupported Then
                                                    If StrComp(DestIoChanInfo.SupLogMsg, SourceIoChanInfo.SupLogMsg, CompareMethod.Binary) <> 0 Then
                                                        DestIoChanInfo.SupLogMsg = SourceIoChanInfo.SupLogMsg
                                                        CopyDev = True
                                                    End If
                                                    If StrComp(DestIoChanInfo.SupExtDialCode, SourceIoChanInfo.SupExtDialCode, CompareMethod.Binary) <> 0 Then
                                                        DestIoChanInfo.SupExtDialCode = SourceIoChanInfo.SupExtDialCode
                                                        CopyDev = True
                                                    End If
                                                    If DestIoChanInfo.SupRptInterval <> SourceIoChanInfo.SupRptInterval Then
                                                        DestIoChanInfo.SupRptInterval = SourceIoChanInfo.SupRptInterval
                                                        CopyDev = True
                                                    End If
                                                End If
                                            End If

                                            ' When MultiConfig reads the channel record above, it
                                            ' is loaded before any write. Example for the channel:
                                            ' DestBaseIndex 1 with 2 channels keeps channel 1;
                                            ' DestBaseIndex 3 with 2 channels gets channel 0.
                                            If CopyRestoreItemConfig And DestIoChanInfo IsNot Nothing Then
                                                If DestIoChanInfo.InputConfig <> InputConfig Then
                                                    DestIoChanInfo.InputConfig = InputConfig
                                                    DestIoChanInfo.Channel = If(DestBaseIndex < DestNumChannels, DestBaseIndex, 0)
                                                    CopyDev = True
                                                    CopyHWChanged = True
                                                End If
                                                ' A channel left with configuration 255 is never
                                                ' left supervised, even when supervision came from
                                                ' the source.
                                                If (DestIoChanInfo.InputConfig = 255 And DestIoChanInfo.Supervised) Then
                                                    DestIoChanInfo.Supervised = False
                                                    CopyDev = True
                                                End If
                                            End If

                                            ' All field changes to the channel record are saved in
                                            ' a single AddEdit call, and only when at least one
                                            ' field changed.
                                            If CopyDev Then
                                                If ContinueCopy Then
                                                    If dbAccess.InputChannels_AddEdit(DestIoChanInfo) = False Then
                                                        ContinueCopy = False
                                                    Else
                                                        DestChanged = True
                                                    End If
                                                End If
                                                If ContinueCopy Then
                                                    If CopyHWChanged And (DestConfigStyle = InputConfigStyles.MultiConfig) Then
                                                        'if config is both copied and restored, changed the chan number now
                                                        If dbAccess.Inputs_SetMultiChannels(DestMacNum, DestBaseIndex, DestIoChanInfo.Channel) = False Then
                                                            ContinueCopy = False
                                                        End If
                                                    End If

                                                End If

                                            End If
                                        End If

                                        'copy all other items only if config and its details are restored
                                        If ContinueCopy AndAlso CopyRestoreItemConfig Then

                                            ' When a configuration change reached the device, the
                                            ' inputs are resynchronised first. MultiConfig passes
                                            ' its base index, and SingleConfig passes -1.
                                            If CopyHWChanged Then
                                                CopyDev = False
                                                Dim CfgBaseIndex As Integer = If(DestConfigStyle = InputConfigStyles.MultiConfig, DestBaseIndex, -1)
                                                If dbAccess.Inputs_SynchConfiguration(DestMacNum, DestFeatureSet, CfgBaseIndex, CopyDev) = False Then
                                                    ContinueCopy = False
                                                ElseIf CopyDev Then
                                                    DestChanged = True
                                                End If
                                            End If

                                            If ContinueCopy AndAlso (NumInputs > 0) Then
                                                ' Each source input is copied to the input with the
                                                ' same zero-based index on the destination channel.
                                                ' A missing source entry or a failed copy stops the
                                                ' loop and fails the destination.
                                                For CopyInputNum = 1 To NumInputs
                                                    CopyDev = False
                                                    SingleCompleted = False

                                                    SourceInput = Nothing
                                                    AudioGroups = Nothing
                                                    InputIndex = CopyInputNum - 1
                                                    If SourceIOs.TryGetValue(InputIndex, SourceInput) = False Then
                                                        ContinueCopy = False
                                                        Exit For
                                                    Else
                                                        ' A row-less item describing one destination input.
                                                        ' Its empty ItemKey keeps it out of list updates.
                                                        Dim TmpDestItem As New CopyDestItem
                                                        TmpDestItem.ItemKey = ""
                                                        TmpDestItem.MacNum = DestMacNum
                                                        TmpDestItem.BaseIndex = DestBaseIndex
                                                        TmpDestItem.ItemNum = InputIndex
                                                        TmpDestItem.DevType = DestDevType
                                                        TmpDestItem.NumChannels = DestNumChannels
                                                        TmpDestItem.InputConfig = InputConfig
                                                        TmpDestItem.CardType = 1
                                                        TmpDestItem.TimeRev = ""
                                                        TmpDestItem.VersObj = DestVersObj

                                                        If dbAccess.Inputs_CopySettings(SourceInput, TmpDestItem, DestFeatureSet, CopyRestoreItemList, False, CopyDev, _
                                                                                        CopyRestoreItems, DestInputFunction, SingleCompleted) = False Then
                                                            ContinueCopy = False
                                                            Exit For
                                                        Else
                                                            If CopyDev Then
                                                                DestChanged = True
                                                            End If
                                                            ' The completion flag returned by the per-input copy
                                                            ' is what marks this destination as Incomplete.
                                                            If SingleCompleted Then
                                                                ItemIncomplete = True
                                                            End If
                                                        End If

                                                        If SourceInput.InputFunction = InputFuncsStnd.GroupSelect Then
                                                            CopyDev = False
                                                            ' Inputs with no cached groups leave AudioGroups as
                                                            ' Nothing, so the group-select step only clears the
                                                            ' destination's existing selections.
                                                            CopyGroupSelectParam.TryGetValue(InputIndex, AudioGroups)
                                                            If CopyInputGroupSelect(TmpDestItem, AudioGroups, _
                                                                                    CopyDestGroupSelectScopeCache, CopyDev) = False Then
                                                                ContinueCopy = False
                                                            ElseIf CopyDev Then
                                                                DestChanged = True
                                                            End If
                                                        End If

                                                    End If
                                                Next
                                            End If

                                            If ContinueCopy Then
                                                Dim CfgBaseIndex As Integer = If(DestConfigStyle = InputConfigStyles.MultiConfig, DestBaseIndex, -1)

                                                ' The external supervision list and lockdown data
                                                ' are synchronised after all per-input changes,
                                                ' inside the same transaction.
                                                If dbAccess.ExtSuperList_Synchronize(DestMacNum, CfgBaseIndex) = False Then
                                                    ContinueCopy = False
                                                End If
                                            End If

                                            If ContinueCopy AndAlso (dbAccess.Lockdown_Synchronize(DestMacNum) = False) Then
                                                ContinueCopy = False
                                            End If

                                        End If

                                        ' The box is flagged for update inside the transaction
                                        ' only when some step changed it.
                                        If ContinueCopy Then
                                            If DestChanged Then
                                                If dbAccess.Boxes_SetUpdateRequired(True, DestMacNum) = False Then
                                                    ContinueCopy = False
                                                End If
                                            End If
                                        End If

                                        ' A failed commit, like any failed step, leaves ItemCopied
                                        ' False, and the Finally block reports Failed.
                                        If ContinueCopy = False Then
                                            dbAccess.Transaction_Rollback()
                                        ElseIf dbAccess.Transaction_Commit = False Then
                                            ContinueCopy = False
                                        Else

                                            TransErrMessage = ""
                                            ItemCopied = True

                                            If ItemIncomplete Then OperationIncomplete = True

                                            ' The list column shows the copied configuration's
                                            ' description, so it is refreshed only when
                                            ' configuration was copied. The old text is kept in
                                            ' RestoreData.
                                            If CopyRestoreItemConfig And (Me.InputDataCol >= 0) And Not String.IsNullOrWhiteSpace(InputConfigDesc) Then
                                                Dim CurListItem As ListViewItem = m_ListTracker.GetItem(DestItem.ItemKey)
                                                If Not CurListItem Is Nothing Then

                                                    Dim CurrDesc As String = CurListItem.SubItems(Me.InputDataCol).Text

                                                    If StrComp(CurrDesc, InputConfigDesc, CompareMethod.Binary) <> 0 Then
                                                        RestoreData.Values.Add(DestItem.ItemKey, CurrDesc)
                                                        UpdateItemDesc(CurListItem, Me.InputDataCol, InputConfigDesc)
                                                    End If

                                                End If
                                            End If

                                        End If
                                    End If
                                End If

                            End If

                        Catch ex As Exception
                            ' The exception is confined to this destination. Its transaction is
                            ' rolled back and the loop continues with the next destination.
                            ContinueCopy = False
                            Call dbAccess.Transaction_Rollback(TransErrMessage)
                            Call ValTrace.WriteLine(ex.ToString)

                        Finally
                            ' Same reporting order as CopyInputSingle: a non-empty key gets
                            ' Failed, Incomplete or Success, and only Success keys reach
                            ' SuccessItems.
                            If Len(DestItem.ItemKey) > 0 Then
                                If Not ItemCopied Then
                                    OperationFailed = True
                                    UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                                Else
                                    If ItemIncomplete Then
                                        OperationIncomplete = True
                                        UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)
                                    Else
                                        SuccessItems.Add(DestItem.ItemKey)
                                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                                    End If
                                End If
                            End If
                        End Try
                    Next
                End If

            End If

        Catch ex As Exception
            ' Unlike CopyInputSingle, the outer handler does not return here. It falls through to
            ' the shared result logic below.
            OperationFailed = True
            Call ValTrace.WriteLine(ex.ToString)
        End Try

        ' Reached on every path. Incomplete outranks Failed, so an earlier incomplete destination
        ' still yields Incomplete after an exception.
        If OperationIncomplete Then
            Return CopyResults.Incomplete
        ElseIf OperationFailed Then
            Return CopyResults.Failed
        Else
            Return CopyResults.Success
        End If

    End Function
#End Region

End Class
