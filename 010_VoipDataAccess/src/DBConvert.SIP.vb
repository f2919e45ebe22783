' Copies the SIP configuration tables of an older database into the new one, with one import
' function per table: SIP channels, SIP extensions, SIP servers and the static cache. Each
' function reads rows from m_HostOld, skips rows that DoDropRow flags for the DropMacs set, and
' builds new rows against the new table's schema. It then inserts them through an adapter whose
' insert command comes from a command builder, all inside one m_HostNew transaction. Columns that
' the old schema version (OldDBVersion) lacks get fixed defaults, chosen by comparing that version
' with the VERS_SIP_* constants or with literal thresholds. A function returns False when the
' transaction cannot begin, when commit fails, or after rolling back on an exception.
Imports System.Data.Common
Imports Nortavio.Common
Imports Nortavio.Common.ByteMethods

Partial Public Class DBConvert
    Implements IDisposable
    Implements IProgressEvent

    ''' <summary>
    ''' Schema-version thresholds: when OldDBVersion is at or above one, the matching old columns
    ''' exist and are copied; below it a default is written instead. Other thresholds in this file
    ''' appear as literals.
    ''' </summary>
    Private Const VERS_SIP_ADDR As Integer = 24
    Private Const VERS_SIP_SEC_AUTO_DEST As Integer = 44
    Private Const VERS_SIP_EXT_TIMERS As Integer = 71
    Private Const VERS_SIP_RELAY_TONE As Integer = 76
    Private Const VERS_SIP_VIP_CHANNELS As Integer = 201
    Private Const VERS_SIP_TLS As Integer = 222
    Private Const VERS_SIP_RING_TIMEOUT As Integer = 228

    ''' <summary>
    ''' Copies SIPCHANNELS rows, ordered by MacNum and Channel, into the new database and fills
    ''' columns the old version lacks with defaults. For old versions below 11 it also creates one
    ''' SIPEXTENSIONS row per channel, taking the per-extension fields from the channel row. Returns
    ''' True when the old table is empty or the commit succeeds.
    ''' </summary>
    Private Function ImportSIPChannels(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim Success As Boolean = True
        Dim TransGuid As String = ""
        Dim bConvertExtensions As Boolean = False
        ' For example, version 10 sets this flag and version 11 does not, so only pre-11 databases
        ' get generated extension rows.
        If OldDBVersion < 11 Then bConvertExtensions = True

        Try
            ' The same select text is given to the new host's adapter, so the command builder
            ' derives the insert for the new SIPCHANNELS table from it.
            Dim cmd As String = "SELECT * FROM SIPCHANNELS ORDER BY MacNum, Channel"
            ' The always-false condition returns no rows; this adapter only supplies the
            ' SIPEXTENSIONS schema and, through the command builder, its insert command.
            Dim ExtsCmd As String = "SELECT * FROM SIPEXTENSIONS WHERE 1=2"
            Using Table As DataTable = m_HostOld.FillDataTable("SIPCHANNELS", cmd, True)
                If Table.Rows.Count > 0 Then
                    ' The transaction is opened only when there is something to copy; an empty old
                    ' table returns True without touching the new database.
                    If m_HostNew.Transaction_Begin(TransGuid) = False Then
                        Success = False
                    Else
                        Using PutTable As New DataTable("SIPCHANNELS"),
                                da As DbDataAdapter = m_HostNew.GetDbDataAdapter(cmd),
                                ExtPutTable As New DataTable("SIPEXTENSIONS"),
                                extda As DbDataAdapter = m_HostNew.GetDbDataAdapter(ExtsCmd)
                            ' The put table takes the new database's columns, so every column
                            ' assigned below must exist in the new schema, while every Row(...)
                            ' read must exist in the old one.
                            da.FillSchema(PutTable, SchemaType.Source)
                            ' For version 11 and later ExtPutTable stays without columns and is
                            ' never written.
                            If bConvertExtensions Then
                                extda.FillSchema(ExtPutTable, SchemaType.Source)
                            End If

                            For Each Row As DataRow In Table.Rows
                                ' A dropped channel row also produces no derived extension row.
                                If DoDropRow(Row, DropMacs) Then Continue For

                                ' Kept as an Integer because the video port default for old
                                ' versions is computed from it; a DBNull channel would throw here
                                ' and end the import through the Catch.
                                Dim Channel As Integer = Row("Channel")
                                Dim NewRow As DataRow = PutTable.NewRow()
                                NewRow("MacNum") = Row("MacNum")
                                NewRow("Channel") = Row("Channel")
                                NewRow("PhoneNumber") = Row("PhoneNumber")
                                NewRow("UserName") = Row("UserName")
                                NewRow("Secret") = Row("Secret")
                                NewRow("CIDName") = Row("CIDName")
                                NewRow("CIDNumber") = Row("CIDNumber")
                                NewRow("ProxyAddress") = Row("ProxyAddress")
                                NewRow("RegisterProxy") = Row("RegisterProxy")
                                NewRow("ProxyPort") = Row("ProxyPort")
                                NewRow("SIPPort") = Row("SIPPort")
                                NewRow("RTPPort") = Row("RTPPort")
                                ' Each If below copies a column only from versions that have it.
                                ' For example, version 30 gets AutoDestination (9), VOXSilence,
                                ' Realm and the outbound values (11) and Description (24) copied,
                                ' but SecAutoDestination (44) becomes an empty string.
                                If OldDBVersion >= 9 Then
                                    NewRow("AutoDestination") = Row("AutoDestination")
                                Else
                                    NewRow("AutoDestination") = ""
                                End If
                                If OldDBVersion >= VERS_SIP_SEC_AUTO_DEST Then
                                    NewRow("SecAutoDestination") = Row("SecAutoDestination")
                                Else
                                    NewRow("SecAutoDestination") = ""
                                End If

                                If OldDBVersion >= 11 Then
                                    NewRow("VOXSilence") = Row("VOXSilence")
                                Else
                                    NewRow("VOXSilence") = False
                                End If

                                If OldDBVersion >= 11 Then
                                    NewRow("Realm") = Row("Realm")
                                Else
                                    NewRow("Realm") = ""
                                End If
                                If OldDBVersion >= 11 Then
                                    NewRow("OutboundProxy") = Row("OutboundProxy")
                                    NewRow("OutboundPort") = Row("OutboundPort")
                                Else
                                    NewRow("OutboundProxy") = ""
                                    ' Below version 11 the outbound port defaults to 5060 rather
                                    ' than 0.
                                    NewRow("OutboundPort") = 5060
                                End If

                                If OldDBVersion >= VERS_SIP_ADDR Then
                                    NewRow("Description") = Row("Description")
                                Else
                                    NewRow("Description") = ""
                                End If

                                ' Versions below 46 get zero idle and call timers and DNSSrv off.
                                If OldDBVersion >= 46 Then
                                    NewRow("IdleTimeout") = Row("IdleTimeout")
                                    NewRow("CallTimer") = Row("CallTimer")
                                Else
                                    NewRow("IdleTimeout") = 0
                                    NewRow("CallTimer") = 0
                                End If
                                If OldDBVersion >= 46 Then
                                    NewRow("DNSSrv") = Row("DNSSrv")
                                Else
                                    NewRow("DNSSrv") = False
                                End If
                                If OldDBVersion >= VERS_SIP_RELAY_TONE Then
                                    NewRow("RelayTone") = Row("RelayTone")
                                Else
                                    NewRow("RelayTone") = ""
                                End If

                                ' Before version 106 the video port comes from
                                ' VoipDeviceInfo.DeviceInfo.GetRTPVideoPort for this channel
                                ' number, so each channel gets whatever that method returns for
                                ' it, and the payload is set to 96.
                                If OldDBVersion >= 106 Then
                                    NewRow("RTPVideoPort") = Row("RTPVideoPort")
                                    NewRow("RTPVideoPayload") = Row("RTPVideoPayload")
                                Else
                                    NewRow("RTPVideoPort") = VoipDeviceInfo.DeviceInfo.GetRTPVideoPort(Channel)
                                    NewRow("RTPVideoPayload") = 96
                                End If

                                If OldDBVersion >= 115 Then
                                    NewRow("OptionsTimer") = Row("OptionsTimer")
                                    NewRow("KeepAliveTimer") = Row("KeepAliveTimer")
                                    NewRow("BusyMessage") = Row("BusyMessage")
                                Else
                                    NewRow("OptionsTimer") = 0
                                    ' Before version 115 the keep-alive timer defaults to 3600
                                    ' while the options timer is 0 and there is no busy message.
                                    NewRow("KeepAliveTimer") = 3600
                                    NewRow("BusyMessage") = ""
                                End If

                                If OldDBVersion >= VERS_SIP_VIP_CHANNELS Then
                                    NewRow("VIPChannels") = Row("VIPChannels")
                                Else
                                    NewRow("VIPChannels") = 0
                                End If
                                If OldDBVersion >= 207 Then
                                    NewRow("ReqDialCode") = Row("ReqDialCode")
                                Else
                                    NewRow("ReqDialCode") = False
                                End If

                                ' All six TLS and encryption columns share the version 222
                                ' threshold; older rows get 5061 for each TLS port and have
                                ' validation, SRTP and media encryption off. For example, version
                                ' 225 copies these but still gets 0 for RingTimeout (228) and both
                                ' volumes (234).
                                If OldDBVersion >= VERS_SIP_TLS Then
                                    NewRow("ProxyPortTLS") = Row("ProxyPortTLS")
                                    NewRow("SIPPortTLS") = Row("SIPPortTLS")
                                    NewRow("OutboundPortTLS") = Row("OutboundPortTLS")
                                    NewRow("ValidateCert") = Row("ValidateCert")
                                    NewRow("SRTP") = Row("SRTP")
                                    NewRow("EncryptMedia") = Row("EncryptMedia")
                                Else
                                    NewRow("ProxyPortTLS") = 5061
                                    NewRow("SIPPortTLS") = 5061
                                    NewRow("OutboundPortTLS") = 5061
                                    NewRow("ValidateCert") = False
                                    NewRow("SRTP") = False
                                    NewRow("EncryptMedia") = False
                                End If

                                If OldDBVersion >= VERS_SIP_RING_TIMEOUT Then
                                    NewRow("RingTimeout") = Row("RingTimeout")
                                Else
                                    NewRow("RingTimeout") = 0
                                End If

                                If OldDBVersion >= 234 Then
                                    NewRow("SIPRecVol") = Row("SIPRecVol")
                                    NewRow("SIPXmtVol") = Row("SIPXmtVol")
                                Else
                                    NewRow("SIPRecVol") = 0
                                    NewRow("SIPXmtVol") = 0
                                End If


                                ' Rows.Add leaves the row in the Added state, the state an
                                ' adapter's insert command acts on.
                                PutTable.Rows.Add(NewRow)

                                If bConvertExtensions Then '1-channel:1-extension for old systems
                                    ' StorePlay, PlayCount, AnnounceAll and OverrideAll come from
                                    ' the channel row. The remaining fields take the same defaults
                                    ' ImportSIPExtensions writes for old versions, such as
                                    ' MaxCalls 1 and CallPriority 35.
                                    Dim ExtRow As DataRow = ExtPutTable.NewRow()
                                    ExtRow("MacNum") = Row("MacNum")
                                    ExtRow("Channel") = Row("Channel")
                                    ExtRow("ExtensionNum") = 1
                                    ExtRow("ExtensionID") = ""
                                    ExtRow("Description") = ""
                                    ExtRow("StorePlay") = Row("StorePlay")
                                    ExtRow("PlayCount") = Row("PlayCount")
                                    ExtRow("AnnounceAll") = Row("AnnounceAll")
                                    ExtRow("OverrideAll") = Row("OverrideAll")
                                    ExtRow("IdleTimeout") = 0
                                    ExtRow("CallTimer") = 0
                                    ExtRow("FwdBusy") = ""
                                    ExtRow("AskGroup") = False


                                    ' Below version 9 the channel row has no NightRing or
                                    ' PreAnnounce, so NightRing is off and PreAnnounce is on.
                                    If OldDBVersion >= 9 Then
                                        ExtRow("NightRing") = Row("NightRing")
                                        ExtRow("PreAnnounce") = Row("PreAnnounce")
                                    Else
                                        ExtRow("NightRing") = False
                                        ExtRow("PreAnnounce") = True
                                    End If

                                    ExtRow("MaxCalls") = 1
                                    ExtRow("CallPriority") = 35
                                    ExtRow("NightRingGroup") = ""
                                    ExtRow("NightRingTone") = 0
                                    ExtRow("NightRingOffset") = 0

                                    ExtPutTable.Rows.Add(ExtRow)
                                End If
                            Next

                            ' Nothing is written when every row was dropped; otherwise the insert
                            ' command generated from the adapter's select is attached before
                            ' PerformUpdate receives the adapter and table.
                            If PutTable.Rows.Count > 0 Then
                                Using cb As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                    da.InsertCommand = cb.GetInsertCommand()
                                    m_HostNew.PerformUpdate(da, PutTable)
                                End Using
                            End If

                            ' Extension rows are written after the channel rows inside the same
                            ' transaction, so an exception in either write rolls both back.
                            If bConvertExtensions AndAlso ExtPutTable.Rows.Count > 0 Then
                                Using cb2 As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(extda)
                                    extda.InsertCommand = cb2.GetInsertCommand()
                                    m_HostNew.PerformUpdate(extda, ExtPutTable)
                                End Using
                            End If
                        End Using

                        ' The commit's result becomes the function's result.
                        If Success Then Success = m_HostNew.Transaction_Commit() Else m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using

            Return (Success)
        Catch ex As Exception
            ' Any exception, including a missing old column or a value that cannot convert, rolls
            ' back with the TransGuid passed to Transaction_Begin and returns False; the exception
            ' text goes to Trace.
            m_HostNew.Transaction_Rollback(TransGuid)
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Copies SIPEXTENSIONS rows and defaults the columns newer than OldDBVersion. For versions
    ''' below 71 the timers come from the new database's SIPCHANNELS row with channel 9999 and the
    ''' same MacNum. Channels must already be imported for those values to be found; otherwise they
    ''' are 0.
    ''' </summary>
    Private Function ImportSIPExtensions(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim Success As Boolean = True
        Dim TransGuid As String = ""

        Try
            Dim cmd As String = "SELECT * FROM SIPEXTENSIONS"
            ' Only channel-9999 rows are loaded, since that is the only channel the timer lookup
            ' below uses.
            Dim ChannelsCmd As String = "SELECT * FROM SIPCHANNELS WHERE Channel=" & CStr(9999)

            Using Table As DataTable = m_HostOld.FillDataTable("SIPEXTENSIONS", cmd, True)
                If Table.Rows.Count > 0 Then
                    If m_HostNew.Transaction_Begin(TransGuid) = False Then
                        Success = False
                    Else
                        Using PutTable As New DataTable("SIPEXTENSIONS"),
                                da As DbDataAdapter = m_HostNew.GetDbDataAdapter(cmd),
                                ChannelsTable As New DataTable("SIPCHANNELS"),
                                channelsda As DbDataAdapter = m_HostNew.GetDbDataAdapter(ChannelsCmd)
                            da.FillSchema(PutTable, SchemaType.Source)
                            ' The channel table is loaded only for versions that need the lookup.
                            ' FillSchema also brings the table's primary key, which Rows.Find
                            ' below depends on.
                            If OldDBVersion < VERS_SIP_EXT_TIMERS Then
                                channelsda.FillSchema(ChannelsTable, SchemaType.Source)
                                channelsda.Fill(ChannelsTable)
                            End If

                            For Each Row As DataRow In Table.Rows
                                If DoDropRow(Row, DropMacs) Then Continue For


                                Dim NewRow As DataRow = PutTable.NewRow()

                                ' Kept in locals because the timer lookup keys on them; Channel
                                ' must convert to Integer or the import ends in the Catch.
                                Dim Mac As String = Row("MacNum")
                                Dim Channel As Integer = Row("Channel")
                                NewRow("MacNum") = Mac
                                NewRow("Channel") = Channel
                                NewRow("ExtensionNum") = Row("ExtensionNum")
                                NewRow("ExtensionID") = Row("ExtensionID")
                                NewRow("StorePlay") = Row("StorePlay")
                                NewRow("PlayCount") = Row("PlayCount")
                                NewRow("AnnounceAll") = Row("AnnounceAll")
                                NewRow("OverrideAll") = Row("OverrideAll")
                                NewRow("NightRing") = Row("NightRing")
                                NewRow("PreAnnounce") = Row("PreAnnounce")

                                If OldDBVersion >= VERS_SIP_ADDR Then
                                    NewRow("Description") = Row("Description")
                                Else
                                    NewRow("Description") = ""
                                End If
                                Dim uiIdleTimeout As Integer = 0
                                Dim uiCallTimer As Integer = 0

                                ' For example, at version 50 an extension on channel 9999 for MAC
                                ' M takes IdleTimeout and CallTimer from channel row (M, 9999) if
                                ' it exists. An extension on any other channel, or with no
                                ' matching row, gets 0 for both; from version 71 on the
                                ' extension's own values are copied.
                                If OldDBVersion >= VERS_SIP_EXT_TIMERS Then
                                    uiIdleTimeout = Row("IdleTimeout")
                                    uiCallTimer = Row("CallTimer")
                                Else
                                    If Channel = 9999 Then
                                        ' Find compares these values positionally with
                                        ' ChannelsTable's primary key columns, so the order
                                        ' MacNum, Channel has to match that key.
                                        Dim pkey() As Object = {Mac, Channel}
                                        Dim ChanRow As DataRow = ChannelsTable.Rows.Find(pkey)
                                        If ChanRow IsNot Nothing Then
                                            uiIdleTimeout = ChanRow("IdleTimeout")
                                            uiCallTimer = ChanRow("CallTimer")
                                        End If
                                    End If
                                End If
                                NewRow("IdleTimeout") = uiIdleTimeout
                                NewRow("CallTimer") = uiCallTimer
                                ' Below 115 there is no busy forward and AskGroup is off; below
                                ' 147 MaxCalls and CallPriority default to 1 and 35, the same
                                ' values ImportSIPChannels gives extensions it creates.
                                If OldDBVersion >= 115 Then
                                    NewRow("FwdBusy") = Row("FwdBusy")
                                    NewRow("AskGroup") = Row("AskGroup")
                                Else
                                    NewRow("FwdBusy") = ""
                                    NewRow("AskGroup") = False
                                End If
                                If OldDBVersion >= 147 Then
                                    NewRow("MaxCalls") = Row("MaxCalls")
                                Else
                                    NewRow("MaxCalls") = 1
                                End If
                                If OldDBVersion >= 147 Then
                                    NewRow("CallPriority") = Row("CallPriority")
                                Else
                                    NewRow("CallPriority") = 35
                                End If
                                ' NightRingGroup arrives at version 206, tone and offset at 261;
                                ' below those they are empty and zero.
                                If OldDBVersion >= 206 Then
                                    NewRow("NightRingGroup") = Row("NightRingGroup")
                                Else
                                    NewRow("NightRingGroup") = ""
                                End If
                                If OldDBVersion >= 261 Then
                                    NewRow("NightRingTone") = Row("NightRingTone")
                                    NewRow("NightRingOffset") = Row("NightRingOffset")
                                Else
                                    NewRow("NightRingTone") = 0
                                    NewRow("NightRingOffset") = 0
                                End If

                                PutTable.Rows.Add(NewRow)
                            Next
                            ' As with channels, nothing is written when every row was dropped.
                            If PutTable.Rows.Count > 0 Then
                                Using cb As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                    da.InsertCommand = cb.GetInsertCommand()
                                    m_HostNew.PerformUpdate(da, PutTable)
                                End Using
                            End If
                        End Using

                        ' The commit's result becomes the function's result.
                        If Success Then Success = m_HostNew.Transaction_Commit() Else m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using

            Return (Success)
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(TransGuid)
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Copies SIPSERVERS rows as they are, except ServerPortTLS, which versions below 222 lack and
    ''' which then gets 5061. Uses the same drop filter and single-transaction pattern as the other
    ''' imports.
    ''' </summary>
    Private Function ImportSIPServers(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim Success As Boolean = True
        Dim TransGuid As String = ""

        Try
            Dim cmd As String = "SELECT * FROM SIPSERVERS"
            Using Table As DataTable = m_HostOld.FillDataTable("SIPSERVERS", cmd, True)
                If Table.Rows.Count > 0 Then
                    If m_HostNew.Transaction_Begin(TransGuid) = False Then
                        Success = False
                    Else
                        Using PutTable As New DataTable("SIPSERVERS"),
                                da As DbDataAdapter = m_HostNew.GetDbDataAdapter(cmd)
                            da.FillSchema(PutTable, SchemaType.Source)

                            For Each Row As DataRow In Table.Rows
                                If DoDropRow(Row, DropMacs) Then Continue For


                                Dim NewRow As DataRow = PutTable.NewRow()
                                NewRow("MacNum") = Row("MacNum")
                                NewRow("Channel") = Row("Channel")
                                NewRow("ServerID") = Row("ServerID")
                                NewRow("ServerAddress") = Row("ServerAddress")
                                NewRow("ServerPort") = Row("ServerPort")
                                ' Shares the VERS_SIP_TLS threshold with the channel TLS ports, so
                                ' server and channel TLS ports are copied or defaulted from the
                                ' same version cut.
                                If OldDBVersion >= VERS_SIP_TLS Then
                                    NewRow("ServerPortTLS") = Row("ServerPortTLS")
                                Else
                                    NewRow("ServerPortTLS") = 5061
                                End If
                                PutTable.Rows.Add(NewRow)
                            Next

                            If PutTable.Rows.Count > 0 Then
                                Using cb As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                    da.InsertCommand = cb.GetInsertCommand()
                                    m_HostNew.PerformUpdate(da, PutTable)
                                End Using
                            End If
                        End Using

                        If Success Then Success = m_HostNew.Transaction_Commit() Else m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using

            Return (Success)
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(TransGuid)
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Builds the new STATICCACHE table from two old tables in two passes. Pass 1 takes the old
    ''' STATICCACHE rows and gives each the same fixed MacNum literal. Pass 2 takes STATICENTRY rows
    ''' with their own MacNum, filtered through DoDropRow. Both passes collect into one table that
    ''' is inserted in one transaction.
    ''' </summary>
    Private Function ImportStaticCacheOLD(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim Success As Boolean = True
        Dim TransGuid As String = ""

        Try
            ' Unlike the other imports, the transaction opens even when both source tables are
            ' empty; a failed begin returns False before any reads.
            If m_HostNew.Transaction_Begin(TransGuid) = False Then
                Return (False)
            End If

            Dim stCmd As String
            Dim stMac As String, bDropRow As Boolean

            ' This select only serves the new database's adapter, giving it the STATICCACHE schema
            ' and, later, the insert command.
            stCmd = "SELECT * FROM STATICCACHE"
            Using StaticCache As New DataTable("STATICCACHE"),
                    da As DbDataAdapter = m_HostNew.GetDbDataAdapter(stCmd)
                da.FillSchema(StaticCache, SchemaType.Source)

                ' Pass order sets the row order in StaticCache: all cache rows sorted by DialCode,
                ' then entries sorted by MacNum and DialCode.
                For iPass As Integer = 1 To 2
                    If iPass = 1 Then
                        stCmd = "SELECT * FROM STATICCACHE ORDER BY DialCode"
                    Else
                        stCmd = "SELECT * FROM STATICENTRY ORDER BY MacNum, DialCode"
                    End If

                    Using Table As DataTable = m_HostOld.FillDataTable("CACHETABLE", stCmd, True)
                        If Table.Rows.Count > 0 Then
                            For Each Row As DataRow In Table.Rows

                                If iPass = 1 Then
                                    ' Pass-1 rows are never dropped, and their MacNum column is
                                    ' not read.
                                    stMac = "00-00-00-00-00-00"
                                    bDropRow = False
                                Else
                                    ' Only pass 2 reads MacNum from the row, and only its rows go
                                    ' through the DropMacs filter.
                                    stMac = Row("MacNum")
                                    bDropRow = DoDropRow(Row, DropMacs)
                                End If

                                ' Both passes copy the same four columns, so DialCode, IPAddress,
                                ' Channel and DevType must exist in both old tables.
                                If bDropRow = False Then
                                    Dim NewRow As DataRow = StaticCache.NewRow()
                                    NewRow("MacNum") = stMac
                                    NewRow("DialCode") = Row("DialCode")
                                    NewRow("IPAddress") = Row("IPAddress")
                                    NewRow("Channel") = Row("Channel")
                                    NewRow("DevType") = Row("DevType")
                                    StaticCache.Rows.Add(NewRow)
                                End If
                            Next
                        End If

                    End Using
                Next iPass

                ' A single write covers both passes; when neither produced rows nothing is
                ' inserted, but the transaction below is still committed.
                If StaticCache.Rows.Count > 0 Then
                    Using cb As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                        da.InsertCommand = cb.GetInsertCommand()
                        m_HostNew.PerformUpdate(da, StaticCache)
                    End Using
                End If
            End Using


            ' The commit's result becomes the function's result.
            If Success Then Success = m_HostNew.Transaction_Commit() Else m_HostNew.Transaction_Rollback()

            Return (Success)
        Catch ex As Exception
            ' Rolls back with the TransGuid from Transaction_Begin, so rows from both passes are
            ' discarded together.
            m_HostNew.Transaction_Rollback(TransGuid)
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try
    End Function

End Class
