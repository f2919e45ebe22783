' Copies selected settings from one source box, described by m_MacNum, m_DevType, m_FeatSet,
' m_VersObj and m_ItemNum, to a list of destination boxes, and reports a result for each
' destination through UpdateItemResult. CopyTime and CopyTLI both work in two phases: they load
' the source records once, then give each destination its own database transaction. In that
' transaction they write only what the destination's device type, version and feature set allow,
' mark the box as needing an update when a write reported a change, and then commit or roll back.
' m_StopPressed is checked before each destination and ends the loop. Both return Incomplete ahead
' of Failed ahead of Success. GetGroupMemberInfo loads a box's groups through a caller-owned cache
' and loads its member list on every call.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "Member Variables"
#End Region

#Region "Private Methods"
    '-------------------------------------------------------------------------------------
    'CopyTime - copy time settings
    '-------------------------------------------------------------------------------------
    Private Function CopyTime(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        ' Set when any destination ends Incomplete. It outranks Failed in the value returned, so
        ' one Incomplete destination among several Failed ones still gives Incomplete.
        Dim Incomp As Boolean
        ' Set by a failed source load, by a stop request, or by any destination that ends with
        ' Stop_Renamed set.
        Dim Failed As Boolean
        ' True whenever at least one item is selected. It gates all source loading and the
        ' per-destination transaction, so an empty selection writes nothing.
        Dim VipFeat As Boolean
        ' Per-destination failure flag. Once it is set, every later step for that destination is
        ' skipped, the transaction is rolled back and the destination is reported Failed.
        Dim Stop_Renamed As Boolean
        ' Per-destination flag that some write reported a change. It makes the code call
        ' Boxes_SetUpdateRequired inside the same transaction before the commit.
        Dim Update_Renamed As Boolean
        ' Set only when a stop is requested, so the Finally block records no result for the
        ' destination being abandoned.
        Dim Skip As Boolean
        ' When set without a failure, the destination is reported Incomplete. It is set when the
        ' time server may not be copied to that destination or when Signs_CopySettings returns
        ' NewICOpt.
        Dim ItemCount As Boolean
        ' Snapshot of whether every source load succeeded. When false, each destination is
        ' reported Failed without opening a transaction.
        Dim UpdateOK As Boolean
        ' Out flag shared by the database write calls, which set it when they changed data. It is
        ' reset to False before most calls so a value left by an earlier call is not counted
        ' again.
        Dim UpdateNow As Boolean
        ' Box number, device type and version of the destination being processed. They select its
        ' DEVINFO entry and its feature checks.
        Dim NextVipNum As String
        Dim NextVipType As Int32
        Dim NextVipVers As Version
        ' The destination's own DHCP flag, read fresh for each destination because Allow_Ntp_Order
        ' depends on it.
        Dim DHCP As Boolean
        ' Set by SignClockColor or SignClockFormat. It loads the source sign record and runs
        ' Signs_CopySettings for each destination that has Sign_Main.
        Dim FmtChanged As Boolean
        ' Set by every item other than NetTimeServer and the two sign clock items. It loads the
        ' source property record and the clock gateway record.
        Dim TimeProps As Boolean
        ' Out value from Properties_CopySettings. When it is set and the destination is a ClockGW
        ' type, the source clock gateway DST dates are also written.
        Dim NOSet As Boolean
        ' Out flag from Signs_CopySettings. When true, the destination is reported Incomplete even
        ' though its sign copy succeeded.
        Dim NewICOpt As Boolean
        ' Whether the source time server address style fits this destination. It is recomputed for
        ' each destination from ValidIP, IsHostName, LongHostName and the destination's
        ' AddrStyles.
        Dim CopyAllowed As Boolean
        ' True when the destination's ICMain record is enabled and either has UseServerTime set or
        ' lacks IC_TimeCtrl. It then blocks both the PropTimeSettings copy and the whole time
        ' server block.
        Dim UseServerTime As Boolean
        ' Set only by NetTimeServer. It drives loading of the network, time server, NTP correction
        ' and clock info records.
        Dim UseTimeFuncs As Boolean
        ' Filled by ValidNetAddress and read afterward to tell host names apart from IP addresses.
        Dim HostType As IPHOST_TYPE = IPHOST_TYPE.None
        ' Set when any source address is a host name. Host names limit which destination address
        ' styles may receive the copy.
        Dim IsHostName As Boolean
        ' Set when any source host name passes AddrIsLongHost. A ShortHost destination then
        ' refuses the copy.
        Dim LongHostName As Boolean
        ' Row handle passed to Transaction_Begin and, from the catch, to Transaction_Rollback. It
        ' is reset for each destination and cleared after a commit.
        Dim DestDBRow As String = ""
        ' The source network record's single time server. Blank or whitespace is normalized to
        ' empty so later blank checks agree.
        Dim CurTimeServer As String = ""
        ' Set when ValidNetAddress returns False for any source address, single or listed. While
        ' it is set, no destination receives the time server copy.
        Dim ValidIP As Boolean
        ' Decides how a multi-server destination's list is rewritten. When true, its whole list is
        ' replaced with the source list. When false, only the entry matching CurTimeServer is
        ' deleted.
        Dim InitNONone As Boolean
        ' Source NTP correction on/off flag. It is forced to False when the source has no time
        ' server.
        Dim InitOutCorr As Boolean
        ' Source correction hour, minutes and sync interval. The defaults set later stand when the
        ' source record has no value for its correction type.
        Dim InitHour As Int32
        Dim InitMin As Int32
        Dim InitInt As Int32
        ' True once the source clock info record loaded. The NTP rates are written only when both
        ' this flag is set and the destination supports ClockInfo.
        Dim GotClockInfo As Boolean
        ' Source clock info NTP rate and NTP error rate, copied as a pair by
        ' ClockInfo_SetNTPRates.
        Dim ServerNTPRate As Int32
        Dim NtpErrRate As Int32
        ' NTP order to write. It starts at the source device's DefaultNtpOrder and is replaced by
        ' the record value when the source allows NTP order.
        Dim NewNtpOrder As Int32
        ' NTP order is written to destinations only when the source itself allowed it, given its
        ' own DHCP edit flag.
        Dim GotNtpOrder As Boolean
        ' Gates the correction copy. It is set when the source correction record loads, or when
        ' the source has no time server so a False flag can still be sent.
        Dim GotNtpCorrect As Boolean
        ' Correction type of the source device and of the destination device. When the two match,
        ' the full correction values are copied; otherwise only the flag is copied.
        Dim InitNtpType As NtpCorrectTypes
        Dim NewNtpType As NtpCorrectTypes
        ' Source records loaded once and reused for every destination. The sign and clock gateway
        ' records have MacNum overwritten with each destination in turn before they are written.
        Dim CurDBRec As dbNetwork = Nothing
        Dim CurICRec As dbSign = Nothing
        ' Per-destination ICMain record, read only to decide UseServerTime.
        Dim CurICMainRec As dbICMain = Nothing
        Dim CurPropRec As dbProperties = Nothing
        Dim CurClkInfoRec As dbClockInfo = Nothing
        Dim CurClkGwyRec As dbClockGateway = Nothing
        Dim CurHybPropsRec As dbHybridProps = Nothing
        ' Loop variable reused both to scan the source list and to retarget its entries.
        Dim CurTimeSrvr As dbTimeServer
        ' Source time server list. It stays empty for a single-server source, and its entries are
        ' retargeted to each destination before TimeServers_Add.
        Dim CurTSIPList As List(Of dbTimeServer) = Nothing
        Dim CopySettings As List(Of ItemsToCopy) = Nothing
        ' Subset of property options that qualify for the current destination. It is rebuilt for
        ' each destination and passed to Properties_CopySettings.
        Dim UseOptSrcFeats As HashSet(Of ItemsToCopy) = Nothing
        ' Feature sets keyed by destination box number, loaded in one call for all destinations.
        Dim FeatSets As Dictionary(Of String, FeatureSet) = Nothing

        ' Any exception that escapes the per-destination handlers is logged, and Incomplete or
        ' Failed is returned without processing further destinations.
        Try
            ' The caller receives a fresh list before anything can fail, so it is never left
            ' holding a stale list.
            SuccessItems = New List(Of String)

            'set loading flag
            Failed = False
            Incomp = False

            'set starting feature flags
            VipFeat = False
            FmtChanged = False
            TimeProps = False
            UseTimeFuncs = False
            GotNtpCorrect = False
            GotClockInfo = False
            GotNtpOrder = False
            InitNONone = False
            ' Captured from the source device type, not from a destination. It is compared later
            ' with each destination's NewNtpType.
            InitNtpType = DEVINFO(m_DevType).NtpCorrectType

            'get items to copy
            CopySettings = CopyItems.ToList()

            'see if we are copying anything
            If CopySettings.Count > 0 Then

                'get features and properties table values
                For Each CopyItem As ItemsToCopy In CopySettings
                    ' NetTimeServer drives the time-server copy, and SignClockColor and SignClockFormat
                    ' drive the sign record copy. Every other item, including PropTimeSettings and
                    ' PropFmt24Hour, drives the property-table copy. Any item at all sets VipFeat.
                    Select Case CopyItem
                        ' NetTimeServer turns on UseTimeFuncs, which loads network, time server,
                        ' correction and clock info records.
                        Case ItemsToCopy.NetTimeServer
                            VipFeat = True
                            UseTimeFuncs = True
                        Case ItemsToCopy.SignClockColor, ItemsToCopy.SignClockFormat
                            VipFeat = True
                            FmtChanged = True
                        ' Any other item value lands here. For example, a selection of only
                        ' PropFmt24Hour loads the property record but not the sign or network
                        ' records.
                        Case Else
                            VipFeat = True
                            TimeProps = True
                    End Select
                Next
            End If

            'get general info
            If VipFeat Then

                'Get feature set for each VIP
                If Not Failed Then

                    'get feature listing for just the settings we need
                    Dim GetFeats As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups(
                        New List(Of FeatureGroups) From {
                        FeatureGroups.GlobalVals,
                        FeatureGroups.InformaCast,
                        FeatureGroups.SignDisplay})

                    'load up hash set of boxes that we want feature info on
                    Dim FeatBoxes As New HashSet(Of String)
                    ' A Nothing destination list leaves FeatBoxes empty. The destination loop is
                    ' skipped later in that case.
                    If DestItems IsNot Nothing Then
                        For Each DestEntry As CopyDestItem In DestItems
                            FeatBoxes.Add(DestEntry.MacNum)
                        Next
                    End If

                    'get time feature information
                    If Not dbAccess.Features_GetMultiSet(FeatSets, GetFeats, FeatBoxes, False) Then Failed = True
                End If

                'check for time property record
                If TimeProps AndAlso Not Failed Then
                    ' The source property record is required. A failed load stops every
                    ' destination from being written.
                    If Not dbAccess.Properties_GetItem(CurPropRec, m_MacNum) Then
                        Failed = True
                    Else
                        ' Whitespace-only POSIX strings are normalized to empty. A real string is
                        ' kept only if the source device can use POSIX time with its feature set.
                        If String.IsNullOrWhiteSpace(CurPropRec.PosixString) Then
                            CurPropRec.PosixString = ""
                        Else
                            'If all vips do not support posix string then blank it out
                            If Not DEVINFO(m_DevType).TimePosixPossible(m_FeatSet) Then CurPropRec.PosixString = ""
                        End If
                    End If
                End If

                'check for sign record
                If FmtChanged AndAlso Not Failed Then
                    ' The sign record is loaded only for the sign clock items. Its MacNum is
                    ' rewritten for each destination before Signs_CopySettings.
                    If Not dbAccess.Signs_GetItem(m_MacNum, CurICRec) Then Failed = True
                End If

                'get time server settings
                If UseTimeFuncs Then

                    'get current time servers
                    If Not Failed Then
                        ' The network record supplies the single time server and the EditDHCP flag
                        ' used for the source NTP order check.
                        If Not dbAccess.Network_GetItem(CurDBRec, m_MacNum) Then
                            Failed = True
                        Else
                            ' Start from the device default so a value exists even when the source
                            ' does not allow NTP order. GotNtpOrder still blocks writing that
                            ' default.
                            NewNtpOrder = DEVINFO(m_DevType).DefaultNtpOrder
                            CurTimeServer = CurDBRec.TimeServer
                            If String.IsNullOrWhiteSpace(CurTimeServer) Then
                                CurTimeServer = String.Empty
                            Else
                                ' A rejected address sets ValidIP, and the copy is then blocked
                                ' for every destination. An accepted one is checked further only
                                ' if it is a host name.
                                If Not ValidNetAddress(CurTimeServer, HostType) Then
                                    ValidIP = True
                                Else
                                    If HostType = IPHOST_TYPE.HostName Then
                                        IsHostName = True
                                        ' Long host names matter only for ShortHost destinations.
                                        ' For them, one long source name is enough to refuse the
                                        ' copy.
                                        If DeviceInfo.AddrIsLongHost(CurTimeServer) Then LongHostName = True
                                    End If
                                End If
                            End If

                            'See if ntp prop setting is available
                            If DEVINFO(m_DevType).Allow_Ntp_Order(m_FeatSet, m_VersObj, CurDBRec.EditDHCP) Then
                                GotNtpOrder = True
                                NewNtpOrder = CurDBRec.NtpOrder
                            End If
                        End If
                    End If

                    'get time server info if we are doing multiple servers, otherwise, check if non server defined at all
                    If Not Failed Then
                        ' Created empty even for a single-server source, so the later retarget
                        ' loop and TimeServers_Add see an empty list rather than Nothing.
                        CurTSIPList = New List(Of dbTimeServer)
                        ' For a single-server source, InitNONone is true only when it has no time
                        ' server. A non-blank server leaves it false, so multi-server destinations
                        ' just delete that one address.
                        If Not DEVINFO(m_DevType).NtpMultiServers.HasFeature(m_FeatSet, m_VersObj) Then
                            If String.IsNullOrWhiteSpace(CurTimeServer) Then
                                InitNONone = True
                            End If
                        Else
                            ' For a multi-server source, the full list is loaded. A failed load
                            ' stops all destinations.
                            If Not dbAccess.TimeServers_GetAll(m_MacNum, CurTSIPList) Then
                                Failed = True
                            Else
                                ' Starts true and is cleared by any rejected address. Since a
                                ' rejected address also sets ValidIP, which blocks the copy, a
                                ' multi-server source reaching the copy always has InitNONone
                                ' true.
                                InitNONone = True

                                'Set flags if lookups are needed
                                For Each CurTimeSrvr In CurTSIPList
                                    ' Blank list entries are skipped and affect none of the flags.
                                    If Not String.IsNullOrWhiteSpace(CurTimeSrvr.ServerAddress) Then
                                        If Not ValidNetAddress(CurTimeSrvr.ServerAddress, HostType) Then
                                            ValidIP = True
                                            InitNONone = False
                                        Else
                                            If HostType = IPHOST_TYPE.HostName Then
                                                IsHostName = True
                                                ' Once one long host name is found, AddrIsLongHost
                                                ' is not called for the remaining entries.
                                                If Not LongHostName Then
                                                    If DeviceInfo.AddrIsLongHost(CurTimeSrvr.ServerAddress) Then LongHostName = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    'get current DSK and NTP correction values
                    If Not Failed Then
                        ' Defaults to no correction, and stays that way when the source device
                        ' type has correction type None.
                        InitOutCorr = False
                        ' These defaults are used when the source record supplies nothing. The
                        ' interval is only read back for ClockGW devices with Interval
                        ' correction.
                        InitHour = 2
                        ' Defaults of 2 and 45 for the hour and minutes, and 1 for the interval.
                        ' For example, a hybrid source with Interval type copies interval 1,
                        ' because hybrid records supply none.
                        InitMin = 45
                        InitInt = 1
                        ' A source of type None loads no correction record. GotNtpCorrect then
                        ' stays false unless the time server is blank.
                        If Not InitNtpType = NtpCorrectTypes.None Then
                            If DEVINFO(m_DevType).PropType = PropTypes.ClockGW Then
                                ' A load failure sets Failed and leaves the record Nothing. The
                                ' TimeProps block below also checks Failed, so it does not retry
                                ' the load.
                                If Not dbAccess.ClockGateway_GetItem(m_MacNum, CurClkGwyRec) Then
                                    Failed = True
                                    CurClkGwyRec = Nothing
                                Else

                                    'Set flag so not force flagged incorrectly.
                                    GotNtpCorrect = True

                                    'Set init vals
                                    InitOutCorr = CurClkGwyRec.NTPCorrect
                                    ' Only the fields that belong to the source correction type
                                    ' are taken. The others keep their defaults but may still be
                                    ' sent by ClockGateway_SetNTPCorrectVals.
                                    If InitNtpType = NtpCorrectTypes.TimeBased Then
                                        InitHour = CurClkGwyRec.NTPHour
                                        InitMin = CurClkGwyRec.NTPMinutes
                                    ElseIf InitNtpType = NtpCorrectTypes.Interval Then
                                        ' A TimeBased or Interval correction type selects which fields
                                        ' are taken. Hybrid records supply no interval.
                                        InitInt = CurClkGwyRec.NTPSynchInt
                                    End If
                                End If
                            ElseIf DEVINFO(m_DevType).UseHybridPropsRec Then
                                ' Hybrid devices keep their correction in the hybrid properties
                                ' record. That record supplies the hour and minutes for TimeBased
                                ' but nothing for Interval.
                                If Not dbAccess.HybridProps_GetItem(m_MacNum, CurHybPropsRec) Then
                                    Failed = True
                                    CurHybPropsRec = Nothing
                                Else

                                    'Set flag so not force flagged incorrectly.
                                    GotNtpCorrect = True

                                    'Set init vals
                                    InitOutCorr = CurHybPropsRec.NTPCorrect
                                    ' Only TimeBased hybrid sources override the hour and minute
                                    ' defaults.
                                    If InitNtpType = NtpCorrectTypes.TimeBased Then
                                        InitHour = CurHybPropsRec.NTPHour
                                        InitMin = CurHybPropsRec.NTPMinutes
                                    End If
                                End If
                            End If
                        End If

                        'make sure correct flag always set to last if ntp address is blank also
                        If String.IsNullOrWhiteSpace(CurTimeServer) Then
                            ' With no source time server, correction is forced off and marked as
                            ' obtained. For example, a None-type source with a blank server still
                            ' sends False to each destination with a non-None type, through the
                            ' flag-only call because the types differ.
                            InitOutCorr = False
                            GotNtpCorrect = True
                        End If
                    End If

                    'get current clock info ntp rates
                    If Not Failed AndAlso DEVINFO(m_DevType).ClockInfo Then
                        ' Clock info is loaded only for source types that have it. GotClockInfo
                        ' then also requires the destination to support ClockInfo before the rates
                        ' are written.
                        If Not dbAccess.ClockInfo_GetItem(m_MacNum, CurClkInfoRec) Then
                            Failed = True
                            CurClkInfoRec = Nothing
                        Else
                            GotClockInfo = True
                            ServerNTPRate = CurClkInfoRec.NTPRate
                            NtpErrRate = CurClkInfoRec.NTPErrorRate
                        End If
                    End If
                End If

                'get clock gateway record if not already loaded
                If TimeProps AndAlso Not Failed AndAlso CurClkGwyRec Is Nothing Then
                    ' When TimeProps is set and the NTP section has not already loaded it, the
                    ' clock gateway record is loaded here for the DST date copy. Non-ClockGW
                    ' sources leave it Nothing, which later skips ClockGateway_SetDSTDates.
                    If DEVINFO(m_DevType).PropType = PropTypes.ClockGW AndAlso
                    Not dbAccess.ClockGateway_GetItem(m_MacNum, CurClkGwyRec) Then
                        Failed = True
                        CurClkGwyRec = Nothing
                    End If
                End If
            End If
            ' Set outside the VipFeat block, so an empty selection leaves it true. Each
            ' destination is then reported Success with nothing written.
            UpdateOK = Not Failed

            'check for count of destination boxes
            If DestItems IsNot Nothing AndAlso DestItems.Count > 0 Then
                ' Each destination has its own Try/Finally, so an exception for one box is logged,
                ' rolled back and reported Failed while the loop continues.
                For Each DestBox As CopyDestItem In DestItems
                    Try
                        'initialize loading flags
                        DestDBRow = ""
                        Skip = False
                        Stop_Renamed = False
                        Update_Renamed = False
                        ItemCount = False
                        NewICOpt = False
                        CopyAllowed = False
                        UseServerTime = False

                        'check for pause
                        If m_StopPressed Then
                            Skip = True
                            Failed = True
                            Exit For
                        End If

                        'see if updating items
                        If Not UpdateOK Then
                            ' The source data is incomplete, so the destination is reported Failed
                            ' without touching the database.
                            Stop_Renamed = True
                        Else

                            'get feature set for this vip
                            Dim VipFeats As FeatureSet = Nothing

                            'get next vip and current index
                            NextVipNum = DestBox.MacNum
                            NextVipType = DestBox.DevType
                            NextVipVers = DestBox.VersObj
                            ' The destination's correction type, compared with InitNtpType to
                            ' choose between copying the full values and copying only the flag.
                            NewNtpType = DEVINFO(NextVipType).NtpCorrectType

                            ' Rebuilt for each destination because the qualifying property options
                            ' depend on its type, version and features.
                            UseOptSrcFeats = New HashSet(Of ItemsToCopy)

                            ' A destination missing from FeatSets leaves VipFeats as Nothing, and
                            ' that Nothing is what the HasFeature checks then receive.
                            If FeatSets IsNot Nothing Then
                                If FeatSets.ContainsKey(NextVipNum) Then VipFeats = FeatSets(NextVipNum)
                            End If

                            'check for property table values
                            If VipFeat Then

                                'start db transaction
                                If Not dbAccess.Transaction_Begin(DestDBRow) Then
                                    ' If no transaction can be opened, the destination is reported
                                    ' Failed and no rollback is attempted here.
                                    Stop_Renamed = True
                                Else

                                    'get ICMain time value so can use later
                                    If Not Stop_Renamed AndAlso (TimeProps Or UseTimeFuncs) Then
                                        ' ICMain is consulted only on destinations with IC_Main
                                        ' that are not IC_NtpOnly. Others keep UseServerTime
                                        ' false.
                                        If DEVINFO(NextVipType).IC_Main.HasFeature(VipFeats, NextVipVers) AndAlso
                                    Not DEVINFO(NextVipType).IC_NtpOnly.HasFeature(VipFeats, NextVipVers) Then
                                            CurICMainRec = Nothing
                                            ' When no ICMain record loads, a defaulted record is
                                            ' used. Only its ICEnabled and UseServerTime values
                                            ' are read here.
                                            If Not dbAccess.ICMain_GetItem(NextVipNum, CurICMainRec) Then
                                                CurICMainRec = New dbICMain
                                                InitDefaults(CurICMainRec, False)
                                                CurICMainRec.MacNum = m_MacNum
                                            End If
                                            ' A disabled ICMain leaves UseServerTime false. An
                                            ' enabled one without IC_TimeCtrl forces it true,
                                            ' which blocks the time settings copy.
                                            If CurICMainRec.ICEnabled Then
                                                If DEVINFO(NextVipType).IC_TimeCtrl.HasFeature(VipFeats, NextVipVers) Then
                                                    UseServerTime = CurICMainRec.UseServerTime
                                                Else
                                                    UseServerTime = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    'get list of options to use for property transfer
                                    If Not Stop_Renamed Then
                                        If TimeProps Then

                                            'set copy to active if indicated
                                            If Not UseServerTime AndAlso
                                            CopyItems.Contains(ItemsToCopy.PropTimeSettings) Then
                                                ' PropTimeSettings is copied only when both the source and
                                                ' the destination are at TimeLevels.Offsets.
                                                If DEVINFO(m_DevType).TimeLevel = TimeLevels.Offsets And
                                                    DEVINFO(NextVipType).TimeLevel = TimeLevels.Offsets Then
                                                    ' For example, an Offsets source copying to a
                                                    ' destination at any other time level adds nothing,
                                                    ' and the other property options may still qualify.
                                                    UseOptSrcFeats.Add(ItemsToCopy.PropTimeSettings)
                                                End If
                                            End If

                                            'see if copy format 24 hour
                                            If CopyItems.Contains(ItemsToCopy.PropFmt24Hour) Then
                                                ' PropFmt24Hour goes through the property table only
                                                ' when the destination lacks Sign_Main or lacks
                                                ' Sign_ClockFormat.
                                                If DEVINFO(NextVipType).Fmt24Hour.HasFeature(NextVipVers) Then
                                                    ' Destinations without Sign_Main, or with Sign_Main
                                                    ' but no Sign_ClockFormat, get the 24-hour format
                                                    ' through the property table. The rest are left to
                                                    ' the sign record copy.
                                                    If Not DEVINFO(NextVipType).Sign_Main.HasFeature(VipFeats, NextVipVers) Then
                                                        UseOptSrcFeats.Add(ItemsToCopy.PropFmt24Hour)
                                                    ElseIf Not DEVINFO(NextVipType).Sign_ClockFormat.HasFeature(VipFeats, NextVipVers) Then
                                                        UseOptSrcFeats.Add(ItemsToCopy.PropFmt24Hour)
                                                    End If
                                                End If
                                            End If

                                            ' Properties_CopySettings runs only when at least one
                                            ' option qualified for this destination. Otherwise the
                                            ' property table is left untouched.
                                            If UseOptSrcFeats.Count > 0 Then

                                                'copy time properties settings to this record
                                                UpdateNow = False
                                                ' The source property record is passed with the
                                                ' destination and its qualifying options. UpdateNow
                                                ' and NOSet come back as out values.
                                                If Not dbAccess.Properties_CopySettings(CurPropRec,
                                                                                    DestBox, VipFeats,
                                                                                    UseOptSrcFeats,
                                                                                    UpdateNow,
                                                                                    NOSet) Then
                                                    ' A failed property copy stops this destination, and
                                                    ' the transaction is rolled back.
                                                    Stop_Renamed = True
                                                Else
                                                    ' The property copy changed data, so the box will be
                                                    ' flagged as needing an update.
                                                    If UpdateNow Then Update_Renamed = True

                                                    'see if we need to update clock gateway table.
                                                    If NOSet And CurClkGwyRec IsNot Nothing AndAlso
                                                    DEVINFO(NextVipType).PropType = PropTypes.ClockGW Then
                                                        ' The shared clock gateway record is retargeted to
                                                        ' this destination before its DST dates are written.
                                                        ' Each destination therefore overwrites MacNum in
                                                        ' turn.
                                                        UpdateNow = False
                                                        CurClkGwyRec.MacNum = NextVipNum
                                                        If Not dbAccess.ClockGateway_SetDSTDates(CurClkGwyRec, UpdateNow) Then
                                                            Stop_Renamed = True
                                                        ElseIf UpdateNow Then
                                                            Update_Renamed = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'copy ethernet settings if correct time option
                                    If Not Stop_Renamed AndAlso (UseTimeFuncs And Not UseServerTime) AndAlso
                                            DEVINFO(NextVipType).HasTimeSettings(NextVipVers) Then

                                        'Check If copy allowed
                                        CopyAllowed = False
                                        ' The copy is blocked when any source address was flagged
                                        ' ValidIP. An IP address is copied as is. A host name
                                        ' needs a destination whose address style is not IPOnly,
                                        ' and a long host name is also refused on ShortHost.
                                        ' For example, a long host name sent to an ShortHost
                                        ' destination gives Incomplete.
                                        If Not ValidIP Then
                                            ' For example, an IP address source copies to any
                                            ' destination. A short host name to a ShortHost
                                            ' destination passes, since LongHostName is false. Any
                                            ' host name to an IPOnly destination is refused.
                                            If Not IsHostName Then
                                                CopyAllowed = True
                                            Else
                                                Dim CopyAddrStyle As AddrStyles = DEVINFO(NextVipType).GetAddrStyle(NextVipVers)
                                                If CopyAddrStyle <> AddrStyles.IPOnly AndAlso
                                                    (Not LongHostName Or Not (CopyAddrStyle = AddrStyles.ShortHost)) Then
                                                    CopyAllowed = True
                                                End If
                                            End If
                                        End If

                                        ' A refused copy marks the destination Incomplete but does
                                        ' not stop it. The clock info rates and sign settings
                                        ' below still run.
                                        If Not CopyAllowed Then
                                            ItemCount = True
                                        Else
                                            If Not Stop_Renamed Then

                                                'write time server info to database
                                                UpdateNow = False
                                                ' The single source address is written even when it
                                                ' is empty, so a destination can be cleared to no
                                                ' time server.
                                                If Not dbAccess.Network_UpdateTimeServer(NextVipNum, CurTimeServer, UpdateNow) Then
                                                    Stop_Renamed = True
                                                ElseIf UpdateNow Then
                                                    Update_Renamed = True
                                                End If
                                            End If

                                            'add multiple time servers
                                            If Not Stop_Renamed AndAlso DEVINFO(NextVipType).NtpMultiServers.HasFeature(VipFeats, NextVipVers) Then

                                                'check if time server needs cleared out if first entered is not "None"
                                                If Not InitNONone Then
                                                    ' Reached for a single-server source with a
                                                    ' non-blank address. Only the destination entry
                                                    ' equal to that address is deleted, and the rest of
                                                    ' its list is kept.
                                                    If Not String.IsNullOrWhiteSpace(CurTimeServer) Then
                                                        If Not dbAccess.TimeServers_Delete(NextVipNum, CurTimeServer, UpdateNow) Then
                                                            Stop_Renamed = True
                                                        ElseIf UpdateNow Then
                                                            Update_Renamed = True
                                                        End If
                                                    End If
                                                Else
                                                    ' The shared source list is retargeted to this
                                                    ' destination. It is reused and retargeted again for
                                                    ' the next destination.
                                                    For Each CurTimeSrvr In CurTSIPList
                                                        CurTimeSrvr.MacNum = NextVipNum
                                                    Next

                                                    'delete existing records
                                                    If Not Stop_Renamed Then
                                                        ' The destination's whole list is deleted before the
                                                        ' source list is added, so no older entries remain.
                                                        If Not dbAccess.TimeServers_Delete(NextVipNum, UpdateNow) Then
                                                            Stop_Renamed = True
                                                        ElseIf UpdateNow Then
                                                            Update_Renamed = True
                                                        End If
                                                    End If

                                                    'copy times servers to any additional vips
                                                    If Not Stop_Renamed Then
                                                        ' An empty source list still gives an empty
                                                        ' destination list. In that case only the delete
                                                        ' above can mark a change.
                                                        If Not dbAccess.TimeServers_Add(CurTSIPList) Then
                                                            Stop_Renamed = True
                                                        ElseIf CurTSIPList.Count > 0 Then
                                                            Update_Renamed = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            'set ntp order flag to new value
                                            If Not Stop_Renamed Then
                                                ' NTP order needs both the source and this
                                                ' destination to allow it. The destination check
                                                ' uses its own features, version and freshly read
                                                ' DHCP flag.
                                                If GotNtpOrder Then

                                                    'get DCHP flag and write data if ok
                                                    DHCP = dbAccess.Network_GetDHCP(NextVipNum)
                                                    If DEVINFO(NextVipType).Allow_Ntp_Order(VipFeats, NextVipVers, DHCP) Then
                                                        UpdateNow = False
                                                        If Not dbAccess.Network_UpdateNtpOrder(NextVipNum, NewNtpOrder, UpdateNow) Then
                                                            Stop_Renamed = True
                                                        ElseIf UpdateNow Then
                                                            Update_Renamed = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            'set ntp correction params
                                            If Not Stop_Renamed Then
                                                ' Correction is written only when the source value
                                                ' is known and the destination type is not None.
                                                If GotNtpCorrect AndAlso
                                                Not NewNtpType = NtpCorrectTypes.None Then
                                                    UpdateNow = False
                                                    If DEVINFO(NextVipType).PropType = PropTypes.ClockGW Then
                                                        ' Matching types copy the hour, minutes, interval
                                                        ' and flag. For example, a TimeBased source with 3
                                                        ' and 10 copies 3, 10 and the default interval 1 to
                                                        ' a TimeBased ClockGW destination, while an Interval
                                                        ' destination gets only the flag.
                                                        If InitNtpType = NewNtpType Then
                                                            If Not dbAccess.ClockGateway_SetNTPCorrectVals(NextVipNum,
                                                                InitOutCorr, InitHour, InitMin, InitInt, UpdateNow) Then
                                                                Stop_Renamed = True
                                                            End If
                                                        Else
                                                            If Not dbAccess.ClockGateway_SetNTPCorrectFlag(NextVipNum,
                                                                InitOutCorr, UpdateNow) Then
                                                                Stop_Renamed = True
                                                            End If
                                                        End If
                                                    ElseIf DEVINFO(NextVipType).UseHybridPropsRec Then
                                                        ' Hybrid destinations take the hour and minutes but
                                                        ' no interval, and fall back to the flag alone when
                                                        ' the types differ.
                                                        If InitNtpType = NewNtpType Then
                                                            If Not dbAccess.HybridProps_SetNTPCorrectVals(NextVipNum,
                                                                InitOutCorr, InitHour, InitMin, UpdateNow) Then
                                                                Stop_Renamed = True
                                                            End If
                                                        Else
                                                            If Not dbAccess.HybridProps_SetNTPCorrectFlag(NextVipNum,
                                                                InitOutCorr, UpdateNow) Then
                                                                Stop_Renamed = True
                                                            End If
                                                        End If
                                                    End If
                                                    ' Both branches report through the same UpdateNow,
                                                    ' which is reset above, so one check covers
                                                    ' whichever call ran.
                                                    If Not Stop_Renamed And UpdateNow Then Update_Renamed = True
                                                End If
                                            End If
                                        End If

                                        'set custom ping time server setting if params defined and database entry available.
                                        If Not Stop_Renamed Then
                                            ' The clock info rates are copied even when
                                            ' CopyAllowed refused the address, but not when
                                            ' UseServerTime or HasTimeSettings excluded the whole
                                            ' block.
                                            If GotClockInfo AndAlso DEVINFO(NextVipType).ClockInfo Then
                                                UpdateNow = False
                                                If Not dbAccess.ClockInfo_SetNTPRates(NextVipNum, ServerNTPRate, NtpErrRate, UpdateNow) Then
                                                    Stop_Renamed = True
                                                ElseIf UpdateNow Then
                                                    Update_Renamed = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    'copy signs settings
                                    If Not Stop_Renamed Then
                                        ' The sign copy requires Sign_Main on the destination. The
                                        ' shared sign record is retargeted before
                                        ' Signs_CopySettings.
                                        If FmtChanged AndAlso DEVINFO(NextVipType).Sign_Main.HasFeature(VipFeats, NextVipVers) Then
                                            UpdateNow = False

                                            'copy signs settings to this record
                                            CurICRec.MacNum = NextVipNum
                                            ' The whole selection is passed on, so
                                            ' Signs_CopySettings decides which sign items apply to
                                            ' this destination.
                                            If Not dbAccess.Signs_CopySettings(CurICRec, DestBox, VipFeats,
                                                                           CopyItems,
                                                                           UpdateNow, NewICOpt) Then
                                                Stop_Renamed = True
                                            Else
                                                If UpdateNow Then Update_Renamed = True
                                                ' NewICOpt reports the destination as Incomplete
                                                ' while keeping the successful write.
                                                If NewICOpt Then ItemCount = True
                                            End If
                                        End If
                                    End If

                                    'set update required if data changed and not already set
                                    If Not Stop_Renamed Then
                                        ' The update-required flag is written inside the same
                                        ' transaction, so it is rolled back together with the data
                                        ' if the commit fails.
                                        If Update_Renamed Then
                                            If Not dbAccess.Boxes_SetUpdateRequired(True, NextVipNum) Then Stop_Renamed = True
                                        End If
                                    End If

                                    'check for commit flag
                                    If Stop_Renamed Then
                                        ' Any failure rolls back every write made for this
                                        ' destination, including the time server and correction
                                        ' writes.
                                        dbAccess.Transaction_Rollback()
                                    Else
                                        ' A failed commit counts as a failed destination.
                                        If Not dbAccess.Transaction_Commit() Then
                                            Stop_Renamed = True
                                        Else
                                            ' Cleared once the commit succeeds.
                                            DestDBRow = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch Ex As Exception
                        ' An exception fails only this destination. Its transaction is rolled back
                        ' and the error is logged before the next destination.
                        Stop_Renamed = True
                        dbAccess.Transaction_Rollback(DestDBRow)
                        Trace.WriteLine(Ex.ToString())
                    Finally

                        'update result
                        If Not Skip Then
                            ' Per-destination precedence is Failed, then Incomplete, then Success.
                            ' Only successful destinations are added to SuccessItems.
                            If Stop_Renamed Then
                                Failed = True
                                UpdateItemResult(DestBox.ItemKey, CopyResults.Failed)
                            Else
                                If ItemCount Then
                                    Incomp = True
                                    UpdateItemResult(DestBox.ItemKey, CopyResults.Incomplete)
                                Else
                                    SuccessItems.Add(DestBox.ItemKey)
                                    UpdateItemResult(DestBox.ItemKey, CopyResults.Success)
                                End If
                            End If
                        End If
                    End Try
                Next
            End If

            'return correct load status
            If Incomp Then
                ' Incomplete is returned ahead of Failed, so a mix of Incomplete and Failed
                ' destinations reports Incomplete.
                Return CopyResults.Incomplete
            ElseIf Failed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch Ex As Exception
            ' On an unexpected error, any Incomplete result already recorded is still returned in
            ' preference to Failed.
            Trace.WriteLine(Ex.ToString())
            If Incomp Then Return CopyResults.Incomplete
            Return CopyResults.Failed
        End Try
    End Function


    '-------------------------------------------------------------------------------------
    'CopyTLI - copies threat level information
    '-------------------------------------------------------------------------------------
    Private Function CopyTLI(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        ' Overall flags with the same precedence as in CopyTime: Incomplete, then Failed, then
        ' Success.
        Dim Incomp As Boolean
        Dim Failed As Boolean
        ' Set by TLI_ClearGroup. It makes each destination check whether the source clear group is
        ' among its groups.
        Dim LoadThreatsOK As Boolean
        ' Set by TLI_ActGroups. It loads the source group list and replaces each destination's
        ' group list with it.
        Dim LoadGroupsOK As Boolean
        ' True for any non-empty selection, because the clear group is read from the source threat
        ' level record.
        Dim PrimaryTLI As Boolean
        ' Controls whether ThreatLevels_CopySettings runs. It is false only for a selection of
        ' TLI_ActGroups alone.
        Dim GroupTLI As Boolean
        Dim UpdateOK As Boolean
        ' Set when copying would leave a destination's clear group among its groups. That
        ' destination gets no writes and is reported Incomplete.
        Dim GroupPresent As Boolean
        Dim UpdateNow As Boolean
        Dim NextVipNum As String
        Dim NextVipType As Int32
        Dim NextVipVers As Version
        Dim Skip As Boolean
        Dim Update_Renamed As Boolean
        Dim Stop_Renamed As Boolean
        Dim DestDBRow As String = ""

        ' Source threat level for m_MacNum and m_ItemNum. Its MacNum is overwritten with each
        ' destination before it is written.
        Dim TLIRec As dbThreatLevel = Nothing
        ' Source group list. It is retargeted to each destination's box and item before
        ' ThreatGroups_Add.
        Dim TGRecs As List(Of dbThreatGroup) = Nothing

        ' An unexpected error here is logged and ends the copy with Incomplete or Failed.
        Try

            'initialize success list
            SuccessItems = New List(Of String)

            'set loading flag
            Failed = False
            ' These flags start false and are raised only by the selection below.
            Incomp = False

            'set starting copy flags
            PrimaryTLI = False
            GroupTLI = False
            LoadThreatsOK = False
            LoadGroupsOK = False

            'see if we are copying anything
            If CopyItems.Count > 0 Then
                ' GroupTLI controls the primary threat-level copy. It is false only when
                ' TLI_ActGroups is the sole item, and then only the groups are copied.
                PrimaryTLI = True
                GroupTLI = True
                ' For example, the selection {TLI_ClearGroup, TLI_ActGroups} sets both load flags
                ' and keeps GroupTLI true.
                If CopyItems.Contains(ItemsToCopy.TLI_ClearGroup) Then
                    LoadThreatsOK = True
                End If
                If CopyItems.Contains(ItemsToCopy.TLI_ActGroups) Then
                    LoadGroupsOK = True
                    ' For example, {TLI_ActGroups} alone copies only the groups. Adding any other
                    ' item also copies the primary record.
                    If CopyItems.Count = 1 Then
                        GroupTLI = False
                    End If
                End If
            End If

            'load current threat level information
            If PrimaryTLI Then

                'load the primary record if allowed
                If Not Failed Then
                    ' The primary record is needed even for a groups-only copy, since the clear
                    ' group check may read it.
                    If Not dbAccess.ThreatLevels_GetItem(m_MacNum, m_ItemNum, TLIRec) Then
                        Failed = True
                    End If
                End If

                'get group list
                If Not Failed Then
                    ' The source group list is loaded only when groups are being copied. Otherwise
                    ' TGRecs stays Nothing and is never read.
                    If LoadGroupsOK Then

                        'load the group member list
                        If Not dbAccess.ThreatGroups_GetAll(m_MacNum, m_ItemNum, TGRecs) Then
                            Failed = True
                        End If
                    End If
                End If
            End If

            'get clear group info
            Dim TLIClearMem As Boolean
            ' TLIClearMem defaults to False. When both items are selected, it records once whether
            ' the source clear group is in the source group list.
            If Not Failed Then
                If LoadThreatsOK And LoadGroupsOK Then

                    'get clear group entry
                    Dim ClearGID As String = TLIRec.ClearGroup
                    ' A blank clear group can never match, so no destination is blocked.
                    If Not String.IsNullOrWhiteSpace(ClearGID) Then

                        'see if the clear group defined, if so, get group members
                        For Each CurTGRec As dbThreatGroup In TGRecs
                            ' A single match is enough, so the scan stops there.
                            If ClearGID = CurTGRec.GroupID Then
                                TLIClearMem = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            'check for count of destination boxes
            UpdateOK = Not Failed
            ' Each destination runs in its own Try/Finally, as in CopyTime.
            If DestItems IsNot Nothing AndAlso DestItems.Count > 0 Then
                For Each DestBox As CopyDestItem In DestItems
                    Try

                        'initialize loading flags
                        DestDBRow = ""
                        ' Flags are reset for each destination so a previous box's result cannot
                        ' carry over.
                        UpdateNow = False
                        Skip = False
                        Stop_Renamed = False
                        Update_Renamed = False
                        GroupPresent = False

                        'check for pause
                        If m_StopPressed Then
                            Skip = True
                            Failed = True
                            Exit For
                        End If

                        'see if updating items
                        If Not UpdateOK Then
                            ' Failed source loads make each destination Failed without writes.
                            Stop_Renamed = True
                        Else

                            'get next vip and current index
                            NextVipNum = DestBox.MacNum
                            ' The destination's item index, used for its groups and its clear
                            ' group.
                            Dim NextItemNum As Int32 = DestBox.ItemNum
                            NextVipType = DestBox.DevType
                            NextVipVers = DestBox.VersObj

                            'check for primary and group items at once
                            If LoadThreatsOK And LoadGroupsOK Then

                                'check if the clear group is defined
                                If TLIClearMem Then GroupPresent = True
                            ElseIf LoadThreatsOK Then

                                'just check if the primary group defined in member list
                                Dim ClearGID As String = TLIRec.ClearGroup
                                ' TLI_ClearGroup alone: the destination is blocked if its own
                                ' groups already hold the source clear group.
                                If Not String.IsNullOrWhiteSpace(ClearGID) Then
                                    If dbAccess.ThreatGroups_Exists(NextVipNum, NextItemNum, ClearGID) Then GroupPresent = True
                                End If
                            ElseIf LoadGroupsOK Then

                                'check loaded prim group members for the destination clear group
                                Dim ClearGID As String = dbAccess.ThreatLevels_GetClearGroup(NextVipNum, NextItemNum)
                                ' TLI_ActGroups alone: the destination's clear group is compared
                                ' with the incoming source groups. For example, a destination
                                ' clear group G2 and a source list containing G2 block the copy.
                                If Not String.IsNullOrWhiteSpace(ClearGID) Then
                                    For Each CurTGRec As dbThreatGroup In TGRecs
                                        If ClearGID = CurTGRec.GroupID Then
                                            GroupPresent = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            'load up the primary instruments as long as not flagged as stopped.
                            If PrimaryTLI And Not Stop_Renamed And Not GroupPresent Then

                                'start db transaction
                                If Not dbAccess.Transaction_Begin(DestDBRow) Then
                                    ' A failed transaction start reports this destination Failed.
                                    Stop_Renamed = True
                                Else

                                    'copy primary
                                    If Not Stop_Renamed Then
                                        ' Skipped for a groups-only selection, so the
                                        ' destination's primary record is left as is.
                                        If GroupTLI Then

                                            'save to disk
                                            UpdateNow = False
                                            'Threat levels need to reference the main table
                                            TLIRec.MacNum = NextVipNum
                                            ' The whole selection is passed, so
                                            ' ThreatLevels_CopySettings decides which primary
                                            ' fields to copy.
                                            If Not dbAccess.ThreatLevels_CopySettings(TLIRec, DestBox, CopyItems, UpdateNow) Then
                                                Stop_Renamed = True
                                            Else
                                                If UpdateNow Then Update_Renamed = True
                                            End If
                                        End If
                                    End If

                                    'copy groups
                                    If Not Stop_Renamed Then
                                        If LoadGroupsOK Then

                                            'update the group member list
                                            For Each CurTGRec As dbThreatGroup In TGRecs
                                                ' The shared group records are retargeted to this
                                                ' destination's box and item before they are
                                                ' written.
                                                CurTGRec.MacNum = NextVipNum
                                                CurTGRec.ItemIndex = NextItemNum
                                            Next

                                            'delete all the group member info
                                            If Not Stop_Renamed Then
                                                UpdateNow = False
                                                ' The destination's existing groups for this item
                                                ' are deleted first, so the copy replaces rather
                                                ' than merges them.
                                                If Not dbAccess.ThreatGroups_Delete(NextVipNum, NextItemNum, UpdateNow) Then
                                                    Stop_Renamed = True
                                                ElseIf UpdateNow Then
                                                    Update_Renamed = True
                                                End If
                                            End If

                                            'copy to this instrument
                                            If Not Stop_Renamed Then
                                                ' An empty source list leaves the destination with
                                                ' no groups after the delete.
                                                If TGRecs.Count > 0 Then
                                                    If Not dbAccess.ThreatGroups_Add(TGRecs) Then
                                                        Stop_Renamed = True
                                                    Else
                                                        ' A successful add always counts as a change,
                                                        ' whatever UpdateNow holds.
                                                        Update_Renamed = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'check for update and if ok, set updatereq flag
                                    If Not Stop_Renamed Then
                                        If Update_Renamed Then
                                            ' Flagged in the same transaction, so it is undone by
                                            ' a rollback.
                                            If Not dbAccess.Boxes_SetUpdateRequired(True, NextVipNum) Then Stop_Renamed = True
                                        End If
                                    End If

                                    'check for commit flag
                                    If Stop_Renamed Then
                                        ' Rolling back discards the primary record and group
                                        ' changes together.
                                        dbAccess.Transaction_Rollback()
                                    Else
                                        ' A failed commit marks the destination Failed.
                                        If Not dbAccess.Transaction_Commit() Then
                                            Stop_Renamed = True
                                        Else
                                            DestDBRow = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch Ex As Exception
                        ' Any exception fails only this destination. Its transaction is rolled
                        ' back and the loop continues.
                        Stop_Renamed = True
                        dbAccess.Transaction_Rollback(DestDBRow)
                        Trace.WriteLine(Ex.ToString())
                    Finally

                        'update result
                        If Not Skip Then
                            If Stop_Renamed Then
                                Failed = True
                                UpdateItemResult(DestBox.ItemKey, CopyResults.Failed)
                            Else
                                ' A blocked destination is reported Incomplete, although nothing
                                ' was written to it.
                                If GroupPresent Then
                                    Incomp = True
                                    UpdateItemResult(DestBox.ItemKey, CopyResults.Incomplete)
                                Else
                                    SuccessItems.Add(DestBox.ItemKey)
                                    UpdateItemResult(DestBox.ItemKey, CopyResults.Success)
                                End If
                            End If
                        End If
                    End Try
                Next
            End If

            'return correct load status
            If Incomp Then
                ' A mix of Incomplete and Failed destinations reports Incomplete.
                Return CopyResults.Incomplete
            ElseIf Failed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch Ex As Exception
            ' An unexpected error returns Incomplete if any destination already ended that way,
            ' otherwise Failed.
            Trace.WriteLine(Ex.ToString())
            If Incomp Then Return CopyResults.Incomplete
            Return CopyResults.Failed
        End Try
    End Function


    '-------------------------------------------------------------------------------------
    'GetGroupMemberInfo - loads group member info
    '-------------------------------------------------------------------------------------
    Private Function GetGroupMemberInfo(ByVal ItemMacNum As String,
                               ByRef GroupRecs As Dictionary(Of String, dbGroup),
                               ByRef MemRecs As Dictionary(Of String, dbGroupMember),
                               ByRef CachedGroups As Dictionary(Of String, Dictionary(Of String, dbGroup))) As Boolean
        ' Any exception is logged and reported as False. The output arguments may then hold
        ' whatever was assigned before the error.
        Try
            ' Cleared by either failed load, but both loads are still attempted.
            Dim InitOK As Boolean = True

            'initialize return values
            GroupRecs = Nothing
            MemRecs = Nothing
            ' The cache belongs to the caller and is passed ByRef, so it is created on first use
            ' and kept across calls.
            If CachedGroups Is Nothing Then
                CachedGroups = New Dictionary(Of String, Dictionary(Of String, dbGroup))
            End If

            'check cache for box info
            If CachedGroups.ContainsKey(ItemMacNum) Then
                ' The cached dictionary itself is returned, not a copy, so any change the caller
                ' makes to GroupRecs also changes the cache.
                GroupRecs = CachedGroups(ItemMacNum)
            Else
                ' Only successful loads are cached, so a box whose load failed is tried again on
                ' the next call.
                If Not dbAccess.Groups_GetByBox(ItemMacNum, GroupRecs) Then
                    InitOK = False
                Else
                    CachedGroups.Add(ItemMacNum, GroupRecs)
                End If
            End If

            'get the hardware member list
            If Not dbAccess.GroupMemList_GetLoadedByBox(ItemMacNum, MemRecs) Then
                InitOK = False
            End If

            'return status
            Return InitOK
        Catch Ex As Exception
            ' Any exception makes the whole lookup fail.
            Trace.WriteLine(Ex.ToString())
            Return False
        End Try
    End Function

#End Region

End Class
