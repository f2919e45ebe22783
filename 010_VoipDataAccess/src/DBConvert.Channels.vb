' Copies device rows of four configuration tables (CHANNELS, CISTERA, CLOCKGATEWAY and CLOCKINFO)
' from the old database reached through m_HostOld into the new database reached through m_HostNew.
' Columns that the old schema did not yet have are filled with fixed defaults. Each import
' function reads all old rows, skips those DoDropRow reports True for, builds matching rows
' against the schema read from the new database, inserts them with a builder-generated INSERT
' inside one transaction, and commits. Most functions choose between copying and defaulting by
' comparing OldDBVersion with the VERS_ constants or literal thresholds. ImportClockInfo instead
' checks which columns the loaded old table actually has. Defining TRACE keeps the Trace.WriteLine
' calls in the catch blocks compiled in.
#Const TRACE = True

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Nortavio.Common

Partial Public Class DBConvert
    Implements IDisposable
    Implements IProgressEvent

    'The entire converter is likely to fail if the the centralized database
    'is not updated with these tables first

    'This is considered the minumim version that can be converted to current version
    'Previous values are handled by methods in the other stages
    Const VERS_CHNL_AUX_INPUT      As Int32 = 31    'Added field ChnlExtPage 
    ''' <summary>
    ''' Each version constant is a lower bound tested with &gt;=. An old database whose version
    ''' equals the constant already has the listed columns, so they are copied; any lower version
    ''' gets the defaults set in the import functions.
    ''' </summary>
    Const VERS_DEBUG_PORTS         As Int32 = 40    'Added field ChnlSupEnable and ChnlUpdateTime
    Const VERS_LSS_TABLES          As Int32 = 50    'Added new tables DESTINATIONS, DURATIONS, GATEWAYS
    Const VERS_ROUTER              As Int32 = 60    'TABLES DESTINATIONS and GATEWAYS new fields and DROP TABLE DURATIONS
    Const VERS_SERIAL_FIELDS       As Int32 = 62    'TABLE CHANNELS added fields
    Const VERS_ONE_WAY_FLAG        As Int32 = 70    'TABLE CHANNELS added field OneWayFlag
    ''' <summary>
    ''' ImportCistera uses this: a version 116 database gets CistVolume = 50, while a version 117
    ''' database has its stored volume copied.
    ''' </summary>
    Const VERS_CISTERA_VOLUME      As Int32 = 117   'New field added to Cistera table
    Const VERS_HALF_DUPLEX         As Int32 = 140   'New field in CHANNELS table
    ''' <summary>
    ''' ImportChannels tests this twice with opposite conditions. At or above 213 the stored PageVol
    ''' is copied; below it, PageVol is seeded from the old xmtvol.
    ''' </summary>
    Const VERS_CHANNEL_PAGE_VOL    As Int32 = 213   'Added new PageVol field to the channels table
    Const VERS_EXTERNAL_VOLUMES    As Int32 = 226   'Added new fields to AudioSwitches
    Const VERS_NO_FWD_TIMEOUT      As Int32 = 227   'New field in CHANNELS table
    Const VERS_LINE_OUT_FLAG       As Int32 = 237   'Added new LineOutFlag field to the channels table
    Const VERS_CHNL_SUP_TEST_TIME  As Int32 = 238   'Added new SupTestTime field to the channels table
    Const VERS_RING_TONE_VALUE     As Int32 = 243   'Added new RingToneValue field to the channels table
    Const VERS_STEALTH_MODE        As Int32 = 246   'Added new StealthEnable and StealthPassword fields to the channels table
    Const VERS_CHNL_AUDIO_STATUS   As Int32 = 253   'Added new channel audio status fields to the channels table
    Const VERS_SECONDARY_SPEAKER   As Int32 = 259   'Added new SecondarySpeaker field to the channels table

    'Transfer records from the existing table to the new table
    'This also populates channel page volumes with previous channel volume
    Private Function ImportChannels(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim fResults As Boolean
        Dim fSqlSelectAll As String
        ' Handed to Transaction_Begin and later to Transaction_Rollback in the catch block. It is
        ' initialised so the catch can pass a value even when the exception is raised before
        ' Transaction_Begin runs.
        Dim LocalTransId As String = ""
        Dim oRow As DataRow
        Dim nRow As DataRow
        Dim fOldTable As DataTable
        Dim fNewTable As DataTable
        Dim fDbDataAdapter As DbDataAdapter
        Dim TransComplete As Boolean

        Try
            ' Starts True, so an empty old table, which never opens a transaction, reports
            ' success. It becomes False only when Transaction_Begin fails, and after that it takes
            ' the commit result.
            TransComplete = True

            ' Ordering by MacNum and then Channel makes the rows reach the new table grouped per
            ' device and in channel order. The same SELECT text is reused on the new database so
            ' the adapter and command builder see the new shape of the table.
            fSqlSelectAll = "SELECT * FROM CHANNELS ORDER BY MacNum, Channel"
            fOldTable = m_HostOld.FillDataTable("CHANNELS", fSqlSelectAll, True)

            Using fOldTable
                ' With no old rows, nothing is written and no transaction is opened, so there is
                ' nothing to commit or roll back.
                If fOldTable.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(LocalTransId) Then
                        TransComplete = False
                    Else
                        'Define an uninitialized table with the proper schema
                        fNewTable = New DataTable("CHANNELS")

                        ' fNewTable is never filled from the new database, so every row it holds
                        ' at update time is in the Added state and is sent as an INSERT.
                        Using fNewTable
                            ' The adapter runs against m_HostNew, so FillSchema below reads the
                            ' new schema's columns, types and keys. That is what lets each new row
                            ' carry columns the old table never had.
                            fDbDataAdapter = m_HostNew.GetDbDataAdapter(fSqlSelectAll)

                            Using fDbDataAdapter
                                'Fill the new table with the current schema from the database
                                fDbDataAdapter.FillSchema(fNewTable, SchemaType.Source)

                                ' Rows are visited in ORDER BY order. A row that DoDropRow reports
                                ' True for is left out entirely, so neither its values nor any
                                ' defaults reach the new table.
                                For Each oRow In fOldTable.Rows
                                    If Not DoDropRow(oRow, DropMacs) Then
                                        ' NewRow returns a detached row with the new schema, and
                                        ' columns not assigned below keep their column default.
                                        ' Reading a column the old table lacks, or assigning one
                                        ' the new schema lacks, throws. Control then goes to the
                                        ' catch, which rolls back the whole table.
                                        nRow = fNewTable.NewRow

                                        ' These columns are copied with no version check, so every
                                        ' old version passed in must already have them; they
                                        ' include the two columns the SELECT orders by.
                                        nRow("MacNum") = oRow("MacNum")
                                        nRow("Channel") = oRow("Channel")
                                        nRow("dialcode") = oRow("dialcode")
                                        nRow("autodestination") = oRow("autodestination")
                                        nRow("cidname") = oRow("cidname")
                                        nRow("cidnumber") = oRow("cidnumber")
                                        nRow("codectype") = oRow("codectype")
                                        nRow("fwdbusy") = oRow("fwdbusy")
                                        nRow("fwdnoanswer") = oRow("fwdnoanswer")
                                        nRow("numrings") = oRow("numrings")
                                        nRow("vox") = oRow("vox")
                                        nRow("recvol") = oRow("recvol")
                                        nRow("xmtvol") = oRow("xmtvol")

                                        'Added PageVol to previous XmtVol value at Rel 1.3.7 (DBVersion 213)
                                        'Default value is current XmtVol, but will be populated with VoIP Device setting during convert
                                        If OldDBVersion >= VERS_CHANNEL_PAGE_VOL Then nRow("PageVol") = oRow("PageVol")
                                        ' The If above and this one test the same constant with
                                        ' opposite conditions, so exactly one of them sets
                                        ' PageVol. For OldDBVersion 200, 200 < 213 and PageVol
                                        ' takes the old xmtvol; for 213 or later the stored
                                        ' PageVol is copied.
                                        If OldDBVersion < VERS_CHANNEL_PAGE_VOL Then nRow("PageVol") = oRow("xmtvol")

                                        'Added ExtRecVol and ExtXmtVol at Rel 1.3.9 (DBVersion 226)
                                        If OldDBVersion >= VERS_EXTERNAL_VOLUMES Then
                                            ' Below VERS_EXTERNAL_VOLUMES both external volumes
                                            ' start at 0. For example, a version 220 database
                                            ' copies PageVol but gets ExtRecVol = ExtXmtVol = 0.
                                            nRow("ExtRecVol") = oRow("ExtRecVol")
                                            nRow("ExtXmtVol") = oRow("ExtXmtVol")
                                        Else
                                            nRow("ExtRecVol") = 0
                                            nRow("ExtXmtVol") = 0
                                        End If

                                        'Added Privacy Tone at Rel 1.0.5 (DBVersion 8)
                                        If OldDBVersion >= 8 Then
                                            ' The literal thresholds in this function (8, 11, 16,
                                            ' 25, 46, 121, 136, 137, 147, 211, 245, 248, 255)
                                            ' follow the same >= rule as the VERS_ constants.
                                            nRow("privacytone") = oRow("privacytone")
                                        Else
                                            ' Most added flags default to False for older
                                            ' databases, but privacytone, PreAnnounce and
                                            ' RingbackTone default to True.
                                            nRow("privacytone") = True
                                        End If

                                        'Added Description (DBVersion 8)
                                        If OldDBVersion >= 8 Then
                                            nRow("Description") = oRow("Description")
                                        Else
                                            nRow("Description") = ""
                                        End If

                                        'Added DndOverride at Rel 1.0.6 (DBVersion 11)
                                        If OldDBVersion >= 11 Then
                                            nRow("dndoverride") = oRow("dndoverride")
                                        Else
                                            ' The default comes from
                                            ' VoipDeviceInfo.DefaultConstants rather than a
                                            ' literal, so changing that constant changes what
                                            ' databases below version 11 receive.
                                            nRow("dndoverride") = VoipDeviceInfo.DefaultConstants.DEF_DND_OVERRIDE
                                        End If

                                        'Added PreAnnounce at Rel 1.0.6 (DBVersion 11)
                                        If OldDBVersion >= 11 Then
                                            nRow("PreAnnounce") = oRow("PreAnnounce")
                                        Else
                                            nRow("PreAnnounce") = True
                                        End If

                                        'Added SecAutoDestination at Rel 1.1.2 (DBVersion 16)
                                        If OldDBVersion >= 16 Then
                                            nRow("secautodestination") = oRow("secautodestination")
                                        Else
                                            ' secautodestination, like Description, defaults to an
                                            ' empty string for databases below its threshold.
                                            nRow("secautodestination") = ""
                                        End If

                                        'Added RingbackTone at Rel 1.0.13 (DBVersion 25)
                                        If OldDBVersion >= 25 Then
                                            nRow("RingbackTone") = oRow("RingbackTone")
                                        Else
                                            nRow("RingbackTone") = True
                                        End If

                                        'Added IncompleteMsg at Rel 1.0.13 (DBVersion 25)
                                        If OldDBVersion >= 25 Then
                                            nRow("IncompleteMsg") = oRow("IncompleteMsg")
                                        Else
                                            nRow("IncompleteMsg") = False
                                        End If

                                        'Added AuxInput at Rel 1.0.18 (DBVersion 31)
                                        If OldDBVersion >= VERS_CHNL_AUX_INPUT Then
                                            nRow("AuxInput") = oRow("AuxInput")
                                        Else
                                            nRow("AuxInput") = False
                                        End If

                                        'Added IdleTimeout and CallTimer at Rel 1.1.6 (DBVersion 46)
                                        If OldDBVersion >= 46 Then
                                            ' IdleTimeout and CallTimer share one threshold, so
                                            ' the code treats an old database as having both
                                            ' columns or neither; below 46 both are 0.
                                            nRow("IdleTimeout") = oRow("IdleTimeout")
                                            nRow("CallTimer") = oRow("CallTimer")
                                        Else
                                            nRow("IdleTimeout") = 0
                                            nRow("CallTimer") = 0
                                        End If

                                        'Added Supervised, OneWayFlag, LineOutFlag, AutoDTMF, AutoAnswer, and DisableSpeaker fields
                                        If OldDBVersion >= VERS_SERIAL_FIELDS Then
                                            ' Each field in this group has its own threshold (62,
                                            ' 70, 237, 121, 136, 137), so a version between them
                                            ' gets some fields copied and others defaulted. For
                                            ' example, version 130 copies Supervised, OneWayFlag
                                            ' and AutoDTMF but defaults LineOutFlag, AutoAnswer
                                            ' and DisableSpeaker.
                                            nRow("Supervised") = oRow("Supervised")
                                        Else
                                            nRow("Supervised") = False
                                        End If
                                        If OldDBVersion >= VERS_ONE_WAY_FLAG Then
                                            nRow("OneWayFlag") = oRow("OneWayFlag")
                                        Else
                                            nRow("OneWayFlag") = False
                                        End If
                                        If OldDBVersion >= VERS_LINE_OUT_FLAG Then
                                            ' LineOutFlag's threshold of 237 is far above the
                                            ' others in this group. So it is still defaulted to
                                            ' False for versions 137 to 236, which already copy
                                            ' AutoDTMF, AutoAnswer and DisableSpeaker.
                                            nRow("LineOutFlag") = oRow("LineOutFlag")
                                        Else
                                            nRow("LineOutFlag") = False
                                        End If
                                        If OldDBVersion >= 121 Then                             'Rel 1.3.0 - Beta 5
                                            nRow("AutoDTMF") = oRow("AutoDTMF")
                                        Else
                                            nRow("AutoDTMF") = ""
                                        End If
                                        If OldDBVersion >= 136 Then                             'Rel 1.3.4
                                            nRow("AutoAnswer") = oRow("AutoAnswer")
                                        Else
                                            nRow("AutoAnswer") = False
                                        End If
                                        If OldDBVersion >= 137 Then                             'Rel 1.3.5
                                            nRow("DisableSpeaker") = oRow("DisableSpeaker")
                                        Else
                                            nRow("DisableSpeaker") = False
                                        End If

                                        'Added new HalfDuplex field in Rel 1.4.0 (DBVersion 140)
                                        If OldDBVersion >= VERS_HALF_DUPLEX Then
                                            nRow("HalfDuplex") = oRow("HalfDuplex")
                                        Else
                                            nRow("HalfDuplex") = False
                                        End If

                                        'Added Supervisory Log fields in 5.0.11/3.0.22 (DBVersion 147)
                                        If OldDBVersion >= 147 Then
                                            ' The three supervisory log fields share threshold
                                            ' 147. Below it, the two text fields get empty strings
                                            ' and the interval gets 0.
                                            nRow("SupLogMsg") = oRow("SupLogMsg")
                                            nRow("SupRptInterval") = oRow("SupRptInterval")
                                            nRow("SupExtDialCode") = oRow("SupExtDialCode")
                                        Else
                                            nRow("SupLogMsg") = ""
                                            nRow("SupRptInterval") = 0
                                            nRow("SupExtDialCode") = ""
                                        End If

                                        'Added new Analog Failover field in Rel 4.3.0 (DBVersion 211)
                                        If OldDBVersion >= 211 Then
                                            ' AnalogFailover has no VERS_ constant; threshold 211
                                            ' works the same way, so version 210 gets False and
                                            ' 211 copies the stored value.
                                            nRow("AnalogFailover") = oRow("AnalogFailover")
                                        Else
                                            nRow("AnalogFailover") = False
                                        End If

                                        'Added new No Forward Timeout in Rel 5.0.2 (DBVersion 227)
                                        If OldDBVersion >= VERS_NO_FWD_TIMEOUT Then
                                            nRow("NoFwdTimeout") = oRow("NoFwdTimeout")
                                        Else
                                            ' Unlike the volume and timer fields, which default to
                                            ' 0, NoFwdTimeout defaults to 5 for databases below
                                            ' version 227.
                                            nRow("NoFwdTimeout") = 5
                                        End If

                                        'Added new Supervisory Test Time in Rel 5.0.2 (DBVersion 238)
                                        If OldDBVersion >= VERS_CHNL_SUP_TEST_TIME Then
                                            nRow("SupTestTime") = oRow("SupTestTime")
                                        Else
                                            nRow("SupTestTime") = ""
                                        End If

                                        'Added new Ring Tone Value in Rel 5.0.7 (DBVersion 243)
                                        If OldDBVersion >= VERS_RING_TONE_VALUE Then
                                            ' A version 242 database gets RingToneValue = 0, while
                                            ' version 243 copies the stored value.
                                            nRow("RingToneValue") = oRow("RingToneValue")
                                        Else
                                            nRow("RingToneValue") = 0
                                        End If

                                        'Added new DTMF Tone field in Rel 5.0.12 (DBVersion 245)
                                        If OldDBVersion >= 245 Then
                                            ' DTMFTone and the external status pair are tested in
                                            ' separate Ifs against the same threshold 245, so all
                                            ' three are either copied or defaulted together.
                                            nRow("DTMFTone") = oRow("DTMFTone")
                                        Else
                                            nRow("DTMFTone") = False
                                        End If

                                        'Added new External Status Enable and Bank ID fields in Rel 5.0.12 (DBVersion 245)
                                        If OldDBVersion >= 245 Then
                                            nRow("ExtStatusEnabled") = oRow("ExtStatusEnabled")
                                            nRow("ExtStatusBankID") = oRow("ExtStatusBankID")
                                        Else
                                            nRow("ExtStatusEnabled") = False
                                            nRow("ExtStatusBankID") = 0
                                        End If

                                        'Added new Stealth Mode fields in Rel 5.0.15 (DBVersion 246)
                                        If OldDBVersion >= VERS_STEALTH_MODE Then
                                            ' For versions below 246 stealth mode is off, with
                                            ' StealthEnable False and StealthPassword set to an
                                            ' empty string; otherwise both are copied as stored.
                                            nRow("StealthEnable") = oRow("StealthEnable")
                                            nRow("StealthPassword") = oRow("StealthPassword")
                                        Else
                                            nRow("StealthEnable") = False
                                            nRow("StealthPassword") = ""
                                        End If

                                        'Added new RingTone, RingBack, Privacy, and PreAnn Volume fields in Rel 5.1.0 (DBVersion 248)
                                        If OldDBVersion >= 248 Then
                                            ' All four tone volumes share threshold 248, so a
                                            ' version 247 database gets 0 for each of them.
                                            nRow("RingToneVolume") = oRow("RingToneVolume")
                                            nRow("RingbackVolume") = oRow("RingbackVolume")
                                            nRow("PrivacyVolume") = oRow("PrivacyVolume")
                                            nRow("PreAnnVolume") = oRow("PreAnnVolume")
                                        Else
                                            nRow("RingToneVolume") = 0
                                            nRow("RingbackVolume") = 0
                                            nRow("PrivacyVolume") = 0
                                            nRow("PreAnnVolume") = 0
                                        End If

                                        'Added new AudioStatus fields in Rel 5.1.4 (DBVersion 253)
                                        If OldDBVersion >= VERS_CHNL_AUDIO_STATUS Then
                                            nRow("AudioStatusEnabled") = oRow("AudioStatusEnabled")
                                            nRow("AudioStatusAddress") = oRow("AudioStatusAddress")
                                            nRow("AudioStatusPort") = oRow("AudioStatusPort")
                                            nRow("AudioStatusExtID") = oRow("AudioStatusExtID")
                                        Else
                                            nRow("AudioStatusEnabled") = False
                                            nRow("AudioStatusAddress") = ""
                                            ' The port defaults to 4099 rather than 0, while the
                                            ' address and extension fields default to empty
                                            ' strings and the feature to disabled.
                                            nRow("AudioStatusPort") = 4099
                                            nRow("AudioStatusExtID") = ""
                                        End If

                                        'Added new Disable Call Queue field in Rel 5.1.12 (DBVersion 255)
                                        If OldDBVersion >= 255 Then
                                            nRow("DisableCallQueue") = oRow("DisableCallQueue")
                                        Else
                                            nRow("DisableCallQueue") = False
                                        End If

                                        'Added new Secondary Speaker field in Rel 6.0.1 (DBVersion 259)
                                        If OldDBVersion >= VERS_SECONDARY_SPEAKER Then
                                            ' At 259 this is the highest threshold in the
                                            ' function, so a database at that version or later has
                                            ' every channel column copied with no defaults.
                                            nRow("SecondarySpeaker") = oRow("SecondarySpeaker")
                                        Else
                                            nRow("SecondarySpeaker") = False
                                        End If

                                        'Add the new row to the table
                                        fNewTable.Rows.Add(nRow)
                                    End If
                                Next

                                'Update the new table
                                If fNewTable.Rows.Count > 0 Then
                                    ' Runs only when at least one row survived DoDropRow. If every
                                    ' row was dropped, no INSERT is issued, but the empty
                                    ' transaction is still committed below.
                                    Using fDbCommandBuilder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(fDbDataAdapter)
                                        ' The builder derives the INSERT from the adapter's
                                        ' SELECT. It is assigned before PerformUpdate because
                                        ' every row in fNewTable is in the Added state and needs
                                        ' an InsertCommand.
                                        fDbDataAdapter.InsertCommand = fDbCommandBuilder.GetInsertCommand
                                        ' All kept rows go to the new CHANNELS table inside the
                                        ' open transaction. An exception here reaches the catch,
                                        ' which asks for the rollback.
                                        m_HostNew.PerformUpdate(fDbDataAdapter, fNewTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        'Rollback the transaction if the processing failed
                        If TransComplete Then
                            ' The commit result becomes the function result, so a failed commit
                            ' returns False even though every insert succeeded.
                            TransComplete = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            ' From this Return, True means either a committed import or an old table with no rows.
            ' False means Transaction_Begin or the commit failed.
            Return TransComplete

        Catch ex As Exception
            ' Reached on any exception, for example reading an old column the version claimed,
            ' assigning a column the new schema lacks, or a failed update. The transaction named
            ' by LocalTransId is rolled back and False is returned.
            m_HostNew.Transaction_Rollback(LocalTransId)
            ' ex.ToString includes the exception type, message and stack trace. It reaches the
            ' trace listeners because TRACE is defined at the top of the file.
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    'Transfer records from the existing table to the new table
    Private Function ImportCistera(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim fResults As Boolean
        Dim fSqlSelectAll As String
        Dim LocalTransId As String = ""
        Dim oRow As DataRow
        Dim nRow As DataRow
        Dim fOldTable As DataTable
        Dim fNewTable As DataTable
        Dim fDbDataAdapter As DbDataAdapter
        Dim TransComplete As Boolean

        Try
            ' As in ImportChannels, this stays True when the old table is empty, so an empty table
            ' counts as success without touching the new database.
            TransComplete = True

            ' Ordered by MacNum alone, with no channel column, so one ordering column groups the
            ' rows per device.
            fSqlSelectAll = "SELECT * FROM CISTERA ORDER BY MacNum"
            fOldTable = m_HostOld.FillDataTable("CISTERA", fSqlSelectAll, True)

            Using fOldTable
                If fOldTable.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(LocalTransId) Then
                        TransComplete = False
                    Else
                        'Define an uninitialized table with the proper schema
                        fNewTable = New DataTable("CISTERA")

                        Using fNewTable
                            ' The adapter reads the schema of the new database's table, so
                            ' CistVolume exists on each new row even when the old table has no
                            ' such column.
                            fDbDataAdapter = m_HostNew.GetDbDataAdapter(fSqlSelectAll)

                            Using fDbDataAdapter
                                'Fill the new table with the current schema from the database
                                fDbDataAdapter.FillSchema(fNewTable, SchemaType.Source)

                                For Each oRow In fOldTable.Rows
                                    ' Rows that DoDropRow reports True for are skipped before any
                                    ' field is read from them.
                                    If Not DoDropRow(oRow, DropMacs) Then
                                        nRow = fNewTable.NewRow

                                        nRow("MacNum") = oRow("MacNum")
                                        ' Enabled, server and port are copied for every version;
                                        ' only the volume depends on OldDBVersion.
                                        nRow("CistEnabled") = oRow("CistEnabled")
                                        nRow("CistServer") = oRow("CistServer")
                                        nRow("CistPort") = oRow("CistPort")

                                        'Volume field added to Cistera at Rel 3.0.57 (DBVersion 117)
                                        If OldDBVersion >= VERS_CISTERA_VOLUME Then
                                            nRow("CistVolume") = oRow("CistVolume")
                                        Else
                                            ' The fallback volume is a fixed 50, not derived from
                                            ' any old value. For example, a version 100 database
                                            ' gets 50 while a version 117 one copies CistVolume.
                                            nRow("CistVolume") = 50
                                        End If

                                        'Add the new row to the table
                                        fNewTable.Rows.Add(nRow)
                                    End If
                                Next

                                'Update the new table
                                If fNewTable.Rows.Count > 0 Then
                                    ' Uses the same insert path as ImportChannels: a
                                    ' builder-generated InsertCommand assigned before
                                    ' PerformUpdate, inside the transaction opened above.
                                    Using fDbCommandBuilder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(fDbDataAdapter)
                                        fDbDataAdapter.InsertCommand = fDbCommandBuilder.GetInsertCommand
                                        m_HostNew.PerformUpdate(fDbDataAdapter, fNewTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        'Rollback the transaction if the processing failed
                        If TransComplete Then
                            ' A failed commit turns the result into False even after a successful
                            ' update.
                            TransComplete = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            Return TransComplete

        Catch ex As Exception
            ' Any exception while loading, mapping or inserting rolls back the transaction named
            ' by LocalTransId, traces the full exception and returns False.
            m_HostNew.Transaction_Rollback(LocalTransId)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    'Transfer records from the existing table to the new table
    Private Function ImportClockGateway(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim fResults As Boolean
        Dim fSqlSelectAll As String
        Dim LocalTransId As String = ""
        Dim oRow As DataRow
        Dim nRow As DataRow
        Dim fOldTable As DataTable
        Dim fNewTable As DataTable
        Dim fDbDataAdapter As DbDataAdapter
        Dim TransComplete As Boolean

        Try
            ' Starts True, so an empty old table returns success without opening a transaction.
            TransComplete = True

            ' Ordered by MacNum only, so rows are inserted in device order.
            fSqlSelectAll = "SELECT * FROM CLOCKGATEWAY ORDER BY MacNum"
            fOldTable = m_HostOld.FillDataTable("CLOCKGATEWAY", fSqlSelectAll, True)

            Using fOldTable
                If fOldTable.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(LocalTransId) Then
                        TransComplete = False
                    Else
                        'Define an uninitialized table with the proper schema
                        fNewTable = New DataTable("CLOCKGATEWAY")

                        Using fNewTable
                            ' The schema comes from the new database, which is why the NTP sync
                            ' and daylight saving columns exist on new rows even for old versions
                            ' that lack them.
                            fDbDataAdapter = m_HostNew.GetDbDataAdapter(fSqlSelectAll)

                            Using fDbDataAdapter
                                'Fill the new table with the current schema from the database
                                fDbDataAdapter.FillSchema(fNewTable, SchemaType.Source)

                                For Each oRow In fOldTable.Rows
                                    If Not DoDropRow(oRow, DropMacs) Then
                                        nRow = fNewTable.NewRow

                                        ' These 14 columns are copied with no version check, so
                                        ' every old version passed in must already have all of
                                        ' them; a missing one throws and the catch rolls back.
                                        nRow("MacNum") = oRow("MacNum")
                                        nRow("NTPDaemon") = oRow("NTPDaemon")
                                        nRow("DaytimeDaemon") = oRow("DaytimeDaemon")
                                        nRow("PresenceEnable") = oRow("PresenceEnable")
                                        nRow("PresenceInterval") = oRow("PresenceInterval")
                                        nRow("BCDEnable") = oRow("BCDEnable")
                                        nRow("BCDInterval") = oRow("BCDInterval")
                                        nRow("RS485Enable") = oRow("RS485Enable")
                                        nRow("RS485Interval") = oRow("RS485Interval")
                                        nRow("NTPCorrect") = oRow("NTPCorrect")
                                        nRow("NTPHour") = oRow("NTPHour")
                                        nRow("NTPMinutes") = oRow("NTPMinutes")
                                        nRow("LCDTimeFormat") = oRow("LCDTimeFormat")
                                        nRow("RestoreLCD") = oRow("RestoreLCD")

                                        'Added NTP Sync Periods at Rel 4.3.0 (DBVersion 224)
                                        If OldDBVersion >= 224 Then
                                            ' NTPSynchInt and the daylight saving fields use
                                            ' threshold 224 in two separate Ifs. A version 223
                                            ' database gets NTPSynchInt = 1 plus the fixed values
                                            ' below, while 224 copies all six columns.
                                            nRow("NTPSynchInt") = oRow("NTPSynchInt")
                                        Else
                                            nRow("NTPSynchInt") = 1
                                        End If

                                        'Added Daylight Savings fields at Rel 4.3.0 (DBVersion 224)
                                        If OldDBVersion >= 224 Then
                                            nRow("DSTStartDate") = oRow("DSTStartDate")
                                            nRow("DSTStartTime") = oRow("DSTStartTime")
                                            nRow("DSTEndDate") = oRow("DSTEndDate")
                                            nRow("DSTEndTime") = oRow("DSTEndTime")
                                            nRow("DSTTimeOffset") = oRow("DSTTimeOffset")
                                        Else
                                            ' The defaults are fixed values written as given:
                                            ' dotted strings for the dates, "0200" for both times
                                            ' and 60 for the offset. None are taken from the old
                                            ' row.
                                            nRow("DSTStartDate") = "3.2.0"
                                            nRow("DSTStartTime") = "0200"
                                            nRow("DSTEndDate") = "11.1.0"
                                            nRow("DSTEndTime") = "0200"
                                            nRow("DSTTimeOffset") = 60

                                        End If

                                        'Add the new row to the table
                                        fNewTable.Rows.Add(nRow)
                                    End If
                                Next

                                'Update the new table
                                If fNewTable.Rows.Count > 0 Then
                                    ' Runs only when at least one row survived DoDropRow;
                                    ' otherwise no INSERT is sent and only the empty transaction
                                    ' is committed.
                                    Using fDbCommandBuilder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(fDbDataAdapter)
                                        fDbDataAdapter.InsertCommand = fDbCommandBuilder.GetInsertCommand
                                        m_HostNew.PerformUpdate(fDbDataAdapter, fNewTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        'Rollback the transaction if the processing failed
                        If TransComplete Then
                            ' The commit result becomes the return value, so a failed commit
                            ' reports failure for the whole table.
                            TransComplete = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            Return TransComplete

        Catch ex As Exception
            ' Rolls back the transaction named by LocalTransId on any exception and reports
            ' failure, so the caller sees False whether the read, the mapping or the update
            ' failed.
            m_HostNew.Transaction_Rollback(LocalTransId)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    'Transfer records from the existing table to the new table
    '2021-02-18 - v5.1.23 - Added new DynNtpSetting feature
    Private Function ImportClockInfo(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim fResults As Boolean
        Dim fSqlSelectAll As String
        Dim LocalTransId As String = ""
        Dim oRow As DataRow
        Dim nRow As DataRow
        Dim fOldTable As DataTable
        Dim fNewTable As DataTable
        Dim fDbDataAdapter As DbDataAdapter
        Dim TransComplete As Boolean

        Try
            ' Starts True, so an empty old table counts as success with no transaction opened.
            TransComplete = True

            ' Ordered by MacNum only; the same SELECT on the new database supplies the target
            ' schema to FillSchema.
            fSqlSelectAll = "SELECT * FROM CLOCKINFO ORDER BY MacNum"
            fOldTable = m_HostOld.FillDataTable("CLOCKINFO", fSqlSelectAll, True)

            Using fOldTable
                If fOldTable.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(LocalTransId) Then
                        TransComplete = False
                    Else
                        'Define an uninitialized table with the proper schema
                        fNewTable = New DataTable("CLOCKINFO")

                        Using fNewTable
                            ' The adapter reads the schema of the new database, so DynNtpSetting
                            ' is present on every new row whether or not the old table had it.
                            fDbDataAdapter = m_HostNew.GetDbDataAdapter(fSqlSelectAll)

                            Using fDbDataAdapter
                                'Fill the new table with the current schema from the database
                                fDbDataAdapter.FillSchema(fNewTable, SchemaType.Source)

                                For Each oRow In fOldTable.Rows
                                    ' DoDropRow is checked before any field is read, so dropped
                                    ' rows never need the columns copied below.
                                    If Not DoDropRow(oRow, DropMacs) Then
                                        nRow = fNewTable.NewRow

                                        ' MacNum and the seven server, NTP, multicast and monitor
                                        ' columns are copied for every old table; a missing one
                                        ' throws and the catch rolls back.
                                        nRow("MacNum") = oRow("MacNum")
                                        nRow("ServerMode") = oRow("ServerMode")
                                        nRow("NTPRate") = oRow("NTPRate")
                                        nRow("NTPErrorRate") = oRow("NTPErrorRate")
                                        nRow("MCastCtlAddr") = oRow("MCastCtlAddr")
                                        nRow("MCastCtlPort") = oRow("MCastCtlPort")
                                        nRow("MonitorAddr") = oRow("MonitorAddr")
                                        nRow("MonitorPort") = oRow("MonitorPort")

                                        'Added new Dynamic NTP Setting field
                                        If fOldTable.Columns.Contains("DynNtpSetting") Then
                                            ' Unlike the other imports, this branch is chosen by
                                            ' the columns of the loaded old table, not by
                                            ' OldDBVersion. OldDBVersion is not read anywhere in
                                            ' this function, so any old table that has
                                            ' DynNtpSetting has it copied.
                                            nRow("DynNtpSetting") = oRow("DynNtpSetting")
                                        Else
                                            ' Old tables without the DynNtpSetting column get
                                            ' DynNtpSetting False.
                                            nRow("DynNtpSetting") = False
                                        End If

                                        'Add the new row to the table
                                        fNewTable.Rows.Add(nRow)
                                    End If
                                Next

                                'Update the new table
                                If fNewTable.Rows.Count > 0 Then
                                    ' The builder-generated INSERT is assigned before
                                    ' PerformUpdate because all rows in fNewTable are newly added.
                                    Using fDbCommandBuilder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(fDbDataAdapter)
                                        fDbDataAdapter.InsertCommand = fDbCommandBuilder.GetInsertCommand
                                        m_HostNew.PerformUpdate(fDbDataAdapter, fNewTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        'Rollback the transaction if the processing failed
                        If TransComplete Then
                            ' A failed commit makes the function return False even though the rows
                            ' were sent.
                            TransComplete = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using

            Return TransComplete

        Catch ex As Exception
            ' Rolls back the transaction named by LocalTransId, writes the full exception text to
            ' the trace listeners and returns False, as the other three imports do.
            m_HostNew.Transaction_Rollback(LocalTransId)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

End Class
