' Copies the network-related tables INPUTS848, NETOPTIONS and NETWORK from the old database host
' (m_HostOld) into the new one (m_HostNew) during a schema upgrade. Each import reads all source
' rows and builds rows shaped by the new table's schema. It copies the columns that existed at the
' old schema version, fills defaults for the rest, and writes the rows through a command-builder
' adapter inside one transaction on the new host. INPUTS848 and NETWORK are per-device tables
' whose rows can be skipped by DoDropRow against the DropMacs set, while NETOPTIONS holds one row
' that is merged into whatever the new database already has. Each function returns False after any
' failure, rolling back the open transaction when an exception is caught.
Imports Nortavio.Common
Imports VoipDeviceInfo

Partial Public Class DBConvert
    Implements System.IDisposable
    Implements Nortavio.Common.IProgressEvent

    ''' <summary>
    ''' These constants are schema-version thresholds compared with OldDBVersion using &gt;=: a
    ''' column is read from the old row only when the old database is at least that version,
    ''' otherwise a default is written. For example, a version 17 database gets an empty StunServer,
    ''' while a version 18 database has its StunServer copied.
    ''' </summary>
    Private Const VERS_STUN_SERVER As Integer = 18  ' database version when stun server added to network
    Private Const VERS_REPLACE_REVS As Integer = 20  ' database version with new revs
    Private Const VERS_FTP_CONNECT_SECS As Integer = 72  ' when FTPConnectSeconds added to table
    Private Const VERS_DSCP_TRANSLATE As Integer = 77  ' version when TOS changed to DSCP value directly
    Private Const VERS_SSH_CONNECT_SECS As Integer = 80  ' when SSHConnectSeconds added to table
    Private Const VERS_NTP_ORDER As Integer = 214  ' When NTP order changed
    ''' <summary>
    ''' Gates the three Https columns of NETWORK; below this version all three are written as False.
    ''' </summary>
    Private Const VERS_NETWORK_HTTPS As Integer = 242
    Private Const VERS_SIP_CONTROL As Integer = 252  ' when SIPActiveTime was added
    Private Const VERS_VALIDITY_DELAY_848 As Integer = 257   ' when Validity Delay was added to 848
    ''' <summary>
    ''' Gates VPHActiveTime, BaseActiveTime, CtlMode and DeactivateMode in INPUTS848, which are
    ''' copied together or defaulted together.
    ''' </summary>
    Private Const VERS_VPH_CONTROL As Integer = 260

#Region "8.48"
    ''' <summary>
    ''' Returns True when the old table has no rows (no transaction is begun) or when the commit
    ''' succeeds. It returns False if the transaction cannot start, the commit fails, or any
    ''' exception is thrown while reading, converting or writing.
    ''' </summary>
    Private Function ImportInputs848(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Declared outside the Try so that the Catch block can pass the same transaction handle to
        ' Transaction_Rollback.
        Dim sTran As String = ""
        Try
            Dim bOK As Boolean = True
            ' Ordering by MacNum then InputNum makes the rows reach the new table grouped by
            ' device and in input order.
            Dim sSQL As String = "SELECT * FROM INPUTS848 ORDER BY MacNum, InputNum"
            Using tableExist As DataTable = m_HostOld.FillDataTable("INPUTS848", sSQL, True)
                If tableExist.Rows.Count > 0 Then
                    ' The transaction is opened only after the old table is known to have rows, so
                    ' an empty source leaves the new database untouched.
                    If Not m_HostNew.Transaction_Begin(sTran) Then Return False
                    Using newTable As New DataTable("INPUTS848")
                        Using adapter As System.Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(sSQL)
                            ' FillSchema gives newTable the new database's columns and types
                            ' without loading any data, so every row built below is inserted
                            ' rather than updated.
                            adapter.FillSchema(newTable, SchemaType.Source)
                            For Each rowOld As DataRow In tableExist.Rows
                                ' convert to new-style
                                If DoDropRow(rowOld, DropMacs) Then
                                Else
                                    ' DestCode and DestGroup are read into locals because they are
                                    ' both copied and used again below to derive DestFormat for
                                    ' pre-101 data.
                                    Dim sCode As String = rowOld.Item("DestCode")
                                    Dim GroupCode As Boolean = rowOld.Item("DestGroup")

                                    Dim rowNew As DataRow = newTable.NewRow
                                    rowNew.Item("MacNum") = rowOld.Item("MacNum")
                                    rowNew.Item("InputNum") = rowOld.Item("InputNum")
                                    rowNew.Item("Description") = rowOld.Item("Description")
                                    rowNew.Item("Priority") = rowOld.Item("Priority")
                                    rowNew.Item("SendState") = rowOld.Item("SendState")
                                    rowNew.Item("GroupHandshake") = rowOld.Item("GroupHandshake")
                                    rowNew.Item("DestCode") = sCode
                                    rowNew.Item("DestRelay") = rowOld.Item("DestRelay")
                                    rowNew.Item("DestGroup") = GroupCode
                                    ' Inputs from versions below 8 had no resend interval stored,
                                    ' so a fixed 30 is written instead.
                                    If OldDBVersion >= 8 Then
                                        rowNew.Item("ResendInterval") = rowOld.Item("ResendInterval")
                                    Else
                                        rowNew.Item("ResendInterval") = 30
                                    End If
                                    If OldDBVersion >= 9 Then
                                        rowNew.Item("ResendCheck") = rowOld.Item("ResendCheck")
                                    Else
                                        rowNew.Item("ResendCheck") = 0
                                    End If
                                    ' From version 101 DestFormat is copied; older rows get a
                                    ' format derived from the destination code and group flag.
                                    If OldDBVersion >= 101 Then
                                        rowNew.Item("DestFormat") = rowOld.Item("DestFormat")
                                    Else
                                        ' For example, a version 100 row with a non-blank DestCode
                                        ' and DestGroup True becomes Alphabetic, while a blank or
                                        ' whitespace code, or DestGroup False, gives PeerCode.
                                        If Not String.IsNullOrWhiteSpace(sCode) And GroupCode Then
                                            rowNew.Item("DestFormat") = DeviceEnums.CodeMapFormats.Alphabetic
                                        Else
                                            rowNew.Item("DestFormat") = DeviceEnums.CodeMapFormats.PeerCode
                                        End If
                                    End If
                                    If OldDBVersion >= 240 Then
                                        rowNew.Item("BootDelay") = rowOld.Item("BootDelay")
                                    Else
                                        ' Below version 240 the boot delay comes from the shared
                                        ' default constant rather than a literal.
                                        rowNew.Item("BootDelay") = DefaultConstants.DEF_SW_BOOT_DELAY
                                    End If
                                    If OldDBVersion >= VERS_VALIDITY_DELAY_848 Then
                                        rowNew.Item("ValidityDelay") = rowOld.Item("ValidityDelay")
                                    Else
                                        rowNew.Item("ValidityDelay") = 0
                                    End If
                                    ' From VERS_SIP_CONTROL the SIP active time is copied; older
                                    ' rows get 5.
                                    If OldDBVersion >= VERS_SIP_CONTROL Then
                                        rowNew.Item("SIPActiveTime") = rowOld.Item("SIPActiveTime")
                                    Else
                                        rowNew.Item("SIPActiveTime") = 5
                                    End If
                                    If OldDBVersion >= VERS_VPH_CONTROL Then
                                        rowNew.Item("VPHActiveTime") = rowOld.Item("VPHActiveTime")
                                        rowNew.Item("BaseActiveTime") = rowOld.Item("BaseActiveTime")
                                        rowNew.Item("CtlMode") = rowOld.Item("CtlMode")
                                        rowNew.Item("DeactivateMode") = rowOld.Item("DeactivateMode")
                                    Else
                                        ' Rows older than VERS_VPH_CONTROL default to InputPhone
                                        ' control with SIP deactivation, a VPH active time of 5
                                        ' and a base active time of 0.
                                        rowNew.Item("VPHActiveTime") = 5
                                        rowNew.Item("BaseActiveTime") = 0
                                        rowNew.Item("CtlMode") = DeviceEnums.InputCtlModes.InputPhone
                                        rowNew.Item("DeactivateMode") = DeviceEnums.InputDeactivateModes.SIP
                                    End If
                                    ' Only rows that pass the DoDropRow check reach newTable, so
                                    ' dropped devices produce no INPUTS848 rows.
                                    newTable.Rows.Add(rowNew)
                                End If
                            Next
                            ' When every row was dropped nothing is written, but the transaction
                            ' below is still committed.
                            If newTable.Rows.Count > 0 Then
                                Using builder As System.Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adapter)
                                    adapter.InsertCommand = builder.GetInsertCommand  ' because this is a simple table with no keys
                                    m_HostNew.PerformUpdate(adapter, newTable)
                                End Using
                            End If
                        End Using
                    End Using
                    If bOK Then
                        ' The commit result becomes the function's result, so a failed commit is
                        ' reported as False.
                        bOK = m_HostNew.Transaction_Commit
                    Else
                        m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using
            Return bOK
        Catch ex As Exception
            ' The exception text goes to Trace only; the caller sees just the False return.
            m_HostNew.Transaction_Rollback(sTran)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region


#Region "FILE upgrade"


#Region "NETOPTIONS"
    ''' <summary>
    ''' Only the first row of the old NETOPTIONS table is used, and it is merged into the new
    ''' table's first row, or into a new row if the new table is empty.
    ''' </summary>
    Private Function ImportNetOptions(ByVal OldDBVersion As Integer) As Boolean
        Dim sTran As String = ""
        ' Kept outside the version checks so the SCP/SFTP branch further down can reuse the FTP
        ' connect time read from the old row; it stays 0 for versions below VERS_FTP_CONNECT_SECS.
        Dim nFTPConnect As Integer = 0
        Try
            Dim bOK As Boolean = True
            Dim sSQL As String = "SELECT * FROM NETOPTIONS"
            Using TableExist As DataTable = m_HostOld.FillDataTable("NETOPTIONS", sSQL, True)
                If TableExist.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(sTran) Then Return False
                    Using TableNew As New DataTable("NETOPTIONS")
                        Using Adapter As System.Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(sSQL)
                            Adapter.FillSchema(TableNew, SchemaType.Source)
                            ' Unlike the per-device imports, this table is filled from the new
                            ' database so that an existing options row can be updated in place.
                            Adapter.Fill(TableNew)

                            Dim rowOld As DataRow = TableExist.Rows(0)

                            Dim bNew As Boolean
                            Dim rowNew As DataRow
                            ' bNew controls default handling: defaults are written only into a
                            ' freshly created row, while an existing row keeps its current values
                            ' for columns the old version lacked.
                            If TableNew.Rows.Count = 0 Then
                                bNew = True
                                rowNew = TableNew.NewRow
                            Else
                                bNew = False
                                rowNew = TableNew.Rows(0)
                            End If

                            ' These four columns are copied at every old version and overwrite any
                            ' existing values.
                            rowNew.Item("NetworkPort") = rowOld.Item("NetworkPort")
                            rowNew.Item("ControlAddress") = rowOld.Item("ControlAddress")
                            rowNew.Item("TTL") = rowOld.Item("TTL")
                            rowNew.Item("MulticastScan") = rowOld.Item("MulticastScan")

                            If OldDBVersion >= 3 Then
                                Dim MaxThreads As Integer = rowOld.Item("MaxThreads")
                                ' The old value passes through FixMaxThreads before it is stored,
                                ' so the new database may hold a different number than the old one
                                ' did.
                                MaxThreads = DataItems.dbNetOption.FixMaxThreads(MaxThreads)
                                rowNew.Item("MaxThreads") = MaxThreads
                            Else
                                ' For a version 1 or 2 database, a new row gets VERS_REPLACE_REVS,
                                ' which is 20, as its MaxThreads.
                                If bNew Then rowNew.Item("MaxThreads") = VERS_REPLACE_REVS ' default
                            End If
                            If OldDBVersion >= 5 Then
                                rowNew.Item("FTPMode") = rowOld.Item("FTPMode")
                            Else
                                If bNew Then rowNew.Item("FTPMode") = 0
                            End If
                            If OldDBVersion >= 11 Then
                                rowNew.Item("SecNetworkPort") = rowOld.Item("SecNetworkPort")
                                rowNew.Item("IncSecPort") = rowOld.Item("IncSecPort")
                            Else
                                ' Below version 11 a new row gets secondary port 4120 with
                                ' IncSecPort False.
                                If bNew Then
                                    rowNew.Item("SecNetworkPort") = 4120
                                    rowNew.Item("IncSecPort") = False
                                End If
                            End If
                            If OldDBVersion >= VERS_DEBUG_PORTS Then
                                rowNew.Item("debugport") = rowOld.Item("debugport")
                                rowNew.Item("debugmcast") = rowOld.Item("debugmcast")
                            Else
                                If bNew Then
                                    rowNew.Item("debugport") = 4121
                                    rowNew.Item("debugmcast") = "239.1.1.5"
                                End If
                            End If
                            If OldDBVersion >= VERS_ROUTER Then
                                rowNew.Item("RouterPort") = rowOld.Item("RouterPort")
                                rowNew.Item("IncRouterPort") = rowOld.Item("IncRouterPort")
                            Else
                                ' Router port defaults to 4197 with IncRouterPort False when the
                                ' old database predates VERS_ROUTER.
                                If bNew Then
                                    rowNew.Item("RouterPort") = 4197
                                    rowNew.Item("IncRouterPort") = False
                                End If
                            End If
                            If OldDBVersion >= VERS_FTP_CONNECT_SECS Then ' when FTPConnectSeconds added to table
                                ' Captured in nFTPConnect as well as stored, because the SCP and
                                ' SFTP fields below may inherit it.
                                nFTPConnect = rowOld.Item("FTPConnectSeconds")
                                rowNew.Item("FTPConnectSeconds") = nFTPConnect
                            Else
                                If bNew Then rowNew.Item("FTPConnectSeconds") = 0
                            End If
                            If OldDBVersion >= VERS_SSH_CONNECT_SECS Then ' when SSHConnectSeconds added to table
                                rowNew.Item("SSHConnectSeconds") = rowOld.Item("SSHConnectSeconds")
                            Else
                                If bNew Then rowNew.Item("SSHConnectSeconds") = 0
                            End If
                            If OldDBVersion >= 110 Then     ' when SCP/SFTP added to table
                                rowNew.Item("SCPConnectSeconds") = rowOld.Item("SCPConnectSeconds")
                                rowNew.Item("SFTPConnectSeconds") = rowOld.Item("SFTPConnectSeconds")
                            Else
                                ' Worked example: a version 90 database with FTPConnectSeconds 15
                                ' has no SCP/SFTP columns, so both become 15. A version 50
                                ' database leaves nFTPConnect at 0, so a new row gets 0 for both,
                                ' and an existing row is left unchanged.
                                If nFTPConnect > 0 Then
                                    ' migrate connect-seconds from the FTP field or add new fields w/ default
                                    rowNew.Item("SCPConnectSeconds") = nFTPConnect
                                    rowNew.Item("SFTPConnectSeconds") = nFTPConnect
                                Else
                                    If bNew Then
                                        rowNew.Item("SCPConnectSeconds") = 0
                                        rowNew.Item("SFTPConnectSeconds") = 0
                                    End If
                                End If
                            End If

                            ' An existing row fetched by Fill is changed in place and is already
                            ' tracked as modified, so only a newly created row needs Rows.Add.
                            If bNew Then TableNew.Rows.Add(rowNew)
                            If TableNew.Rows.Count > 0 Then
                                Using builder As System.Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                                    ' Both commands are generated because the single row may be
                                    ' either an insert or an update, depending on bNew.
                                    Adapter.InsertCommand = builder.GetInsertCommand
                                    Adapter.UpdateCommand = builder.GetUpdateCommand
                                    m_HostNew.PerformUpdate(Adapter, TableNew)
                                End Using
                            End If
                        End Using
                    End Using
                    If bOK Then
                        bOK = m_HostNew.Transaction_Commit
                    Else
                        m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using
            Return bOK
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(sTran)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region


#Region "NETWORK"
    ''' <summary>
    ''' Builds one NETWORK row per kept device, using the same transaction pattern as
    ''' ImportInputs848: it returns True for an empty source and False on a start or commit failure
    ''' or an exception.
    ''' </summary>
    Private Function ImportNetwork(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Dim sTran As String = ""
        Try
            Dim bOK As Boolean = True
            Dim sSQL As String = "SELECT * FROM NETWORK ORDER BY MacNum"
            Using TableExist As DataTable = m_HostOld.FillDataTable("NETWORK", sSQL, True)
                If TableExist.Rows.Count > 0 Then
                    If Not m_HostNew.Transaction_Begin(sTran) Then Return False
                    Using TableNew As New DataTable("NETWORK")
                        Using Adapter As System.Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(sSQL)
                            ' Only the schema is loaded, so every converted row is inserted; the
                            ' new table is not read for existing rows.
                            Adapter.FillSchema(TableNew, SchemaType.Source)
                            For Each rowOld As DataRow In TableExist.Rows
                                ' convert to new-style
                                If DoDropRow(rowOld, DropMacs) Then
                                Else
                                    Dim rowNew As DataRow = TableNew.NewRow
                                    ' The columns up to v2audiomcast are copied at every old
                                    ' version; the version-gated ones follow.
                                    rowNew.Item("MacNum") = rowOld.Item("MacNum")
                                    rowNew.Item("OrigDHCP") = rowOld.Item("OrigDHCP")
                                    rowNew.Item("FileDHCP") = rowOld.Item("FileDHCP")
                                    rowNew.Item("EditDHCP") = rowOld.Item("EditDHCP")
                                    rowNew.Item("FileIP") = rowOld.Item("FileIP")
                                    rowNew.Item("EditIP") = rowOld.Item("EditIP")
                                    rowNew.Item("netmask") = rowOld.Item("netmask")
                                    rowNew.Item("gateway") = rowOld.Item("gateway")
                                    rowNew.Item("syslogd") = rowOld.Item("syslogd")
                                    rowNew.Item("syslogdip") = rowOld.Item("syslogdip")
                                    rowNew.Item("v1ctlport") = rowOld.Item("v1ctlport")
                                    rowNew.Item("v1mcast") = rowOld.Item("v1mcast")
                                    rowNew.Item("v2ctlport") = rowOld.Item("v2ctlport")
                                    rowNew.Item("v2ctlmcast") = rowOld.Item("v2ctlmcast")
                                    rowNew.Item("v2audioport") = rowOld.Item("v2audioport")
                                    rowNew.Item("v2audiomcast") = rowOld.Item("v2audiomcast")
                                    If OldDBVersion >= 8 Then   ' multicast setup port added
                                        rowNew.Item("setupport") = rowOld.Item("setupport")
                                        rowNew.Item("setupmcast") = rowOld.Item("setupmcast")
                                    Else
                                        ' Before version 8 there was no separate setup channel, so
                                        ' the setup port and multicast address are taken from the
                                        ' v2 control values of the same row.
                                        rowNew.Item("setupport") = rowOld.Item("v2ctlport")
                                        rowNew.Item("setupmcast") = rowOld.Item("v2ctlmcast")
                                    End If
                                    If OldDBVersion >= 11 Then
                                        rowNew.Item("secsetupport") = rowOld.Item("secsetupport")
                                    Else
                                        ' Same secondary port default of 4120 as the NETOPTIONS
                                        ' import uses.
                                        rowNew.Item("secsetupport") = 4120
                                    End If
                                    If OldDBVersion >= 8 Then
                                        rowNew.Item("DNS1") = rowOld.Item("DNS1")
                                        rowNew.Item("DNS2") = rowOld.Item("DNS2")
                                    Else
                                        ' DNS servers, time server and beacon all arrived at
                                        ' version 8; older rows get empty strings and Beacon True.
                                        rowNew.Item("DNS1") = ""
                                        rowNew.Item("DNS2") = ""
                                    End If
                                    If OldDBVersion >= 8 Then
                                        rowNew.Item("TimeServer") = rowOld.Item("TimeServer")
                                    Else
                                        rowNew.Item("TimeServer") = ""
                                    End If
                                    If OldDBVersion >= 8 Then
                                        rowNew.Item("Beacon") = rowOld.Item("Beacon")
                                    Else
                                        rowNew.Item("Beacon") = True
                                    End If
                                    If OldDBVersion >= 11 Then
                                        ' TOSBits exists from version 11. Between 11 and
                                        ' VERS_DSCP_TRANSLATE minus one, the stored value is
                                        ' passed through DeviceInfo.TranslateDSCP; from
                                        ' VERS_DSCP_TRANSLATE on, it is copied unchanged.
                                        Dim nTOS As Integer = rowOld.Item("TOSBits")
                                        If OldDBVersion >= VERS_DSCP_TRANSLATE Then
                                            rowNew.Item("TOSBits") = nTOS
                                        Else
                                            rowNew.Item("TOSBits") = DeviceInfo.TranslateDSCP(nTOS)
                                        End If
                                    Else
                                        ' Rows older than version 11 get the fixed value 184.
                                        rowNew.Item("TOSBits") = 184
                                    End If
                                    If OldDBVersion >= VERS_STUN_SERVER Then
                                        rowNew.Item("StunServer") = rowOld.Item("StunServer")
                                    Else
                                        rowNew.Item("StunServer") = ""
                                    End If
                                    If OldDBVersion >= VERS_DEBUG_PORTS Then
                                        rowNew.Item("debugport") = rowOld.Item("debugport")
                                        rowNew.Item("debugsecport") = rowOld.Item("debugsecport")
                                        rowNew.Item("debugmcast") = rowOld.Item("debugmcast")
                                    Else
                                        ' Debug defaults match those used for NETOPTIONS, with an
                                        ' added secondary debug port of 4122.
                                        rowNew.Item("debugport") = 4121
                                        rowNew.Item("debugsecport") = 4122
                                        rowNew.Item("debugmcast") = "239.1.1.5"
                                    End If
                                    If OldDBVersion >= VERS_ROUTER Then
                                        rowNew.Item("RouterPort") = rowOld.Item("RouterPort")
                                    Else
                                        ' Router port default 4197 matches the NETOPTIONS default.
                                        rowNew.Item("RouterPort") = 4197
                                    End If
                                    If OldDBVersion >= 115 Then  ' when SIP Call Server added
                                        rowNew.Item("SIPExternIP") = rowOld.Item("SIPExternIP")
                                    Else
                                        rowNew.Item("SIPExternIP") = ""
                                    End If
                                    If OldDBVersion >= 137 Then
                                        rowNew.Item("DHCPTimeout") = rowOld.Item("DHCPTimeout")
                                        rowNew.Item("DefaultIP") = rowOld.Item("DefaultIP")
                                        rowNew.Item("DefaultNM") = rowOld.Item("DefaultNM")
                                        rowNew.Item("DefaultGW") = rowOld.Item("DefaultGW")
                                    Else
                                        ' Before version 137 the DHCP timeout is set to 180 and
                                        ' the fallback address, netmask and gateway are left
                                        ' empty.
                                        rowNew.Item("DHCPTimeout") = 180
                                        rowNew.Item("DefaultIP") = ""
                                        rowNew.Item("DefaultNM") = ""
                                        rowNew.Item("DefaultGW") = ""
                                    End If
                                    If OldDBVersion >= 209 Then
                                        rowNew.Item("syslogdport") = rowOld.Item("syslogdport")
                                        rowNew.Item("syslogdtransport") = rowOld.Item("syslogdtransport")
                                    Else
                                        ' Older rows get the standard syslog port 514 over UDP.
                                        rowNew.Item("syslogdport") = 514
                                        rowNew.Item("syslogdtransport") = DeviceEnums.SyslogTransport.UDP
                                    End If
                                    If OldDBVersion >= 211 Then
                                        rowNew.Item("LLMNR") = rowOld.Item("LLMNR")
                                    Else
                                        ' Before version 211 LLMNR is written as enabled.
                                        rowNew.Item("LLMNR") = True
                                    End If
                                    If OldDBVersion >= VERS_NTP_ORDER Then
                                        rowNew.Item("NtpOrder") = rowOld.Item("NtpOrder")
                                    Else
                                        ' Rows older than VERS_NTP_ORDER get the StaticOnly NTP
                                        ' order.
                                        rowNew.Item("NtpOrder") = DeviceEnums.NtpOrders.StaticOnly
                                    End If
                                    If OldDBVersion >= VERS_NETWORK_HTTPS Then
                                        rowNew.Item("HttpsDefault") = rowOld.Item("HttpsDefault")
                                        rowNew.Item("HttpsFlag") = rowOld.Item("HttpsFlag")
                                        rowNew.Item("HttpsOnly") = rowOld.Item("HttpsOnly")
                                    Else
                                        rowNew.Item("HttpsDefault") = False
                                        rowNew.Item("HttpsFlag") = False
                                        rowNew.Item("HttpsOnly") = False
                                    End If
                                    TableNew.Rows.Add(rowNew)
                                End If
                            Next
                            ' If DoDropRow removed every device, no insert is attempted, but the
                            ' transaction is still committed.
                            If TableNew.Rows.Count > 0 Then
                                Using builder As System.Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                                    Adapter.InsertCommand = builder.GetInsertCommand  ' because this is a simple table w/o a key
                                    m_HostNew.PerformUpdate(Adapter, TableNew)
                                End Using
                            End If
                        End Using
                    End Using
                    If bOK Then
                        bOK = m_HostNew.Transaction_Commit
                    Else
                        m_HostNew.Transaction_Rollback()
                    End If
                End If
            End Using
            Return bOK
        Catch ex As Exception
            ' Rolls back the transaction opened with sTran, logs the exception to Trace and
            ' reports failure to the caller.
            m_HostNew.Transaction_Rollback(sTran)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region


#End Region


End Class
