Imports VIP102BTool.modVIPTool
Imports VIP102BTool.clsCRC32
Imports Nortavio.LogWriters
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VIP102BTool.clsConvBytes
Imports VoipDeviceInfo.VCSDevice
Imports VoipDeviceInfo.F7DDevice
Imports VoipDeviceInfo.Limits
Imports VIP102BTool.clsImportMaps
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.GlobalEnums
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo.VCSDevice.VCSDeviceInfo

Partial Friend Class clsFileReader


#Region "Read Database File"

#Region "Base Read Functions"

    ''' <summary>
    ''' Builds channel records for devices with serial cards by walking each card slot and its port
    ''' range. Returns False when card placement info is missing, a lookup, file read or write
    ''' fails, or an exception is raised.
    ''' </summary>
    Private Function ReadBaseSerialChannels(ByRef ReadVals As clsReadVals) As Boolean

        Dim IsOk As Boolean
        Dim ChanNum As Integer
        Dim CardNum As Integer
        Dim CardTypeNum As Integer
        Dim CardInfo As VCSDevice.CardItem
        Dim CardChan As Integer
        Dim ChanIndex As Integer
        Dim MinChanNum As Integer
        Dim MaxChanNum As Integer
        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim dbItem As dbChannel = Nothing
        Dim SerCards As List(Of Integer) = Nothing
        Dim dbList As List(Of dbChannel)
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim MyChanItems As Dictionary(Of Integer, dbChannel) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            ' NeedsUpdate was cleared above and this function never sets it, so it always reports
            ' no update.
            MacNum = ReadVals.MacNum

            With DEVINFO(DevType)

                'only if there are serial cards
                If .HasSerialCards Then

                    'make sure we have card placement info
                    If .CardInfo Is Nothing Then
                        ' Without card placement info there is no way to tell which ports exist,
                        ' so the read is reported as failed rather than skipped.
                        ReadOk = False

                    Else
                        'create list for loaded numbers
                        LoadedNums = New HashSet(Of Integer)

                        'create list to hold New values
                        dbList = New List(Of dbChannel)

                        'get list of loaded channel numbers
                        If ReadOk Then
                            If ReadVals.MissingOnly Then
                                ' The set is only filled on a missing-only read. Left empty, it
                                ' makes every channel count as not loaded, so all of them are
                                ' rebuilt.
                                If Not dbAccess.Channels_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                            End If
                        End If

                        'get serial card list
                        If ReadOk Then
                            ' SerCards is indexed by slot number and holds the card type fitted in
                            ' that slot; clsPortInfo.PortType.None marks an empty slot.
                            If Not dbAccess.SerialCards_GetConfig(MacNum, DevType, SerCards) Then ReadOk = False
                        End If

                        '*************************************************************************************
                        '*** Read all values from the file, irresecptive of loaded items or new items
                        '*************************************************************************************
                        If ReadOk Then
                            ' The whole file section is read regardless of MissingOnly. Filtering
                            ' against LoadedNums and the card layout happens in the slot loop
                            ' below.
                            If Not ReadMultiSerialChannels(ReadVals, SerCards, LoadedNums, MyChanItems) Then
                                ReadOk = False
                            End If
                        End If

                        '*************************************************************************************
                        '*** Step through card placements to see which items we are supposed to have
                        '*************************************************************************************

                        'make sure we have a list
                        If ReadOk Then
                            If SerCards.Count > 0 Then

                                'loop through all cards
                                For CardNum = 0 To SerCards.Count - 1

                                    'get the card type
                                    CardTypeNum = SerCards(CardNum)

                                    'see if not an empty slot
                                    If CardTypeNum <> CardTypes.None Then

                                        'get first and last port numbers
                                        MinChanNum = VCSCardInfo.GetMinPort(CardNum)
                                        ' Port numbers run across the whole device, and each slot
                                        ' owns the range from its first to its last port. Example:
                                        ' if this slot spans ports 8 to 15, channel 11 is index 3
                                        ' on the card when HasStation is checked below.
                                        MaxChanNum = VCSCardInfo.GetMaxPort(CardNum)

                                        'get the card function info
                                        CardInfo = .CardInfo.GetItem(CardTypeNum)

                                        'loop through all channel numbers on this card
                                        For ChanNum = MinChanNum To MaxChanNum

                                            'make sure we need to read this channel
                                            If Not LoadedNums.Contains(ChanNum) Then

                                                'if no card info then file contains all channels for all card slots
                                                'if there is card info then make sure this is a valid channel
                                                If CardInfo Is Nothing Then
                                                    'set information from file
                                                    If MyChanItems.ContainsKey(ChanNum) Then
                                                        ' With no card definition for this card type, only
                                                        ' channels found in the file are added; a port
                                                        ' missing from the file gets no record.
                                                        dbList.Add(MyChanItems(ChanNum))
                                                    End If

                                                Else

                                                    'get the channel index
                                                    ChanIndex = ChanNum - MinChanNum

                                                    'see if this channel is valid for this card
                                                    If CardInfo.HasStation(ChanIndex) Then

                                                        'set information from file
                                                        If MyChanItems.ContainsKey(ChanNum) Then
                                                            dbList.Add(MyChanItems(ChanNum))
                                                        Else
                                                            'create New item and initialize to defaults for this type
                                                            dbItem = New dbChannel
                                                            ' A valid station that is absent from the file still
                                                            ' gets a record initialised with the device type's
                                                            ' defaults, so the database ends up with every
                                                            ' station the card provides.
                                                            InitDefaults(dbItem, DevType)

                                                            dbItem.MacNum = MacNum
                                                            dbItem.Channel = ChanNum

                                                            dbList.Add(dbItem)
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        Next

                                    End If
                                Next
                            End If
                        End If

                        'write values to the database
                        If ReadOk Then
                            If ReadVals.ChangeDB Then
                                ' Nothing is written unless ChangeDB is set; the list is still
                                ' built, so the file read is checked either way.
                                If Not dbAccess.Channels_Add(dbList) Then
                                    ReadOk = False
                                End If
                            End If
                        End If

                    End If

                End If

            End With

            'return result
            Return ReadOk

        Catch ex As Exception
            ' Exceptions are only traced and turned into False. Nothing here undoes writes made
            ' before the exception.
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Uses the same slot walk as the serial channel read, applied to inputs, plus hunt groups when
    ''' the device uses them. New inputs take their defaults from the device's default input
    ''' function rather than from the device type.
    ''' </summary>
    Private Function ReadBaseSerialInputs(ByRef ReadVals As clsReadVals) As Boolean

        Dim IsOk As Boolean
        Dim InputNum As Integer
        Dim CardNum As Integer
        Dim CardTypeNum As Integer
        Dim CardInfo As VCSDevice.CardItem
        Dim CardInput As Integer
        Dim MinInputNum As Integer
        Dim MaxInputNum As Integer
        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim bIsLoaded As Boolean
        Dim dbInType As Integer
        Dim ReadDone As Boolean
        Dim bUseHuntGroups As Boolean
        Dim dbHunt As dbHuntGroup
        Dim dbItem As dbInput = Nothing
        Dim SerCards As List(Of Integer) = Nothing
        Dim dbInputs As List(Of dbInput)
        Dim dbHunts As List(Of dbHuntGroup)
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim MyInputItems As Dictionary(Of Integer, dbInput) = Nothing
        Dim MyHuntItems As Dictionary(Of Integer, List(Of dbHuntGroup)) = Nothing
        Dim myHunts As List(Of dbHuntGroup)

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            With DEVINFO(DevType)

                'only if there are serial cards
                If .HasSerialCards Then

                    'make sure we have card placement info
                    If .CardInfo Is Nothing Then
                        ReadOk = False

                    Else

                        'get default input config info
                        bUseHuntGroups = .UseHuntGroups
                        dbInType = .InputFuncDefault

                        'create list for loaded numbers
                        LoadedNums = New HashSet(Of Integer)

                        'create list to hold New values
                        dbInputs = New List(Of dbInput)
                        dbHunts = New List(Of dbHuntGroup)

                        'get list of loaded Input numbers
                        If ReadOk Then
                            If ReadVals.MissingOnly Then
                                If Not dbAccess.Inputs_GetLoadedNums(MacNum, 0, LoadedNums) Then ReadOk = False
                            End If
                        End If

                        'get serial card list
                        If ReadOk Then
                            If Not dbAccess.SerialCards_GetConfig(MacNum, DevType, SerCards) Then ReadOk = False
                        End If

                        '*************************************************************************************
                        '*** Read all values from the file, irresecptive of loaded items or New items
                        '*************************************************************************************
                        If ReadOk Then
                            ' This reads every input from the file and, keyed by input number, its
                            ' list of hunt groups.
                            If Not ReadMultiSerialInputs(ReadVals, LoadedNums, MyInputItems, MyHuntItems) Then
                                ReadOk = False
                            End If
                        End If

                        '*************************************************************************************
                        '*** Step through card placements to see which items we are supposed to have
                        '*************************************************************************************

                        'make sure we have a list
                        If ReadOk Then
                            If SerCards.Count > 0 Then

                                'loop through all cards
                                For CardNum = 0 To SerCards.Count - 1

                                    'get the card type
                                    CardTypeNum = SerCards(CardNum)

                                    'see if not an empty slot
                                    If CardTypeNum <> CardTypes.None Then

                                        'get first and last port numbers
                                        MinInputNum = VCSCardInfo.GetMinPort(CardNum)
                                        MaxInputNum = VCSCardInfo.GetMaxPort(CardNum)

                                        'get the card function info
                                        CardInfo = .CardInfo.GetItem(CardTypeNum)

                                        'loop through all input numbers on this card
                                        For InputNum = MinInputNum To MaxInputNum

                                            'set flag
                                            bIsLoaded = False

                                            'make sure we need to read this Input
                                            If Not LoadedNums.Contains(InputNum) Then

                                                'if no card info then file contains all inputs for all card slots
                                                'if there is card info then make sure this is a valid Input
                                                If CardInfo Is Nothing Then

                                                    'set information from file
                                                    If MyInputItems.ContainsKey(InputNum) Then
                                                        dbInputs.Add(MyInputItems(InputNum))
                                                        ' This marks inputs that came from the file. Only
                                                        ' these pick up hunt groups below; inputs created
                                                        ' with defaults get none.
                                                        bIsLoaded = True
                                                    End If

                                                Else

                                                    'get the Input index
                                                    CardInput = InputNum - MinInputNum

                                                    'see if this Input is valid for this card
                                                    If CardInfo.HasInput(CardInput) Then

                                                        'set information from file
                                                        If MyInputItems.ContainsKey(InputNum) Then
                                                            dbInputs.Add(MyInputItems(InputNum))
                                                            bIsLoaded = True
                                                        Else
                                                            'create New item and initialize to defaults for this type
                                                            dbItem = New dbInput
                                                            InitDefaults(dbItem, dbInType)
                                                            dbItem.MacNum = MacNum
                                                            dbItem.InputNum = InputNum

                                                            dbItem.RestoreAutoLink(dbInType)

                                                            dbInputs.Add(dbItem)
                                                        End If

                                                    End If

                                                End If

                                                'if need to read hunt groups then do it
                                                If bIsLoaded And bUseHuntGroups Then
                                                    ' Both the dictionary and the list for one input can
                                                    ' be Nothing; either case is skipped without error.
                                                    If Not MyHuntItems Is Nothing Then
                                                        If MyHuntItems.ContainsKey(InputNum) Then

                                                            myHunts = MyHuntItems(InputNum)

                                                            If Not myHunts Is Nothing Then

                                                                For Each dbHunt In myHunts
                                                                    dbHunts.Add(dbHunt)
                                                                Next

                                                            End If

                                                        End If
                                                    End If
                                                End If

                                            End If

                                        Next

                                    End If
                                Next
                            End If
                        End If

                        'write values to the database
                        If ReadOk Then
                            If ReadVals.ChangeDB Then

                                'add Input definitions
                                If Not dbAccess.Inputs_Add(dbInputs) Then
                                    ReadOk = False

                                Else

                                    'save hunt group defs
                                    If bUseHuntGroups Then
                                        ' Hunt groups are written only after the inputs were added
                                        ' successfully.
                                        If Not dbAccess.HuntGroups_Add(dbHunts) Then ReadOk = False
                                    End If

                                End If

                            End If
                        End If

                    End If

                End If

            End With

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' For devices without serial cards, this reads the channels from 0 to Channels - 1 that are
    ''' not loaded yet. It returns True without doing anything when the device has no channels, uses
    ''' serial cards, or has every needed channel loaded.
    ''' </summary>
    Private Function ReadBaseChannels(ByRef ReadVals As clsReadVals) As Boolean

        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim DevVers As Version
        Dim DevChannels As Integer
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As List(Of Integer) = Nothing
        Dim ChanItems As List(Of dbChannel) = Nothing
        Dim ChanNum As Integer

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj
            DevChannels = ReadVals.Channels

            'if not using serial cards and there are channels then do this
            If DevChannels > 0 _
            AndAlso Not DEVINFO(DevType).HasSerialCards Then

                'create list for loaded numbers
                LoadedNums = New HashSet(Of Integer)

                'create list for new items
                dbList = New List(Of Integer)

                'get loaded nums
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.Channels_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                    End If
                End If

                'get items to read in
                If ReadOk Then
                    If DEVINFO(DevType).Use848Values _
                    Or DEVINFO(DevType).UseSchedInfo Then
                        'for these devices it's channel == 0 only
                        If Not LoadedNums.Contains(0) Then dbList.Add(0)

                    Else
                        'get all channel numbers not loaded
                        For ChanNum = 0 To DevChannels - 1
                            If Not LoadedNums.Contains(ChanNum) Then dbList.Add(ChanNum)
                        Next

                    End If
                End If

                'make sure we have something to do
                If dbList.Count > 0 Then

                    'read in the items
                    If ReadOk Then
                        ' dbList stays empty when the loaded-number lookup fails, so a failure
                        ' there skips all reading. The analogue and scheduler readers are not
                        ' given dbList; only the standard reader is told which channel numbers to
                        ' read.
                        If DEVINFO(DevType).Use848Values Then
                            'read in Analog items from the file
                            If Not ReadMulti848Channels(ReadVals, ChanItems) Then ReadOk = False

                        ElseIf DEVINFO(DevType).UseSchedInfo Then
                            'read in Scheduler items from the file
                            If Not ReadMultiSchedChannels(ReadVals, ChanItems) Then ReadOk = False

                        Else
                            'read the items from the file
                            If Not ReadMultiStndChannels(ReadVals, ChanItems, dbList) Then ReadOk = False

                        End If
                    End If

                    'write values to the database
                    If ReadVals.ChangeDB Then

                        'write result
                        If ReadOk Then
                            If Not dbAccess.Channels_Add(ChanItems) Then ReadOk = False
                        End If

                        'fix any boxes with numbers above this device's range
                        'so that it uses the majority box type
                        If ReadOk Then
                            ' This runs only after the channel write succeeded.
                            If Not dbAccess.Boxes_SyncOneWayGlobal(MacNum, DevType, DevVers) Then ReadOk = False
                        End If

                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads combo-style input channels and inputs when the feature exists for this feature set and
    ''' firmware version. An input count or channel count of zero skips everything and returns True.
    ''' </summary>
    Private Function ReadBaseComboInputs(ByRef ReadVals As clsReadVals) As Boolean

        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim InCount As Integer
        Dim ChanCount As Integer
        Dim ReadOk As Boolean
        Dim DoRead, ChangedInpChans As Boolean
        Dim DevVers As Version
        Dim FeatSet As FeatureSet
        Dim chanNums(,) As Boolean = Nothing
        Dim chanFlags() As Boolean = Nothing
        Dim dbInputs As List(Of dbInput) = Nothing
        Dim dbInpChans As List(Of dbInputChannel) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            InCount = ReadVals.Inputs
            ChanCount = ReadVals.InputChannels
            DevVers = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            'if combo input config and available on this device
            'then do this
            If DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, DevVers) _
            And InCount > 0 And ChanCount > 0 Then

                'make space for values
                ReDim chanFlags(ChanCount - 1)
                ' The arrays hold one flag per input channel and one per input on each channel.
                ' Example: 2 input channels and 8 inputs give chanFlags(0 To 1) and chanNums(0 To
                ' 1, 0 To 7), which is 16 input flags.
                ReDim chanNums(ChanCount - 1, InCount - 1)

                '****************************************************
                '*** WARNING: loading the flags must happen before
                '*** loading the values. if the channels aren't loaded
                '*** yet then they won't exist to set configure values
                '****************************************************
                'get all not-loaded flags
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.InputChannels_GetLoadedFlags(MacNum, ChanCount, chanFlags) Then
                            ReadOk = False
                        End If
                    End If
                End If

                'get loaded values
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.Inputs_GetLoadedFlags(MacNum, ChanCount, InCount, chanNums) Then
                            ReadOk = False
                        End If
                    End If
                End If

                '*************************************************************************************
                '*** Step through values to see which items we need to have
                '*************************************************************************************
                'make sure we have something to do
                If ReadOk Then

                    'see if a single input channel value needs updating
                    Dim bChanloaded = chanFlags.Contains(False)
                    ' This is True when at least one input channel is not marked loaded. On a full
                    ' read chanFlags and chanNums are never filled, so every element is False and
                    ' a read always happens.
                    DoRead = bChanloaded = True

                    'if input channels don't need updating then see if any inputs need to be updated
                    If Not DoRead Then
                        ' For Each walks every element of the two-dimensional array. One unloaded
                        ' input on any channel is enough to read the whole set from the file.
                        For Each NumLoaded In chanNums
                            If Not CBool(NumLoaded) Then
                                DoRead = True
                                Exit For
                            End If
                        Next
                    End If

                    'if we need to read the values in then do this
                    If DoRead Then

                        'put current values into table
                        If Not ReadMultiComboInputs(ReadVals, dbInpChans, dbInputs, chanFlags, chanNums) Then

                            'error
                            ReadOk = False

                        ElseIf ReadVals.ChangeDB Then
                            'write values to the database
                            'only if we read them from file
                            'this prevents us from writing messed up numbering

                            'write input channel definitions
                            If ReadOk Then
                                ' Input channels are written before inputs, and the configuration
                                ' is checked last. Writes happen only when the file read
                                ' succeeded.
                                If Not dbAccess.InputChannels_Add(dbInpChans) Then ReadOk = False
                            End If

                            'write combo input definitions
                            If ReadOk Then
                                If Not dbAccess.Inputs_Add(dbInputs) Then ReadOk = False
                            End If

                            'check configuration
                            If ReadOk Then

                                'check inputs and channels
                                If Not dbAccess.Inputs_SynchConfiguration(MacNum, FeatSet, ChangedInpChans) Then
                                    ReadOk = False

                                ElseIf ChangedInpChans Then
                                    ' This is reported back through ReadVals. Each ReadBase
                                    ' function clears NeedsUpdate at its start, so the caller has
                                    ' to check it after every call.
                                    ReadVals.NeedsUpdate = True

                                End If

                            End If

                        End If

                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            ' Assigning to the function name sets the return value, so an exception returns False.
            ReadBaseComboInputs = False
            Trace.WriteLine(ex.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Reads standard-style inputs, and input channels where the firmware uses them. This applies
    ''' only when combo input configuration is off, the input style is Standard and the input state is
    ''' not IgnoreMain; in every other case it returns True.
    ''' </summary>
    Private Function ReadBaseStndInputs(ByRef ReadVals As clsReadVals) As Boolean

        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim InCount As Integer
        Dim ChanCount As Integer
        Dim ReadOk As Boolean
        Dim DoRead, ChangedInpChans As Boolean
        Dim DevVers As Version
        Dim FeatSet As FeatureSet
        Dim UseInpChan As Boolean
        Dim ComboInputs As Boolean
        Dim CheckInputConfig As Boolean
        Dim chanNums(,) As Boolean = Nothing
        Dim chanFlags() As Boolean = Nothing
        Dim dbInputs As List(Of dbInput) = Nothing
        Dim dbInputChans As List(Of dbInputChannel) = Nothing
        Dim dbGroupSels As List(Of dbGroupSelect) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            InCount = ReadVals.Inputs
            DevVers = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            'set based firmware version
            UseInpChan = DEVINFO(DevType).UseInputChannels(FeatSet, DevVers)
            ComboInputs = DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, DevVers)

            If DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, DevVers) Then
                ' The alternate input configuration uses the device's channel count but never less
                ' than 1; otherwise there is a single channel. Example: InputChannels of 0 gives
                ' ChanCount 1, so the arrays below always have at least one row and the ChanCount
                ' > 0 test always passes.
                ChanCount = Math.Max(ReadVals.InputChannels, 1)
            Else
                ChanCount = 1
            End If

            'if combo input config not active then do this
            'and Stnd input config, no fixed bi-direction
            If InCount > 0 And ChanCount > 0 _
            And Not ComboInputs _
            AndAlso DEVINFO(DevType).InputStyle = InputStyles.Standard _
            AndAlso DEVINFO(DevType).InputState <> InputStates.IgnoreMain Then

                'make space for Inputs
                ReDim chanFlags(ChanCount - 1)
                ReDim chanNums(ChanCount - 1, InCount - 1)

                '****************************************************
                '*** WARNING: loading the flags must happen before
                '*** loading the values. if the channels aren't loaded
                '*** yet then they won't exist to set configure values
                '****************************************************

                'get all not-loaded flags
                If ReadOk Then
                    If UseInpChan And ReadVals.MissingOnly Then
                        If Not dbAccess.InputChannels_GetLoadedFlags(MacNum, ChanCount, chanFlags) Then
                            ReadOk = False
                        End If
                    End If
                End If

                'get loaded values
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.Inputs_GetLoadedFlags(MacNum, ChanCount, InCount, chanNums) Then
                            ReadOk = False
                        End If
                    End If
                End If

                '*************************************************************************************
                '*** Step through values to see which items we need to have
                '*************************************************************************************

                'make sure we have something to do
                If ReadOk Then

                    'see if a single input channel value needs updating
                    Dim bChanloaded = chanFlags.Contains(False)
                    ' Comparison binds before And, so this reads as UseInpChan And (bChanloaded =
                    ' True). Unloaded channel flags only force a read when the device uses input
                    ' channels. Otherwise chanFlags was never filled, stays all False, and is
                    ' ignored here.
                    DoRead = UseInpChan And bChanloaded = True

                    'if input channels don't need updating then see if any inputs need to be updated
                    If Not DoRead Then
                        For Each NumLoaded In chanNums
                            If Not CBool(NumLoaded) Then
                                DoRead = True
                                Exit For
                            End If
                        Next
                    End If

                End If

                ' DoRead keeps its default of False when either loaded-flag lookup fails, so a
                ' failed lookup skips all reading and writing and the function returns False.
                If DoRead Then
                    'put values into table
                    If Not ReadMultiStndInputs(ReadVals, dbInputs, dbGroupSels, chanNums) Then
                        'error
                        ReadOk = False

                    Else
                        If UseInpChan Then
                            If Not ReadMultiInputChannels(ReadVals, dbInputChans, chanFlags) Then ReadOk = False
                        End If

                        'write values to the database
                        If ReadVals.ChangeDB Then

                            'write input channel definitions
                            If ReadOk And UseInpChan Then
                                ' Input channels go in before the inputs, in the same order as the
                                ' combo path.
                                If Not dbAccess.InputChannels_Add(dbInputChans) Then ReadOk = False
                            End If

                            'write Input definitions
                            If ReadOk Then
                                If Not dbAccess.Inputs_Add(dbInputs) Then ReadOk = False
                            End If

                            'write group select
                            If ReadOk Then
                                If Not ReadVals.MissingOnly Then
                                    ' Group selections are replaced only on a full read; a
                                    ' missing-only read leaves the existing ones in place.
                                    If Not dbAccess.GroupSelect_Add(dbGroupSels) Then ReadOk = False
                                End If
                            End If

                            'check configuration
                            If ReadOk Then

                                'check inputs and channels
                                If Not dbAccess.Inputs_SynchConfiguration(MacNum, FeatSet, ChangedInpChans) Then
                                    ReadOk = False

                                ElseIf ChangedInpChans Then
                                    ReadVals.NeedsUpdate = True

                                End If

                                'check that inputs with Force are set and groups are valid reset if not for this version
                                If Not dbAccess.Inputs_SynchFunctions(MacNum) Then
                                    ' This check runs whenever the block is reached, even if the
                                    ' configuration check above set ReadOk to False; ReadOk then
                                    ' stays False.
                                    ReadOk = False
                                End If

                            End If

                        End If

                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            ReadBaseStndInputs = False
            Trace.WriteLine(ex.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Reads hybrid-style inputs from 0 to Inputs - 1 that are not loaded yet. This happens only
    ''' when combo input configuration is off and the input state is not IgnoreMain. SetConfig passes the
    ''' device's input style on to the reader.
    ''' </summary>
    Private Function ReadBaseHybridInputs(ByRef ReadVals As clsReadVals) As Boolean

        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim InCount As Integer
        Dim ReadOk As Boolean
        Dim DevVers As Version
        Dim FeatSet As FeatureSet
        Dim ComboInputs As Boolean
        Dim SetConfig As InputStyles
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As List(Of Integer) = Nothing
        Dim IntItems As List(Of dbHybridInput) = Nothing
        Dim ChanNum As Integer

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            InCount = ReadVals.Inputs
            DevVers = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            'if combo input config not active then do this
            'and Hybrid input config
            ComboInputs = DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, DevVers)

            If InCount > 0 And Not ComboInputs Then

                SetConfig = DEVINFO(DevType).InputStyle
                If IsHybridInput(SetConfig) _
                AndAlso DEVINFO(DevType).InputState <> InputStates.IgnoreMain Then

                    'create list for loaded numbers
                    LoadedNums = New HashSet(Of Integer)

                    'create list for New items
                    dbList = New List(Of Integer)

                    'get list of loaded Input numbers
                    If ReadOk Then
                        If ReadVals.MissingOnly Then
                            If Not dbAccess.HybridInputs_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                        End If
                    End If

                    'get list of numbers to read in
                    If ReadOk Then

                        'get all channel numbers in not-loaded list
                        For ChanNum = 0 To InCount - 1
                            If Not LoadedNums.Contains(ChanNum) Then dbList.Add(ChanNum)
                        Next
                    End If

                    'read in the items
                    If ReadOk Then
                        If dbList.Count > 0 Then
                            If Not ReadMultiHybridInputs(ReadVals, IntItems, dbList, SetConfig) Then ReadOk = False

                            'write values to the database
                            If ReadVals.ChangeDB Then
                                If ReadOk Then
                                    ' A failed file read still reaches this block, but ReadOk
                                    ' prevents the write.
                                    If Not dbAccess.HybridInputs_Add(IntItems) Then ReadOk = False
                                End If
                            End If

                        End If
                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            ReadBaseHybridInputs = False
            Trace.WriteLine(ex.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Aux inputs are stored as CodeMisc rows of type AuxInput, numbered from 0 to AuxInputs - 1.
    ''' </summary>
    Private Function ReadBaseAuxInputs(ByRef ReadVals As clsReadVals) As Boolean

        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim AuxInCount As Integer
        Dim AuxInNum As Integer
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As List(Of Integer) = Nothing
        Dim AuxInItems As List(Of dbCodeMisc) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            AuxInCount = ReadVals.AuxInputs

            'if that are aux inputs then do this
            If AuxInCount > 0 Then

                'create list for loaded numbers
                LoadedNums = New HashSet(Of Integer)

                'create list for New items
                dbList = New List(Of Integer)

                'get list of loaded AuxInput numbers
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.CodeMisc_GetLoadedNums(MacNum, DeviceEnums.CodeListItemTypes.AuxInput, LoadedNums) Then ReadOk = False
                    End If
                End If

                'get list of numbers to read in
                If ReadOk Then

                    'get not loaded AuxInput numbers
                    For AuxInNum = 0 To AuxInCount - 1
                        If Not LoadedNums.Contains(AuxInNum) Then dbList.Add(AuxInNum)
                    Next
                End If

                'read in the items
                If ReadOk Then
                    If dbList.Count > 0 Then
                        If Not ReadMultiAuxInputs(ReadVals, AuxInItems, dbList) Then ReadOk = False

                        'write values to the database
                        If ReadVals.ChangeDB Then
                            If ReadOk Then
                                If Not dbAccess.CodeMisc_Add(AuxInItems) Then ReadOk = False
                            End If
                        End If

                    End If
                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Handles the standard and hybrid relay styles only. Any other style is left untouched and
    ''' returns True.
    ''' </summary>
    Private Function ReadBaseRelays(ByRef ReadVals As clsReadVals) As Boolean

        Dim RelayNum As Integer
        Dim ReadOk As Boolean
        Dim MacNum As String = ""
        Dim DevType As Integer
        Dim DevVers As Version
        Dim FeatSet As FeatureSet
        Dim RelayStyle As RelayStyles
        Dim RelayCount As Integer
        Dim IsHybrid As Boolean
        Dim IsStndStyle As Boolean
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As List(Of Integer) = Nothing
        Dim IntItems As List(Of dbRelay) = Nothing
        Dim SupItems As List(Of dbRelaySupervise) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            DevVers = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet
            RelayCount = ReadVals.Relays

            If RelayCount > 0 Then

                RelayStyle = DEVINFO(DevType).RelayStyle
                IsHybrid = IsHybridRelay(RelayStyle)
                IsStndStyle = (RelayStyle = RelayStyles.Standard)

                If IsStndStyle Or IsHybrid Then
                    'create list for loaded numbers
                    LoadedNums = New HashSet(Of Integer)

                    'create list for New items
                    dbList = New List(Of Integer)

                    'get list of loaded Relay numbers
                    If ReadOk Then
                        If ReadVals.MissingOnly Then
                            If Not dbAccess.Relays_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                        End If
                    End If

                    'get list of numbers to read in
                    If ReadOk Then

                        'get not loaded Relay numbers
                        For RelayNum = 0 To RelayCount - 1
                            If Not LoadedNums.Contains(RelayNum) Then dbList.Add(RelayNum)
                        Next
                    End If

                    'read in the items
                    If ReadOk Then
                        If dbList.Count > 0 Then

                            If IsStndStyle Then
                                ' Standard relays also produce supervise items; hybrid relays do
                                ' not.
                                If Not ReadMultiStndRelays(ReadVals, IntItems, SupItems, dbList) Then
                                    ReadOk = False
                                End If

                            ElseIf IsHybrid Then
                                If Not ReadMultiHybridRelays(ReadVals, IntItems, dbList, RelayStyle) Then
                                    ReadOk = False
                                End If

                            Else
                                ReadOk = False

                            End If

                            'write values to the database
                            If ReadOk And ReadVals.ChangeDB Then

                                If Not dbAccess.Relays_Add(IntItems) Then
                                    ReadOk = False

                                Else
                                    'write out supervise definitions
                                    'only if not major firmware change
                                    If Not ReadVals.MissingOnly Then
                                        ' Supervise definitions are replaced only on a full read
                                        ' of standard relays.
                                        If IsStndStyle Then
                                            'write supervise values
                                            If Not dbAccess.RelaySupervise_Add(SupItems) Then
                                                ReadOk = False
                                            End If
                                        End If
                                    End If

                                    'sync relay door unlock values
                                    'only use full read-in definitions
                                    If ReadOk And IsStndStyle Then
                                        ' A failed sync sets ReadOk to False. This runs for
                                        ' standard relays on both full and missing-only reads.
                                        If Not dbAccess.Relays_SynchDoorUnlockValues(MacNum, DevType, FeatSet, DevVers) Then ReadOk = False
                                    End If

                                End If

                            End If

                        End If
                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    Private Function ReadBaseVirtRelays(ByRef ReadVals As clsReadVals) As Boolean

        Dim ReadOk As Boolean
        Dim MacNum As String = ""
        Dim VirtCount As Integer
        Dim VirtNum As Integer
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As HashSet(Of Integer) = Nothing
        Dim VirtItems As List(Of dbVirtRelay) = Nothing
        Dim vCodes As dbVirtCode = Nothing
        Dim bCodesLoaded As Boolean

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            MacNum = ReadVals.MacNum
            VirtCount = ReadVals.VirtRelays

            'if there are virtual relays then do this
            If VirtCount > 0 Then

                'create list for loaded numbers
                LoadedNums = New HashSet(Of Integer)

                'create list for New items
                dbList = New HashSet(Of Integer)

                'get list of loaded virtual Relay numbers
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        'VirtCodes
                        If dbAccess.VirtCodes_GetItem(MacNum, vCodes) Then
                            ' A failed or empty lookup is not treated as an error. It leaves
                            ' bCodesLoaded False, so the codes are read and written again. On a
                            ' full read the lookup is skipped and the codes are always reloaded.
                            If Not vCodes Is Nothing Then bCodesLoaded = True
                        End If

                        'VirtRelays
                        If Not dbAccess.VirtRelays_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                    End If
                End If

                'get list of numbers to read in
                If ReadOk Then

                    'get not loaded Relay numbers
                    For VirtNum = 0 To VirtCount - 1
                        If Not LoadedNums.Contains(VirtNum) Then dbList.Add(VirtNum)
                    Next
                End If

                'read in the virtual relays if need to
                If ReadOk Then
                    ' The file is read when either the shared codes or any relay number is
                    ' missing, so VirtItems can come back empty when only the codes were needed.
                    If (Not bCodesLoaded) Or (dbList.Count > 0) Then

                        'read in new items
                        If Not ReadMultiVirtRelays(ReadVals, vCodes, VirtItems, dbList) Then
                            ReadOk = False

                        ElseIf ReadVals.ChangeDB Then

                            'write values to the database
                            If ReadOk Then

                                'add virtual codes once
                                If Not bCodesLoaded Then
                                    'set flags to write to itme
                                    If Not dbAccess.VirtCodes_AddEdit(vCodes) Then ReadOk = False
                                End If

                                'add virt relays 
                                If ReadOk Then
                                    ' This skips the relay write when only the codes had to be
                                    ' stored.
                                    If VirtItems.Count > 0 Then
                                        If Not dbAccess.VirtRelays_Add(VirtItems) Then ReadOk = False
                                    End If
                                End If

                            End If

                        End If

                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' UsedGroups is handed to the flasher reader unchanged.
    ''' </summary>
    Private Function ReadBaseFlashers(ByRef ReadVals As clsReadVals, ByVal UsedGroups As List(Of String)) As Boolean

        Dim FlasherNum As Integer
        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim MacNum As String = ""
        Dim FlasherCount As Integer
        Dim LoadedNums As HashSet(Of Integer) = Nothing
        Dim dbList As HashSet(Of Integer) = Nothing
        Dim dbItems As List(Of dbFlasher) = Nothing
        Dim dbGroups As List(Of dbFlashGroup) = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            FlasherCount = ReadVals.Flashers

            'if there are flashers then do this
            If FlasherCount > 0 Then

                'create list for loaded numbers
                LoadedNums = New HashSet(Of Integer)
                dbList = New HashSet(Of Integer)

                'get list of loaded Flasher numbers
                If ReadOk Then
                    If ReadVals.MissingOnly Then
                        If Not dbAccess.Flashers_GetLoadedNums(MacNum, LoadedNums) Then ReadOk = False
                    End If
                End If

                'get list of numbers to read in
                If ReadOk Then

                    'get not loaded Flasher numbers
                    For FlasherNum = 0 To FlasherCount - 1
                        If Not LoadedNums.Contains(FlasherNum) Then dbList.Add(FlasherNum)
                    Next
                End If

                'read in the items
                If ReadOk Then
                    If dbList.Count > 0 Then

                        If Not ReadMultiFlashers(ReadVals, dbItems, dbGroups, dbList, UsedGroups) Then
                            ReadOk = False

                        ElseIf ReadVals.ChangeDB Then

                            'write values to the database
                            If Not dbAccess.Flashers_Add(dbItems) Then
                                ReadOk = False

                            ElseIf Not ReadVals.MissingOnly Then

                                'add groups after the flashers are added only for a full replace
                                If Not dbAccess.FlashGroups_AddForMac(MacNum, True, dbGroups) Then
                                    ReadOk = False
                                End If

                            End If
                        End If
                    End If
                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' There is one LED control record per device, and support is checked against the firmware
    ''' version only. A full read always reloads it; a missing-only read loads it only when none
    ''' exists for this MacNum.
    ''' </summary>
    Private Function ReadBaseLedCtrl(ByRef ReadVals As clsReadVals) As Boolean

        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim DevVers As Version
        Dim MacNum As String = ""
        Dim DoLoad As Boolean
        Dim dbPanel As dbLedCtrl = Nothing

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj

            'if this device supports Led Control then...
            If DEVINFO(DevType).LedCtrl.HasFeature(DevVers) Then

                'reset
                DoLoad = False

                'see if MissingOnly then see if we need to load
                If Not ReadVals.MissingOnly Then
                    DoLoad = True

                Else
                    If Not dbAccess.LedCtrl_Exists(MacNum) Then DoLoad = True

                End If

                'if we need to load then do this
                If DoLoad Then

                    If Not ReadMultiLedCtrl(ReadVals, dbPanel) Then
                        ReadOk = False

                    Else
                        'write values to the database
                        If ReadVals.ChangeDB Then
                            If Not dbAccess.LedCtrl_Add(dbPanel) Then ReadOk = False
                        End If

                    End If

                End If

            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Scope definitions are loaded only on a full read; a missing-only read returns True without
    ''' touching them.
    ''' </summary>
    Private Function ReadBaseScopeDefs(ByRef ReadVals As clsReadVals) As Boolean

        Dim ReadOk As Boolean
        Dim DevType As Integer
        Dim DevVers As Version
        Dim MacNum As String = ""
        Dim NewItems As List(Of dbScopeItem) = Nothing
        Dim dbItemsOK As Boolean

        Try

            'start with an OK status
            ReadOk = True

            'assume no update
            ReadVals.NeedsUpdate = False

            'get relevant values
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            DevVers = ReadVals.VersObj

            'if this device supports scope definitions then...
            If Not ReadVals.MissingOnly Then
                If DEVINFO(DevType).ScopeDefs.HasFeature(DevVers) Then

                    'write values to the database
                    If Not ReadMultiScopeDefs(ReadVals, NewItems) Then
                        ReadOk = False

                    ElseIf ReadVals.ChangeDB Then
                        'remove any current items for this box and add new ones from file
                        If Not dbAccess.ScopeItems_AddForBoxOnLoad(MacNum, NewItems, dbItemsOK) Then
                            ReadOk = False
                        ElseIf dbItemsOK Then
                            ' When the add reports dbItemsOK, the caller is told through
                            ' NeedsUpdate.
                            ReadVals.NeedsUpdate = True
                        End If
                    End If

                End If
            End If

            'return result
            Return ReadOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

#End Region

#End Region

End Class
