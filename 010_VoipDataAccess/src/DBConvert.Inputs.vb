' Copies four configuration tables (input channels, inputs, hybrid properties and ICMAIN) from the
' old database host m_HostOld into the new host m_HostNew, upgrading each row to the new schema on
' the way. Each import reads the whole old table in a fixed order, opens a transaction on the new
' host, builds an empty table from the new host's schema, and copies the rows one by one, skipping
' those DoDropRow rejects. Columns that the old schema lacks are found by comparing OldDBVersion
' with version thresholds, and they get fixed defaults. The converted rows are inserted in one
' batch through a generated INSERT command and the transaction is committed. Any exception rolls
' back and makes that import return False.
#Region " Imports "
Imports Nortavio.Common
#End Region

Partial Public Class DBConvert : Implements IDisposable, IProgressEvent

#Region " Class Variables "
    ''' <summary>
    ''' Schema version thresholds, each tested with &gt;=, so each value is the first old version
    ''' whose table holds the matching columns. This one gates ValAuto, ValSec, SIPAuto, SIPSec, Led
    ''' and ToolFlag in INPUTS.
    ''' </summary>
    Private Const VERS_INPUT_CONFIG_MAIN As Integer = 53
    ''' <summary>
    ''' Gates MicVOX, DirectCtrlSense and SilencePeriod in HYBRIDPROPS.
    ''' </summary>
    Private Const VERS_HYBRID_EXTRA As Integer = 73
    ''' <summary>
    ''' Gates SupLogMsg, SupRptInterval and SupExtDialCode in INPUTCHANNELS.
    ''' </summary>
    Private Const VERS_INPUT_SUPER_FIELDS As Integer = 148
    ''' <summary>
    ''' Gates DNSSrvSelected and DNSPrimarySrvr in ICMAIN.
    ''' </summary>
    Private Const VERS_ICMAIN_DNS_SRV As Integer = 235
    ''' <summary>
    ''' Gates ValidityDelay in INPUTS.
    ''' </summary>
    Private Const VERS_VALIDITY_DELAY_INPUTS As Integer = 263
    ''' <summary>
    ''' Gates IgnoreBoot in INPUTS.
    ''' </summary>
    Private Const VERS_IGNORE_BOOT_INPUTS As Integer = 264
    ''' <summary>
    ''' Gates DNDPriority, DNDDuration and DNDNotify in INPUTS.
    ''' </summary>
    Private Const VERS_INPUT_DND_FIELDS As Integer = 267
    ''' <summary>
    ''' Gates the SM address, token, playlist, protocol and validate columns in INPUTS.
    ''' </summary>
    Private Const VERS_INPUT_SITE_MAN_FIELDS As Integer = 270

#End Region

#Region " Methods "

#Region " Table Conversions "

        ''' <summary>
        ''' Copies INPUTCHANNELS rows to the new host. Returns True when the batch was committed or
        ''' the old table was empty, and False when no transaction could start, the commit failed,
        ''' or any step threw.
        ''' </summary>
        Private Function ImportInputChannels(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
            Const TableName As String = "INPUTCHANNELS"
            ' The same SELECT is later run through the new host's adapter to get its schema and
            ' INSERT command. The ORDER BY fixes the order in which rows are added: MacNum, then
            ' BaseIndex.
            Dim SQL As String = "SELECT * FROM " & TableName & " ORDER BY MacNum, BaseIndex"
            Dim objTable As DataTable
            Dim dRow As DataRow
            Dim dNewRow As DataRow
            Dim objDBAdapter As Common.DbDataAdapter
            ' Despite its name, bError holds success: it starts True and ends up as the return
            ' value.
            Dim bError As Boolean = True
            ' Handed to Transaction_Begin, and the Catch block passes the same value to
            ' Transaction_Rollback.
            Dim SoftAccessID As String = ""

            Try
                objTable = m_HostOld.FillDataTable(TableName, SQL, True)
                Using objTable
                    ' An empty old table leaves the new host untouched, and the method returns
                    ' True.
                    If objTable.Rows.Count > 0 Then
                        ' If no transaction can be opened, nothing is written and False is
                        ' returned.
                        If m_HostNew.Transaction_Begin(SoftAccessID) = False Then
                            bError = False
                        Else
                            Using objOutput As New DataTable(TableName)
                                ' The adapter is built on the new host, so FillSchema gives
                                ' objOutput the new table's columns, types and keys without
                                ' loading any existing rows.
                                objDBAdapter = CType(m_HostNew.GetDbDataAdapter(SQL), Common.DbDataAdapter)
                                Using objDBAdapter
                                    objDBAdapter.FillSchema(objOutput, SchemaType.Source)
                                    For Each dRow In objTable.Rows
                                        ' Rows for which DoDropRow returns True, judged against
                                        ' DropMacs, are left out of the new table.
                                        If (DoDropRow(dRow, DropMacs)) Then
                                            Continue For
                                        End If
                                        ' NewRow follows the new schema. Assigning a column that
                                        ' the new table lacks throws ArgumentException, which the
                                        ' Catch block turns into a rollback and a False result.
                                        dNewRow = objOutput.NewRow()
                                        dNewRow!MacNum = dRow!MacNum
                                        dNewRow!BaseIndex = dRow!BaseIndex
                                        dNewRow!Channel = dRow!Channel
                                        dNewRow!Supervised = dRow!Supervised
                                        dNewRow!InputConfig = dRow!InputConfig
                                        ' Example: an old database at version 147 is below
                                        ' VERS_INPUT_SUPER_FIELDS (148), so its rows get an empty
                                        ' log message, report interval 0 and an empty dial code.
                                        If OldDBVersion >= VERS_INPUT_SUPER_FIELDS Then
                                            dNewRow!SupLogMsg = dRow!SupLogMsg
                                            dNewRow!SupRptInterval = dRow!SupRptInterval
                                            dNewRow!SupExtDialCode = dRow!SupExtDialCode
                                        Else
                                            dNewRow!SupLogMsg = ""
                                            dNewRow!SupRptInterval = 0
                                            dNewRow!SupExtDialCode = ""
                                        End If
                                        ' Rows are only gathered in memory here. They are written
                                        ' together after the loop.
                                        objOutput.Rows.Add(dNewRow)
                                    Next dRow
                                    ' When every row was dropped, the insert is skipped, but the
                                    ' transaction below is still committed.
                                    If objOutput.Rows.Count > 0 Then
                                        ' The command builder derives the INSERT statement from
                                        ' the adapter's SELECT. Only InsertCommand is set because
                                        ' every row in objOutput is a newly added row.
                                        Using objCB As Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(objDBAdapter)
                                            objDBAdapter.InsertCommand = objCB.GetInsertCommand
                                            m_HostNew.PerformUpdate(objDBAdapter, objOutput)
                                        End Using
                                    End If
                                End Using
                            End Using
                            ' The commit result becomes the return value, so a failed commit
                            ' reports False.
                            If bError Then
                                bError = m_HostNew.Transaction_Commit()
                            Else
                                m_HostNew.Transaction_Rollback()
                            End If
                        End If
                    End If
                End Using
                Return bError
            Catch ex As Exception
                ' Any exception, including a failed column lookup or insert, undoes the open
                ' transaction, writes the details to the trace listeners and reports failure.
                m_HostNew.Transaction_Rollback(SoftAccessID)
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies INPUTS, whose columns grew over many schema versions. Each block below copies a
        ''' group of columns once OldDBVersion reaches the version that added them, and writes a
        ''' default otherwise. The transaction and return handling match ImportInputChannels.
        ''' </summary>
        Private Function ImportInputs(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
            Const TableName As String = "INPUTS"
            Dim SQL As String
            Dim objTable As DataTable
            Dim dRow As DataRow
            Dim dNewRow As DataRow
            Dim objDBAdapter As Common.DbDataAdapter
            Dim bError As Boolean = True
            Dim SoftAccessID As String = ""

            Try
                ' BaseIndex exists from version 144 on, so older tables are ordered by MacNum and
                ' InputNum only. The chosen SQL also drives the new host's adapter.
                If OldDBVersion >= 144 Then
                    SQL = "SELECT * FROM " & TableName & " ORDER BY MacNum, BaseIndex, InputNum"
                Else
                    SQL = "SELECT * FROM " & TableName & " ORDER BY MacNum, InputNum"
                End If
                objTable = m_HostOld.FillDataTable(TableName, SQL, True)
                Using objTable
                    If objTable.Rows.Count > 0 Then
                        If m_HostNew.Transaction_Begin(SoftAccessID) = False Then
                            bError = False
                        Else
                            Using objOutput As New DataTable(TableName)
                                objDBAdapter = CType(m_HostNew.GetDbDataAdapter(SQL), Common.DbDataAdapter)
                                Using objDBAdapter
                                    objDBAdapter.FillSchema(objOutput, SchemaType.Source)
                                    For Each dRow In objTable.Rows
                                        If (DoDropRow(dRow, DropMacs)) Then
                                            Continue For
                                        End If
                                        dNewRow = objOutput.NewRow()
                                        dNewRow!MacNum = dRow!MacNum
                                        ' Example: at version 140 every input gets BaseIndex 0. At
                                        ' 144 or later, the stored value is kept.
                                        If OldDBVersion >= 144 Then
                                            dNewRow!BaseIndex = dRow("BaseIndex")
                                        Else
                                            dNewRow!BaseIndex = 0
                                        End If
                                        dNewRow!InputNum = dRow!InputNum
                                        dNewRow!channel = dRow!channel
                                        dNewRow!type = dRow!type
                                        dNewRow!function = dRow!function
                                        ' Destination code and syslog message exist from version 8
                                        ' on.
                                        If OldDBVersion >= 8 Then
                                            dNewRow!DestCode = dRow!DestCode
                                            dNewRow!SyslogMsg = dRow!SyslogMsg
                                        Else
                                            dNewRow!DestCode = ""
                                            dNewRow!SyslogMsg = ""
                                        End If
                                        ' Below version 53 the input-configuration group is
                                        ' absent, so the string fields become empty and Led
                                        ' becomes 0.
                                        If OldDBVersion >= VERS_INPUT_CONFIG_MAIN Then
                                            dNewRow!ValAuto = dRow!ValAuto
                                            dNewRow!ValSec = dRow!ValSec
                                            dNewRow!SIPAuto = dRow!SIPAuto
                                            dNewRow!SIPSec = dRow!SIPSec
                                            dNewRow!Led = dRow!Led
                                            dNewRow!ToolFlag = dRow!ToolFlag
                                        Else
                                            dNewRow!ValAuto = ""
                                            dNewRow!ValSec = ""
                                            dNewRow!SIPAuto = ""
                                            dNewRow!SIPSec = ""
                                            dNewRow!Led = 0
                                            ' Before version 53 ToolFlag is stored as the unknown
                                            ' input configuration, and the other input-config
                                            ' fields become empty or 0.
                                            dNewRow!ToolFlag = VoipDeviceInfo.DeviceEnums.InputConfigs.Unknown
                                        End If
                                        ' Before VERS_SERIAL_FIELDS, access level defaults to 2
                                        ' and supervision and auto-link are off.
                                        If OldDBVersion >= VERS_SERIAL_FIELDS Then
                                            dNewRow!AccessLevel = dRow!AccessLevel
                                            dNewRow!Supervised = dRow!Supervised
                                            dNewRow!AutoLink = dRow!AutoLink
                                        Else
                                            dNewRow!AccessLevel = 2
                                            dNewRow!Supervised = False
                                            dNewRow!AutoLink = False
                                        End If
                                        ' Night access has its own column from version 102. A
                                        ' database that has AccessLevel but is older than 102 gets
                                        ' its day level copied into AccessNight. One older still
                                        ' gets 2 for both.
                                        If OldDBVersion >= 102 Then
                                            dNewRow!AccessNight = dRow!AccessNight
                                        ElseIf OldDBVersion >= VERS_SERIAL_FIELDS Then
                                            dNewRow!AccessNight = dRow!AccessLevel
                                        Else
                                            dNewRow!AccessNight = 2
                                        End If
                                        ' Databases before 102 get auto-answer on and voice
                                        ' announce off.
                                        If OldDBVersion >= 102 Then
                                            dNewRow!AutoAnswer = dRow!AutoAnswer
                                            dNewRow!VoiceAnnounce = dRow!VoiceAnnounce
                                        Else
                                            dNewRow!AutoAnswer = True
                                            dNewRow!VoiceAnnounce = False
                                        End If
                                        ' The lock message starts at version 204 and is empty
                                        ' before it.
                                        If OldDBVersion >= 204 Then
                                            dNewRow!LockMsg = dRow!LockMsg
                                        Else
                                            dNewRow!LockMsg = ""
                                        End If
                                        ' Strobe settings exist from version 240. Older rows get
                                        ' no strobe group, duration 0 and cancelling disallowed.
                                        If OldDBVersion >= 240 Then
                                            dNewRow!StrobeGroup = dRow!StrobeGroup
                                            dNewRow!StrobeDuration = dRow!StrobeDuration
                                            dNewRow!AllowCancel = dRow!AllowCancel
                                        Else
                                            dNewRow!StrobeGroup = ""
                                            dNewRow!StrobeDuration = 0
                                            dNewRow!AllowCancel = False
                                        End If
                                        ' The SIP forward request starts at version 261 and is
                                        ' empty before it.
                                        If OldDBVersion >= 261 Then
                                            dNewRow!SIPFwdRequest = dRow!SIPFwdRequest
                                        Else
                                            dNewRow!SIPFwdRequest = ""
                                        End If
                                        ' Rows older than VERS_VALIDITY_DELAY_INPUTS (263) get a
                                        ' delay of 0.
                                        If OldDBVersion >= VERS_VALIDITY_DELAY_INPUTS Then
                                            dNewRow!ValidityDelay = dRow!ValidityDelay
                                        Else
                                            dNewRow!ValidityDelay = 0
                                        End If
                                        ' Rows older than VERS_IGNORE_BOOT_INPUTS (264) do not
                                        ' ignore boot.
                                        If OldDBVersion >= VERS_IGNORE_BOOT_INPUTS Then
                                            dNewRow!IgnoreBoot = dRow!IgnoreBoot
                                        Else
                                            dNewRow!IgnoreBoot = False
                                        End If
                                        ' Example: a version 266 database gets priority, duration
                                        ' and notify all set to 0, while version 267 or later
                                        ' keeps its own values.
                                        If OldDBVersion >= VERS_INPUT_DND_FIELDS Then
                                            dNewRow!DNDPriority = dRow!DNDPriority
                                            dNewRow!DNDDuration = dRow!DNDDuration
                                            dNewRow!DNDNotify = dRow!DNDNotify
                                        Else
                                            dNewRow!DNDPriority = 0
                                            dNewRow!DNDDuration = 0
                                            dNewRow!DNDNotify = 0
                                        End If
                                        ' Below VERS_INPUT_SITE_MAN_FIELDS (270), the SM text
                                        ' fields are empty, the protocol is 0 and validation is
                                        ' off.
                                        If OldDBVersion >= VERS_INPUT_SITE_MAN_FIELDS Then
                                            dNewRow!SMAddress = dRow!SMAddress
                                            dNewRow!SMToken = dRow!SMToken
                                            dNewRow!SMPlaylist = dRow!SMPlaylist
                                            dNewRow!SMProtocol = dRow!SMProtocol
                                            dNewRow!SMValidate = dRow!SMValidate
                                        Else
                                            dNewRow!SMAddress = ""
                                            dNewRow!SMToken = ""
                                            dNewRow!SMPlaylist = ""
                                            dNewRow!SMProtocol = 0
                                            dNewRow!SMValidate = False
                                        End If
                                        objOutput.Rows.Add(dNewRow)
                                    Next dRow
                                    ' The insert and the commit that follows work exactly as in
                                    ' ImportInputChannels.
                                    If objOutput.Rows.Count > 0 Then
                                        Using objCB As Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(objDBAdapter)
                                            objDBAdapter.InsertCommand = objCB.GetInsertCommand
                                            m_HostNew.PerformUpdate(objDBAdapter, objOutput)
                                        End Using
                                    End If
                                End Using
                            End Using
                            If bError Then
                                bError = m_HostNew.Transaction_Commit()
                            Else
                                m_HostNew.Transaction_Rollback()
                            End If
                        End If
                    End If
                End Using
                Return bError
            Catch ex As Exception
                ' Rolls back, traces and returns False, as the other imports do.
                m_HostNew.Transaction_Rollback(SoftAccessID)
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies HYBRIDPROPS, one row per MacNum, and gives settings added after the base schema
        ''' fixed defaults when the old version predates them.
        ''' </summary>
        Private Function ImportHybridProps(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
            Const TableName As String = "HYBRIDPROPS"
            ' This can be a Const because it is built only from constants. INPUTS cannot do the
            ' same, since its ordering depends on the version.
            Const SQL As String = "SELECT * FROM " & TableName & " ORDER BY MacNum"
            Dim objTable As DataTable
            Dim dRow As DataRow
            Dim dNewRow As DataRow
            Dim objDBAdapter As Common.DbDataAdapter
            Dim bError As Boolean = True
            Dim SoftAccessID As String = ""

            Try
                objTable = m_HostOld.FillDataTable(TableName, SQL, True)
                Using objTable
                    If objTable.Rows.Count > 0 Then
                        If m_HostNew.Transaction_Begin(SoftAccessID) = False Then
                            bError = False
                        Else
                            Using objOutput As New DataTable(TableName)
                                objDBAdapter = CType(m_HostNew.GetDbDataAdapter(SQL), Common.DbDataAdapter)
                                Using objDBAdapter
                                    objDBAdapter.FillSchema(objOutput, SchemaType.Source)
                                    For Each dRow In objTable.Rows
                                        If (DoDropRow(dRow, DropMacs)) Then
                                            Continue For
                                        End If
                                        dNewRow = objOutput.NewRow()
                                        ' MacNum through AllowCodeConflicts are copied
                                        ' unconditionally, so every supported old version must
                                        ' hold these columns.
                                        dNewRow!MacNum = dRow!MacNum
                                        dNewRow!AccessDialCode = dRow!AccessDialCode
                                        dNewRow!DetectCardFaults = dRow!DetectCardFaults
                                        dNewRow!CrossPointsReset = dRow!CrossPointsReset
                                        dNewRow!ConfirmationTone = dRow!ConfirmationTone
                                        dNewRow!OWPreAnnounce = dRow!OWPreAnnounce
                                        dNewRow!SwitchFailNotify = dRow!SwitchFailNotify
                                        dNewRow!RingbackTimeout = dRow!RingbackTimeout
                                        dNewRow!QueueTimeout = dRow!QueueTimeout
                                        dNewRow!DigitalCorrect = dRow!DigitalCorrect
                                        dNewRow!DigitalInterval = dRow!DigitalInterval
                                        dNewRow!NTPCorrect = dRow!NTPCorrect
                                        dNewRow!NTPHour = dRow!NTPHour
                                        dNewRow!NTPMinutes = dRow!NTPMinutes
                                        dNewRow!AutoNumType = dRow!AutoNumType
                                        dNewRow!FirstAutoCode = dRow!FirstAutoCode
                                        dNewRow!AllowCodeConflicts = dRow!AllowCodeConflicts
                                        ' Older than VERS_HYBRID_EXTRA (73): MicVOX is off, and
                                        ' DirectCtrlSense and SilencePeriod take the fixed values
                                        ' 625 and 325.
                                        If OldDBVersion >= VERS_HYBRID_EXTRA Then
                                            dNewRow!MicVOX = dRow!MicVOX
                                            dNewRow!DirectCtrlSense = dRow!DirectCtrlSense
                                            dNewRow!SilencePeriod = dRow!SilencePeriod
                                        Else
                                            dNewRow!MicVOX = False
                                            dNewRow!DirectCtrlSense = 625
                                            dNewRow!SilencePeriod = 325
                                        End If
                                        ' EmergLevel and SignGroup both start at version 101,
                                        ' though they are tested separately. Below it, EmergLevel
                                        ' defaults to 40 and SignGroup to empty.
                                        If OldDBVersion >= 101 Then
                                            dNewRow!EmergLevel = dRow!EmergLevel
                                        Else
                                            dNewRow!EmergLevel = 40
                                        End If
                                        If OldDBVersion >= 101 Then
                                            dNewRow!SignGroup = dRow!SignGroup
                                        Else
                                            dNewRow!SignGroup = ""
                                        End If
                                        ' Emergency transfer arrives at version 103. Older rows
                                        ' get paging off, no group and a timeout of 600.
                                        If OldDBVersion >= 103 Then
                                            dNewRow!EmergXferPage = dRow!EmergXferPage
                                            dNewRow!EmergXferGroup = dRow!EmergXferGroup
                                            dNewRow!EmergXferTimeout = dRow!EmergXferTimeout
                                        Else
                                            dNewRow!EmergXferPage = False
                                            dNewRow!EmergXferGroup = ""
                                            dNewRow!EmergXferTimeout = 600
                                        End If
                                        ' Version 106 adds the relay level and the application
                                        ' server. Older rows get level 40, an empty address and
                                        ' port 0.
                                        If OldDBVersion >= 106 Then
                                            dNewRow!EmergRelayLevel = dRow!EmergRelayLevel
                                        Else
                                            dNewRow!EmergRelayLevel = 40
                                        End If
                                        If OldDBVersion >= 106 Then
                                            dNewRow!AppServerAddr = dRow!AppServerAddr
                                            dNewRow!AppServerPort = dRow!AppServerPort
                                        Else
                                            dNewRow!AppServerAddr = ""
                                            dNewRow!AppServerPort = 0
                                        End If
                                        ' Databases before version 123 get the g711 codec.
                                        If OldDBVersion >= 123 Then
                                            dNewRow!CodecType = dRow!CodecType
                                        Else
                                            dNewRow!CodecType = VoipDeviceInfo.DeviceEnums.Codecs.g711
                                        End If
                                        objOutput.Rows.Add(dNewRow)
                                    Next dRow
                                    ' An insert is skipped when DoDropRow removed every row, while
                                    ' the commit still happens.
                                    If objOutput.Rows.Count > 0 Then
                                        Using objCB As Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(objDBAdapter)
                                            objDBAdapter.InsertCommand = objCB.GetInsertCommand
                                            m_HostNew.PerformUpdate(objDBAdapter, objOutput)
                                        End Using
                                    End If
                                End Using
                            End Using
                            ' The commit result decides the return value.
                            If bError Then
                                bError = m_HostNew.Transaction_Commit()
                            Else
                                m_HostNew.Transaction_Rollback()
                            End If
                        End If
                    End If
                End Using
                Return bError
            Catch ex As Exception
                ' Any failure, including a missing source column in an old table, ends here with a
                ' rollback and False.
                m_HostNew.Transaction_Rollback(SoftAccessID)
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies ICMAIN, one row per MacNum, and defaults the SIP, RTP, display and DNS settings
        ''' that older schemas lack.
        ''' </summary>
        Private Function ImportICMain(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
            Const TableName As String = "ICMAIN"
            Const SQL As String = "SELECT * FROM " & TableName & " ORDER BY MacNum"
            Dim objTable As DataTable
            Dim dRow As DataRow
            Dim dNewRow As DataRow
            Dim objDBAdapter As Common.DbDataAdapter
            Dim bError As Boolean = True
            Dim SoftAccessID As String = ""

            Try
                objTable = m_HostOld.FillDataTable(TableName, SQL, True)
                Using objTable
                    If objTable.Rows.Count > 0 Then
                        If m_HostNew.Transaction_Begin(SoftAccessID) = False Then
                            bError = False
                        Else
                            Using objOutput As New DataTable(TableName)
                                objDBAdapter = CType(m_HostNew.GetDbDataAdapter(SQL), Common.DbDataAdapter)
                                Using objDBAdapter
                                    objDBAdapter.FillSchema(objOutput, SchemaType.Source)
                                    For Each dRow In objTable.Rows
                                        If (DoDropRow(dRow, DropMacs)) Then
                                            Continue For
                                        End If
                                        dNewRow = objOutput.NewRow()
                                        ' These base columns are copied for every version.
                                        dNewRow!MacNum = dRow!MacNum
                                        dNewRow!ICEnabled = dRow!ICEnabled
                                        dNewRow!UseServerTime = dRow!UseServerTime
                                        dNewRow!RegOverride = dRow!RegOverride
                                        dNewRow!SlpOverride = dRow!SlpOverride
                                        dNewRow!SlpSrvr = dRow!SlpSrvr
                                        dNewRow!TftpSrvr = dRow!TftpSrvr
                                        dNewRow!RegIntervalSec = dRow!RegIntervalSec
                                        dNewRow!CapKeepAlive = dRow!CapKeepAlive
                                        ' ConfigSIP starts at version 139 and is off before it.
                                        If OldDBVersion >= 139 Then
                                            dNewRow!ConfigSIP = dRow!ConfigSIP
                                        Else
                                            dNewRow!ConfigSIP = False
                                        End If
                                        ' RtpTimeout starts at version 204 and defaults to 5
                                        ' before it.
                                        If OldDBVersion >= 204 Then
                                            dNewRow!RtpTimeout = dRow!RtpTimeout
                                        Else
                                            dNewRow!RtpTimeout = 5
                                        End If
                                        ' Display settings arrive at version 208. Older rows get
                                        ' the f7x5 font, red colour, no priority colouring and a
                                        ' high-priority level of 50.
                                        If OldDBVersion >= 208 Then
                                            dNewRow!ICFont = dRow!ICFont
                                            dNewRow!ICColor = dRow!ICColor
                                            dNewRow!UsePriorityColor = dRow!UsePriorityColor
                                            dNewRow!HighPriorityLevel = dRow!HighPriorityLevel
                                        Else
                                            dNewRow!ICFont = VoipDeviceInfo.DeviceEnums.SignFonts.f7x5
                                            dNewRow!ICColor = VoipDeviceInfo.DeviceEnums.SignColors.red
                                            dNewRow!UsePriorityColor = False
                                            dNewRow!HighPriorityLevel = 50
                                        End If
                                        ' Below VERS_ICMAIN_DNS_SRV (235), DNS SRV selection is
                                        ' off and no primary server is set.
                                        If OldDBVersion >= VERS_ICMAIN_DNS_SRV Then
                                            dNewRow!DNSSrvSelected = dRow!DNSSrvSelected
                                            dNewRow!DNSPrimarySrvr = dRow!DNSPrimarySrvr
                                        Else
                                            dNewRow!DNSSrvSelected = False
                                            dNewRow!DNSPrimarySrvr = ""
                                        End If
                                        objOutput.Rows.Add(dNewRow)
                                    Next dRow
                                    ' Nothing is inserted when every row was dropped.
                                    If objOutput.Rows.Count > 0 Then
                                        Using objCB As Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(objDBAdapter)
                                            objDBAdapter.InsertCommand = objCB.GetInsertCommand
                                            m_HostNew.PerformUpdate(objDBAdapter, objOutput)
                                        End Using
                                    End If
                                End Using
                            End Using
                            ' A failed commit makes the method report False.
                            If bError Then
                                bError = m_HostNew.Transaction_Commit()
                            Else
                                m_HostNew.Transaction_Rollback()
                            End If
                        End If
                    End If
                End Using
                ' An empty ICMAIN table yields True without any write to the new host.
                Return bError
            Catch ex As Exception
                ' The exception text goes to Trace, and the partial import is rolled back.
                m_HostNew.Transaction_Rollback(SoftAccessID)
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

#End Region

#End Region

End Class
