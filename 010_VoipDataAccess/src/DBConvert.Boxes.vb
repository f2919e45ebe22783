Imports Nortavio.Common

Partial Public Class DBConvert
    Implements IDisposable, IProgressEvent

#Region "Class Level Declarations"

    ''' <summary>
    ''' Handlers run on whichever thread calls RaiseProgress. When ConvertDB is started through
    ''' BeginConvertDB, that is a thread-pool thread, not the caller's thread. Any exception a
    ''' handler throws is swallowed in RaiseProgress.
    ''' </summary>
    Public Event ProgressMade(sender As Object, e As ProgressArgs) Implements IProgressEvent.ProgressMade

    Private Const VALID_DB_TAG As String = "VIP102TOOLDB"

    ''' <summary>
    ''' Number of progress steps in a full conversion; ConvertDB sets the step to 121 before
    ''' finalizing.
    ''' </summary>
    Private Const NUM_LOAD_STEPS As Integer = 122

    Private Const VERS_SECURE As Int32 = 32
    Private Const VERS_GROUPS_REDESIGN As Int32 = 23
    Private Const VERS_FAILOVER As Int32 = 57
    Private Const VERS_SERIAL_CARDS As Int32 = 61
    Private Const VERS_GROUP_BITMAPS As Int32 = 67
    Private Const VERS_HYBRID_PROPS As Int32 = 69
    Private Const VERS_JOB_INFO As Int32 = 75
    Private Const VERS_GROUP_SELECT As Int32 = 78
    Private Const VERS_LED_CTRL As Int32 = 85

    ' BOXES and BOXLIST columns (ImportBoxes, ImportBoxList), values as in the older importer.
    Private Const VERS_BOX_PROPS As Int32 = 8
    ''' <summary>
    ''' ImportBoxes tests each of these with OldDBVersion &gt;= constant. A version-8 source
    ''' therefore copies DomainName and also skips the PROPERTIES rebuild, because VERS_BOX_PROPS is
    ''' 8 too. A version-10 source copies DomainName but gets a derived HostName and a JustScanned
    ''' of False.
    ''' </summary>
    Private Const VERS_DOMAINNAME As Int32 = 8
    Private Const VERS_JUSTSCANNED As Int32 = 11
    Private Const VERS_HOSTNAME As Int32 = 11
    Private Const VERS_WAS_REPLACED As Int32 = 16
    Private Const VERS_FIRM_SUGGEST As Int32 = 28
    ''' <summary>
    ''' ImportBoxList checks this one, not ImportBoxes. A BOXLIST row from a version-33 source gets
    ''' an empty IPAddr.
    ''' </summary>
    Private Const VERS_BOXLIST_IP As Int32 = 34
    Private Const VERS_PLATFORM_REV As Int32 = 36
    Private Const VERS_USE_DEFAULTS As Int32 = 37
    Private Const VERS_BUILD_REVS As Int32 = 51
    Private Const VERS_PLATFORM_TAG As Int32 = 55
    ''' <summary>
    ''' Below this version, ImportBoxes does not copy UseSecure. It derives the value from ScanState
    ''' and the device type instead.
    ''' </summary>
    Private Const VERS_USE_SECURE As Int32 = 81
    Private Const VERS_FLASHERS As Int32 = 84

    ' The first versions of these tables are not known here: the tables are copied from a source
    ' at the current version (VERS_BOXES_ORIG_TYPE) and skipped for an older one. Upper bounds only
    ' are known: CISTERA before 117 (VERS_CISTERA_VOLUME), ICMAIN before 139, THREATLEVELS before
    ' 202 (VERS_THREAT_LEVELS_BLINK), VERSIONINFO before 265 (VERS_SSH_VERSION), and the phone book
    ' merge after the last Access version (88). Below 271 a source without STATICENTRY therefore
    ' fails at the phone book (ImportStaticCacheOLD).
    Private Const VERS_CISTERA As Int32 = VERS_BOXES_ORIG_TYPE
    ''' <summary>
    ''' Every table threshold in this block is an alias of VERS_BOXES_ORIG_TYPE. Changing that one
    ''' constant moves all of them together, and a source one version below it has every one of
    ''' these tables skipped.
    ''' </summary>
    Private Const VERS_CSR_INFO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_DEVICE_SUPERVISION As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_EMAIL As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_ENCRYPT_COMMS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_EXT_SUPER_LIST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_FILE_STORE As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_INFORMACAST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_LOCKDOWN_LIST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_MQTT As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_POLYCOM As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_RCA_PROPS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SIP_INTERCOM As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SNMP As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_STATIC_CACHE_MERGE As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SYNAPPS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_THREAT_LEVELS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VERSION_INFO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VIDEO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VLAN As Int32 = VERS_BOXES_ORIG_TYPE

    ''' <summary>
    ''' Counts RaiseProgress calls, capped at NUM_LOAD_STEPS. m_LoadProgress holds the percentage
    ''' derived from it, which is the value last sent with ProgressMade.
    ''' </summary>
    Private m_LoadStep As Integer = 0
    Private m_LoadProgress As Integer = 0
    ''' <summary>
    ''' Guards Dispose so that CloseConnections runs at most once per instance.
    ''' </summary>
    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' True when the security tables are converted too (ConvertDB) and the BaseAccess it opens
    ''' may use security.
    ''' </summary>
    Private AllowSecurity As Boolean = False

#End Region

#Region "Methods"

    ''' <summary>
    ''' Only stores the arguments; no database connection is opened here. DEVINFO is later indexed
    ''' by each box's DevType in ImportBoxes to test LSSDevice, SeparateHost and AlwaysSecureComm.
    ''' </summary>
    Public Sub New(ByVal DevInfo As VoipDeviceInfo.DeviceInfo, ByVal AllowSecurity As Boolean)
        Me.DEVINFO = DevInfo
        Me.AllowSecurity = AllowSecurity
    End Sub

    ''' <summary>
    ''' The flag is set before CloseConnections runs. A second Dispose therefore does nothing, even
    ''' when the first close failed part way. Errors are swallowed, so Dispose never throws to its
    ''' caller.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If (Not (m_Disposed)) Then
                m_Disposed = True
                CloseConnections()
            End If

        Catch ex As Exception
            'IGNORE ERROR

        End Try
    End Sub

    ''' <summary>
    ''' Closes and releases both database hosts. Returns False when closing failed.
    ''' </summary>
    Private Function CloseConnections() As Boolean
        ' The old host is disposed first. If its Dispose throws, m_HostOld keeps its reference and
        ' m_HostNew is not touched, and the method returns False. Each field is cleared only after
        ' its own Dispose succeeds.
        Try
            If (m_HostOld IsNot Nothing) Then
                m_HostOld.Dispose()
                m_HostOld = Nothing
            End If

            If (m_HostNew IsNot Nothing) Then
                m_HostNew.Dispose()
                m_HostNew = Nothing
            End If

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' True when the row's MacNum is one of the MAC addresses being dropped.
    ''' </summary>
    Private Function DoDropRow(ByVal dbRow As DataRow, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' With DropMacs Nothing or empty, the row is never read. Tables whose rows are not tested
        ' this way therefore do not need a MacNum column. A MacNum that cannot be converted by
        ' CStr, such as DBNull, makes CStr throw; the Catch then returns False, so the row is kept
        ' rather than dropped.
        Try
            Dim sMac As String
            Dim Result As Boolean = False

            If ((DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0)) Then
                sMac = CStr(dbRow("MacNum"))
                If (DropMacs.Contains(sMac)) Then
                    Result = True
                End If
            End If

            Return Result

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Counts one progress step and raises ProgressMade with the message and the percentage done.
    ''' </summary>
    Private Sub RaiseProgress(ByVal msgStr As String)
        ' The step only moves forward while below NUM_LOAD_STEPS. Calls beyond the 122nd still
        ' raise the event, but they repeat 100 percent.
        Try
            If (m_LoadStep < NUM_LOAD_STEPS) Then
                m_LoadStep += 1
            End If
            ' Pulls the step back when it was set above NUM_LOAD_STEPS from outside this method.
            If (m_LoadStep > NUM_LOAD_STEPS) Then
                m_LoadStep = NUM_LOAD_STEPS
            End If

            ' Integer division floors the result. For example, step 61 gives 6100 \ 122 = 50, step
            ' 1 gives 100 \ 122 = 0, and only step 122 reaches 100.
            m_LoadProgress = (m_LoadStep * 100) \ NUM_LOAD_STEPS
            If (m_LoadProgress > 100) Then m_LoadProgress = 100

        Catch ex As Exception
            ' A failure in the arithmetic is only traced. The Finally block still raises the event
            ' with whatever m_LoadProgress held before.
            Trace.WriteLine(ex.ToString)

        Finally
            Try
                ' A fresh ProgressArgs is made for each call. Handler exceptions are swallowed
                ' here, so a failing listener cannot abort the conversion that is reporting
                ' progress.
                RaiseEvent ProgressMade(Me, New ProgressArgs(msgStr, m_LoadProgress))
            Catch ex As Exception
                'IGNORE ERROR
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Starts ConvertDB on a thread of the pool; EndConvertDB waits for it and returns its result
    ''' and error message.
    ''' </summary>
    Public Function BeginConvertDB(ByVal SrcFile As String, ByVal SrcProvider As DataCommon.DataProviders, ByVal DstFile As String, ByVal DefaultFile As String,
                                   ByVal DBPasswd As String, ByVal LoadItems As HashSet(Of DataFlags), ByVal Token As Threading.CancellationToken,
                                   ByVal Callback As AsyncCallback) As IAsyncResult
        ' The delegate takes ErrorMsg ByRef. BeginInvoke receives only this local's value, and the
        ' message ConvertDB writes reaches the caller only through EndConvertDB's ErrorMsg.
        Dim ErrorMsg As String = ""
        ' The delegate is bound to this instance. The conversion therefore works on this object's
        ' hosts and on m_LoadStep, which overlapping conversions on one instance would share.
        Dim Convert As New ConvertDBDelegate(AddressOf ConvertDB)

        ' The final Nothing is the AsyncState. Callback, when given, is invoked on the worker
        ' thread once ConvertDB returns.
        Return Convert.BeginInvoke(SrcFile, SrcProvider, DstFile, DefaultFile, DBPasswd, LoadItems, Token, ErrorMsg, Callback, Nothing)
    End Function

    Public Function EndConvertDB(ByRef ErrorMsg As String, ByVal Result As IAsyncResult) As Boolean
        Dim Convert As ConvertDBDelegate

        ' Result must be the IAsyncResult returned by BeginConvertDB. Any other implementation
        ' fails this cast with an InvalidCastException before anything is awaited.
        Convert = CType(CType(Result, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ConvertDBDelegate)
        ' EndInvoke blocks until ConvertDB finishes and copies out its ByRef ErrorMsg. An
        ' exception thrown inside ConvertDB is rethrown here, on the caller's thread.
        Return Convert.EndInvoke(ErrorMsg, Result)
    End Function

    ''' <summary>
    ''' Copies BOXES from the old database field by field, so columns absent from older versions
    ''' get defaults, and skips LSS device types while recording their MACs in SkipBoxIDs (a new
    ''' set, so the caller sees only this run's drops). For sources before VERS_BOX_PROPS, one
    ''' PROPERTIES row per kept box is also made from BOXES columns.
    ''' </summary>
    Private Function ImportBoxes(ByVal OldDBVersion As Integer, ByRef SkipBoxIDs As HashSet(Of String)) As Boolean
        Dim TransID As String = ""
        Dim TransOK As Boolean = True
        Dim NoProperties As Boolean
        Dim sMacNum As String
        Dim nType As Integer
        Dim vMajor As Integer
        Dim vMinor As Integer
        Dim ScanState As Integer
        Dim Model As String
        Dim TempZone As Integer
        Dim drNew As DataRow
        Dim drProps As DataRow
        ' Rows are read, and later inserted, in MacNum order.
        Dim Sql As String = "SELECT * FROM BOXES ORDER BY MacNum"
        ' The condition never holds, so this query returns no rows. Its adapter exists only to
        ' load the PROPERTIES schema and to let the command builder derive an INSERT.
        Dim SqlProps As String = "SELECT * FROM PROPERTIES WHERE 1=2"

        Try
            ' A new set is assigned before anything can fail. The caller never sees drops from an
            ' earlier run, and after an exception it holds only the MACs recorded up to that
            ' point.
            SkipBoxIDs = New HashSet(Of String)

            'PROPERTIES FIELDS DON'T EXIST IN VERSIONS < 8
            NoProperties = (OldDBVersion < VERS_BOX_PROPS)

            ' The old table is read before a transaction is opened on the new database. A read
            ' failure lands in the Catch with TransID still empty, and nothing has been written.
            Using dtOld As DataTable = m_HostOld.FillDataTable("BOXES", Sql, True)
                ' An empty BOXES table writes nothing and returns True with an empty SkipBoxIDs.
                If dtOld.Rows.Count > 0 Then
                    ' TransID is what the Catch hands back to Transaction_Rollback, so it must be
                    ' filled here before any insert can throw.
                    If Not m_HostNew.Transaction_Begin(TransID) Then
                        TransOK = False
                    Else
                        Using dtNew As New DataTable("BOXES"), dtProps As New DataTable("PROPERTIES")
                            Using daNew As Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(Sql), daProps As Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlProps)
                                ' The new row layout comes from the current database's own schema,
                                ' not from the old table. This is why every column written below
                                ' has to exist in the new BOXES table.
                                daNew.FillSchema(dtNew, SchemaType.Source)
                                If NoProperties Then
                                    ' For sources at or above VERS_BOX_PROPS, dtProps stays
                                    ' without columns and rows. Its save step below is then
                                    ' skipped.
                                    daProps.FillSchema(dtProps, SchemaType.Source)
                                End If

                                For Each drOld As DataRow In dtOld.Rows
                                    ' These five columns are read for every row without a version
                                    ' test. A DBNull in any of them makes CStr or CInt throw, and
                                    ' the whole BOXES import is rolled back.
                                    sMacNum = CStr(drOld("MacNum"))
                                    nType = CInt(drOld("DevType"))
                                    vMajor = CInt(drOld("SoftwareMajor"))
                                    vMinor = CInt(drOld("SoftwareMinor"))
                                    ScanState = CInt(drOld("ScanState"))

                                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                                    If DEVINFO(nType).LSSDevice Then
                                        ' A dropped box gets neither a BOXES row nor a PROPERTIES
                                        ' row. ImportBoxList and the other importers take such a
                                        ' set as DropMacs to drop rows that belong to these MACs.
                                        SkipBoxIDs.Add(sMacNum)
                                        Continue For
                                    End If

                                    drNew = dtNew.NewRow()
                                    drNew("MacNum") = sMacNum
                                    ' Every converted box starts unverified and not yet asked
                                    ' about unsecure communication, whatever the source held.
                                    drNew("WasVerified") = False
                                    drNew("AskedUnsecure") = False
                                    drNew("IPAddress") = drOld("IPAddress")
                                    drNew("BoxName") = drOld("BoxName")
                                    drNew("DevType") = drOld("DevType")
                                    drNew("Channels") = drOld("Channels")
                                    drNew("Inputs") = drOld("Inputs")
                                    drNew("Relays") = drOld("Relays")
                                    drNew("SoftwareMajor") = drOld("SoftwareMajor")
                                    drNew("SoftwareMinor") = drOld("SoftwareMinor")
                                    drNew("ToolVersMajor") = drOld("ToolVersMajor")
                                    drNew("ToolVersMinor") = drOld("ToolVersMinor")
                                    drNew("ScanState") = drOld("ScanState")
                                    drNew("UpdateRequired") = drOld("UpdateRequired")
                                    drNew("ResetRequired") = drOld("ResetRequired")
                                    drNew("lastupdatename") = drOld("lastupdatename")
                                    drNew("lastupdatetime") = drOld("lastupdatetime")
                                    drNew("dialcodelength") = drOld("dialcodelength")
                                    drNew("StartupRev") = drOld("StartupRev")

                                    'Strip "VIP-" from model number
                                    Model = CStr(drOld("Model"))
                                    ' InStr is 1-based, so only a leading prefix is removed. For
                                    ' example, "VIP-1234" becomes Mid(Model, 5) = "1234", while
                                    ' "X-VIP-1" stays as it is.
                                    If InStr(Model, "VIP-") = 1 Then
                                        Model = Mid(Model, Len("VIP-") + 1)
                                    End If
                                    drNew("Model") = Model

                                    If OldDBVersion >= VERS_DOMAINNAME Then drNew("DomainName") = drOld("DomainName") Else drNew("DomainName") = ""
                                    If OldDBVersion >= VERS_JUSTSCANNED Then drNew("JustScanned") = drOld("JustScanned") Else drNew("JustScanned") = False

                                    ' Before VERS_HOSTNAME, HostName is derived from the device
                                    ' type and its software revision vMajor.vMinor. It is empty
                                    ' when SeparateHost applies at that revision; otherwise it is
                                    ' the box's BoxName.
                                    If OldDBVersion >= VERS_HOSTNAME Then
                                        drNew("HostName") = drOld("HostName")
                                    ElseIf DEVINFO(nType).SeparateHost.HasFeature(vMajor, vMinor, 0) Then
                                        'BoxNames cannot be a host name
                                        drNew("HostName") = ""
                                    Else
                                        'use the original BoxName as the Host Name
                                        drNew("HostName") = drOld("BoxName")
                                    End If
                                    'A domain name is kept only together with a host name
                                    If Len(drNew("HostName")) = 0 Then
                                        ' This runs after DomainName was copied. A version-9
                                        ' source whose device gets an empty HostName therefore
                                        ' also loses a non-empty DomainName.
                                        drNew("DomainName") = ""
                                    End If

                                    If OldDBVersion >= VERS_WAS_REPLACED Then drNew("WasReplaced") = drOld("WasReplaced") Else drNew("WasReplaced") = False

                                    ' Below this threshold, the Replace revisions are filled from
                                    ' the box's current SoftwareMajor, SoftwareMinor and
                                    ' StartupRev. The stored replacement revision then equals the
                                    ' running one.
                                    If OldDBVersion >= VERS_REPLACE_REVS Then
                                        drNew("ReplaceMajor") = drOld("ReplaceMajor")
                                        drNew("ReplaceMinor") = drOld("ReplaceMinor")
                                        drNew("ReplaceStartup") = drOld("ReplaceStartup")
                                    Else
                                        drNew("ReplaceMajor") = drOld("SoftwareMajor")
                                        drNew("ReplaceMinor") = drOld("SoftwareMinor")
                                        drNew("ReplaceStartup") = drOld("StartupRev")
                                    End If

                                    If OldDBVersion >= VERS_FIRM_SUGGEST Then drNew("FirmSuggest") = drOld("FirmSuggest") Else drNew("FirmSuggest") = False
                                    ' SecureStamp is never carried over; every converted box gets
                                    ' an empty stamp.
                                    drNew("SecureStamp") = ""
                                    If OldDBVersion >= VERS_PLATFORM_REV Then drNew("PlatformRev") = drOld("PlatformRev") Else drNew("PlatformRev") = ""
                                    If OldDBVersion >= VERS_USE_DEFAULTS Then drNew("UseDefaults") = drOld("UseDefaults") Else drNew("UseDefaults") = False

                                    If OldDBVersion >= VERS_BUILD_REVS Then
                                        drNew("SoftwareBuild") = drOld("SoftwareBuild")
                                        drNew("ReplaceBuild") = drOld("ReplaceBuild")
                                    Else
                                        drNew("SoftwareBuild") = 0
                                        drNew("ReplaceBuild") = 0
                                    End If

                                    ' VERS_INPUT_CONFIG_MAIN, VERS_ONE_WAY_FLAG and
                                    ' VERS_HAS_DEFAULT_GROUP follow the same >= rule as the
                                    ' constants at the top of this class.
                                    If OldDBVersion >= VERS_INPUT_CONFIG_MAIN Then drNew("InputConfig") = drOld("InputConfig") Else drNew("InputConfig") = VoipDeviceInfo.DeviceEnums.InputConfigs.Unknown
                                    If OldDBVersion >= VERS_PLATFORM_TAG Then drNew("PlatformTag") = drOld("PlatformTag") Else drNew("PlatformTag") = ""
                                    If OldDBVersion >= VERS_ONE_WAY_FLAG Then drNew("OneWayFlag") = drOld("OneWayFlag") Else drNew("OneWayFlag") = False

                                    ' Below VERS_USE_SECURE, ScanState 10 gives False. Every other
                                    ' state takes the device type's AlwaysSecureComm result.
                                    If OldDBVersion >= VERS_USE_SECURE Then
                                        drNew("UseSecure") = drOld("UseSecure")
                                    ElseIf ScanState = 10 Then
                                        'Unsecure device in // scan
                                        drNew("UseSecure") = False
                                    Else
                                        'New secure device in // scan, or existing device still communicating unsecure
                                        drNew("UseSecure") = DEVINFO(nType).AlwaysSecureComm()
                                    End If

                                    If OldDBVersion >= VERS_FLASHERS Then drNew("Flashers") = drOld("Flashers") Else drNew("Flashers") = 0
                                    If OldDBVersion >= VERS_HAS_DEFAULT_GROUP Then drNew("HasDefaultGroup") = drOld("HasDefaultGroup") Else drNew("HasDefaultGroup") = False
                                    'Without a stored original type, the box keeps its own type for features
                                    If OldDBVersion >= VERS_BOXES_ORIG_TYPE Then drNew("OrigType") = drOld("OrigType") Else drNew("OrigType") = drOld("DevType")

                                    'Columns whose first version is not known here: copied when the source has them
                                    drNew("VirtRelays") = If(dtOld.Columns.Contains("VirtRelays"), drOld("VirtRelays"), 0)
                                    ' Columns.Contains tests the old table's schema, so every row
                                    ' of one source takes the same branch. If yields Object, so a
                                    ' 0, an empty string or a False default is stored as is.
                                    drNew("AuxInputs") = If(dtOld.Columns.Contains("AuxInputs"), drOld("AuxInputs"), 0)
                                    drNew("SerialPorts") = If(dtOld.Columns.Contains("SerialPorts"), drOld("SerialPorts"), 0)
                                    drNew("InputChannels") = If(dtOld.Columns.Contains("InputChannels"), drOld("InputChannels"), 0)
                                    drNew("FirmwareTag") = If(dtOld.Columns.Contains("FirmwareTag"), drOld("FirmwareTag"), "")
                                    drNew("TimeRev") = If(dtOld.Columns.Contains("TimeRev"), drOld("TimeRev"), "")
                                    drNew("WasRecovered") = If(dtOld.Columns.Contains("WasRecovered"), drOld("WasRecovered"), False)
                                    drNew("EncryptGroup") = If(dtOld.Columns.Contains("EncryptGroup"), drOld("EncryptGroup"), "")
                                    drNew("CommState") = If(dtOld.Columns.Contains("CommState"), drOld("CommState"), 0)

                                    ' The BOXES row is queued before its PROPERTIES row. Both
                                    ' tables are written only after the loop, inside the same
                                    ' transaction.
                                    dtNew.Rows.Add(drNew)

                                    '*** CONVERT TABLES IF NO PROPERTIES EXISTED (VERSION 7 OR EARLIER) ***
                                    If NoProperties Then
                                        'BoxTimeZone converted to a minutes-offset; the rest are the
                                        'defaults ImportProperties gives older rows
                                        TempZone = CInt(drOld("boxtimezone"))
                                        ' HoursOffset is the mapped hour offset and TimeOffset is
                                        ' that value times 60. If the mapping gives -5 for
                                        ' TempZone, the row stores HoursOffset -5, TimeOffset -300
                                        ' and MinsOffset 0.
                                        drProps = dtProps.NewRow()
                                        drProps("MacNum") = sMacNum
                                        drProps("LogLevel") = drOld("loglevel")
                                        drProps("BoxTimeZone") = TempZone
                                        drProps("TimeOffset") = VoipDeviceInfo.DeviceInfo.MapVIPTimeZoneToOffset(TempZone) * 60
                                        drProps("HoursOffset") = VoipDeviceInfo.DeviceInfo.MapVIPTimeZoneToOffset(TempZone)
                                        drProps("MinsOffset") = 0
                                        drProps("UseDST") = True
                                        drProps("PreDelay") = 500
                                        drProps("PostDelay") = 250
                                        drProps("DoorTime") = 5
                                        drProps("HoldTime") = 10
                                        drProps("Threshold") = 1500
                                        drProps("XmtDelay") = 10
                                        drProps("SIPTrunk") = False
                                        drProps("Fmt24Hour") = False
                                        drProps("RelayCtl") = 0 'MANUAL
                                        drProps("SIPActive") = True
                                        drProps("GMCastActive") = True
                                        drProps("PosixString") = ""
                                        drProps("InputConfig") = VoipDeviceInfo.DeviceEnums.InputConfigs.Unknown
                                        drProps("SIPTransport") = 0
                                        drProps("GfSupervision") = False
                                        drProps("GfSupLogMsg") = ""
                                        drProps("GfSupRptInterval") = 0
                                        drProps("GfSupExtDialCode") = ""
                                        drProps("SpeakerType") = VoipDeviceInfo.DeviceEnums.SpeakerTypes.DefaultSpeaker
                                        drProps("DisablePageOverride") = False
                                        drProps("OutputFilter") = 0
                                        drProps("SIPDevCert") = ""
                                        drProps("ExtStatusEnabled") = False
                                        drProps("ExtStatusBankID") = 0
                                        drProps("GlobalPageVol") = 0
                                        drProps("MCLoopBlocking") = False
                                        ' This yields exactly one PROPERTIES row per kept box,
                                        ' under the same MacNum. Skipped LSS boxes get none.
                                        dtProps.Rows.Add(drProps)
                                    End If
                                Next

                                '*** SAVE DATA ROWS IN NEW DATAFILE ***
                                If dtNew.Rows.Count > 0 Then
                                    ' Every row in dtNew was created by NewRow and Rows.Add, so
                                    ' only an INSERT is needed. The builder derives it from the
                                    ' adapter's SELECT on BOXES.
                                    Using cmdBldr As Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(daNew)
                                        daNew.InsertCommand = cmdBldr.GetInsertCommand
                                        m_HostNew.PerformUpdate(daNew, dtNew)
                                    End Using
                                End If

                                '*** SAVE PROPERTY ROWS IN NEW DATAFILE ***
                                If dtProps.Rows.Count > 0 Then
                                    ' PROPERTIES is written after BOXES inside the one
                                    ' transaction. A throw in either save reaches the Catch and
                                    ' rolls back both tables.
                                    Using cmdBldr As Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(daProps)
                                        daProps.InsertCommand = cmdBldr.GetInsertCommand
                                        m_HostNew.PerformUpdate(daProps, dtProps)
                                    End Using
                                End If
                            End Using
                        End Using

                        ' The commit's own result becomes the return value. A failed commit
                        ' therefore reports False even though every insert went through.
                        If TransOK Then
                            TransOK = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            ' True also covers the case of an empty source table, where no transaction was opened.
            Return TransOK

        Catch ex As Exception
            ' This is also reached when the old read failed before Transaction_Begin, with TransID
            ' still empty. Rows already added to SkipBoxIDs stay in the caller's set.
            m_HostNew.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Copies BOXLIST from the old database, dropping a row when its device (MacNum) or its listed
    ''' device (ItemMac) is one of DropMacs.
    ''' </summary>
    Private Function ImportBoxList(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim TransID As String = ""
        Dim TransOK As Boolean = True
        Dim bDropRow As Boolean
        Dim drNew As DataRow
        ' There is no ORDER BY, so rows are inserted in whatever order the old database returns
        ' them.
        Dim Sql As String = "SELECT * FROM BOXLIST"

        Try
            Using dtOld As DataTable = m_HostOld.FillDataTable("BOXLIST", Sql, True)
                ' An empty BOXLIST table writes nothing and returns True.
                If dtOld.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(TransID) Then
                        TransOK = False
                    Else
                        Using dtNew As New DataTable("BOXLIST")
                            Using daNew As Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(Sql)
                                daNew.FillSchema(dtNew, SchemaType.Source)

                                For Each drOld As DataRow In dtOld.Rows
                                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                                    'DROP DEVICE ITEM FIRST (MAC NUM), THEN RELATED ITEM (ITEM MAC)
                                    bDropRow = DoDropRow(drOld, DropMacs)
                                    ' A row is also dropped when it lists a dropped device, so no
                                    ' list entry is left pointing at a removed box. For example,
                                    ' with DropMacs holding B, a row with MacNum A and ItemMac B
                                    ' is dropped. This CStr is outside DoDropRow's own Catch, so a
                                    ' DBNull ItemMac throws and rolls back the whole table; that
                                    ' only happens when DropMacs is non-empty.
                                    If (Not bDropRow) AndAlso (DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0) Then
                                        bDropRow = DropMacs.Contains(CStr(drOld("ItemMac")))
                                    End If

                                    If Not bDropRow Then
                                        drNew = dtNew.NewRow()
                                        ' These seven columns are copied without a version test,
                                        ' so every accepted source version must have them in
                                        ' BOXLIST.
                                        drNew("MacNum") = drOld("MacNum")
                                        drNew("ItemMac") = drOld("ItemMac")
                                        drNew("BoxName") = drOld("BoxName")
                                        drNew("DevType") = drOld("DevType")
                                        drNew("Channels") = drOld("Channels")
                                        drNew("SoftwareMajor") = drOld("SoftwareMajor")
                                        drNew("SoftwareMinor") = drOld("SoftwareMinor")
                                        'IPAddr exists only from VERS_BOXLIST_IP; older rows get an empty address
                                        If OldDBVersion >= VERS_BOXLIST_IP Then drNew("IPAddr") = drOld("IPAddr") Else drNew("IPAddr") = ""
                                        ' Only kept rows are added, so dtNew can end up empty even
                                        ' when the source had rows. The save below is then
                                        ' skipped, but the transaction is still committed.
                                        dtNew.Rows.Add(drNew)
                                    End If
                                Next

                                ' The rows are all additions, so the builder only has to supply
                                ' the INSERT for BOXLIST.
                                If dtNew.Rows.Count > 0 Then
                                    Using cmdBldr As Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(daNew)
                                        daNew.InsertCommand = cmdBldr.GetInsertCommand
                                        m_HostNew.PerformUpdate(daNew, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using

                        ' As in ImportBoxes, the commit result decides the return value.
                        If TransOK Then
                            TransOK = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            Return TransOK

        Catch ex As Exception
            ' This covers a failed old read as well as a failed insert. Either way the caller only
            ' sees False, and the detail goes to the trace output.
            m_HostNew.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

#End Region

End Class
