' Copies the strobe, subnet, threat level, UPI property and version info tables from an old
' database (m_HostOld) into a new one (m_HostNew) during an upgrade, with one method per table.
' Each method reads every old row, builds rows against the new table's schema, and fills columns
' that the old version lacks with fixed defaults. It then inserts all rows through a command-built
' adapter inside a single transaction on m_HostNew. The device-keyed tables skip rows that
' DoDropRow flags for the DropMacs set. Subnet rows from before the redesign are rebuilt from
' wildcard text into an address, mask, CIDR and gateway, and the first row that cannot be
' converted fails the whole table.
Imports System.IO
Imports System.Data.Common
Imports System.Net

Imports VoipDataAccess.DataItems

Imports Nortavio.Common
Imports VoipDeviceInfo
Imports Nortavio.IpPaging
Imports VoipDataAccess.DataCommon

Partial Public Class DBConvert
    Implements IDisposable
    Implements IProgressEvent

    '===================================================================
    'IMPORTANT NOTE:
    '  If you make any changes to a database that need to be accounted
    '  for in the conversion process please make sure to update the
    '  constant below and handle the version revision in the correct place
    '  in the database. You must also make a list of the current items
    '  in the database tables at the bottom at this file.
    '===================================================================
    '===   DATABASE VERSION CONSTANTS
    ''' <summary>
    ''' Each constant is the first old database version that holds the named column. A field is
    ''' copied only when the old version is at or above it; otherwise a default is written.
    ''' </summary>
    Private Const VERS_STROBE_SEND_AUDIO As Integer = 124
    ''' <summary>
    ''' Besides gating columns, this version picks both the sort column for the old SUBNETS query
    ''' and whether subnet rows are copied as-is or rebuilt.
    ''' </summary>
    Private Const VERS_SUBNET_REDESIGN As Integer = 200
    Private Const VERS_THREAT_LEVELS_BLINK As Integer = 202
    ''' <summary>
    ''' Below this version every imported subnet is written as Active = True.
    ''' </summary>
    Private Const VERS_SUBNETS_ACTIVE As Integer = 220
    Private Const VERS_UPI_FXO_OUT_ORIG As Integer = 232
    Private Const VERS_UPI_FXO_HOOK_DELAY As Integer = 233
    Private Const VERS_SSH_VERSION As Integer = 265
    Private Const VERS_UPI_AUTO_DTMF As Integer = 266


#Region "Object References"

#End Region

#Region "Conversion Methods"

    ''' <summary>
    ''' Copies STROBE rows for the devices that are kept and returns True when nothing needed
    ''' copying or the commit succeeded. It returns False when the transaction cannot start, the
    ''' commit fails or any step throws.
    ''' </summary>
    Private Function ImportStrobe( _
        ByVal OldDBVersion As Integer, _
        ByVal DropMacs As HashSet(Of String) _
        ) As Boolean

        Dim bRet As Boolean
        Dim DropRow As Boolean
        Dim sql As String
        Dim drOld As DataRow
        Dim drNew As DataRow
        Dim TranName As String = ""

        Try
            bRet = True
            sql = "SELECT * FROM STROBE ORDER BY MacNum"

            ' An old table with no rows returns True straight away, without opening a transaction
            ' on the new database.
            Using dtOld As DataTable = m_HostOld.FillDataTable("STROBE", sql, True)
                If (dtOld.Rows.Count > 0) Then
                    ' When the transaction cannot start, bRet becomes False and neither commit nor
                    ' rollback is attempted on this path.
                    If (Not m_HostNew.Transaction_Begin(TranName)) Then
                        bRet = False
                    Else
                        Using dtNew As New DataTable("STROBE")
                            Using da As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                                ' FillSchema gives dtNew the new database's columns and types, so
                                ' NewRow produces rows that match the target table even where it
                                ' has columns the old one lacks.
                                da.FillSchema(dtNew, SchemaType.Source)
                                For Each drOld In dtOld.Rows
                                    ' DoDropRow decides from the old row and DropMacs whether this
                                    ' device's row is left out of the new database.
                                    DropRow = DoDropRow(drOld, DropMacs)
                                    If (Not DropRow) Then
                                        drNew = dtNew.NewRow()
                                        drNew.Item("MacNum") = drOld.Item("MacNum")
                                        drNew.Item("SyncMaster") = drOld.Item("SyncMaster")
                                        drNew.Item("StrobeGroup") = drOld.Item("StrobeGroup")
                                        ' For example, an old version of 123 writes SendAudio =
                                        ' False, while 124 or higher copies the stored value.
                                        If (OldDBVersion >= VERS_STROBE_SEND_AUDIO) Then
                                            drNew.Item("SendAudio") = drOld.Item("SendAudio")
                                        Else
                                            drNew.Item("SendAudio") = False
                                        End If
                                        ' StrobePriority follows the same rule against a literal
                                        ' version, and it defaults to zero for older databases.
                                        If (OldDBVersion >= 248) Then
                                            drNew.Item("StrobePriority") = drOld.Item("StrobePriority")
                                        Else
                                            drNew.Item("StrobePriority") = 0
                                        End If
                                        dtNew.Rows.Add(drNew)
                                    End If
                                Next
                                ' When every row was dropped, the insert is skipped but the empty
                                ' transaction is still committed.
                                If (dtNew.Rows.Count > 0) Then
                                    Using dbc As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                        ' The command builder derives the INSERT from the
                                        ' adapter's SELECT; every row in dtNew was added with
                                        ' NewRow/Add, so PerformUpdate only issues inserts.
                                        da.InsertCommand = dbc.GetInsertCommand()
                                        m_HostNew.PerformUpdate(da, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using
                        '=== Check if we should commit or rollback transaction
                        If (bRet) Then
                            ' The commit result becomes the method's return value, so a failed
                            ' commit reports the table as not imported.
                            bRet = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return bRet

        Catch ex As Exception
            ' Any exception rolls back the named transaction, writes the exception to the trace
            ' output and returns False.
            m_HostNew.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies SUBNETS into the new schema. From VERS_SUBNET_REDESIGN onward rows are copied column
    ''' by column. Older rows hold wildcard text such as "192.168.1.xxx", and these are converted
    ''' into a normalized network address, dotted mask, CIDR, checked gateway and sequence key, with
    ''' fresh SubnetIDs counted from 1. The first old row that cannot be converted stops the loop,
    ''' nothing is inserted, and the transaction is rolled back.
    ''' </summary>
    Private Function ImportSubnets( _
        ByVal OldDBVersion As Integer _
        ) As Boolean

        Dim bRet As Boolean
        Dim sql As String
        Dim drOld As DataRow
        Dim drNew As DataRow
        Dim TranName As String = ""
        Dim val As Integer
        Dim bOK As Boolean
        Dim CIDR As Integer
        Dim sSubnet As String
        Dim sMask As String
        Dim sGateway As String
        Dim incsec As Boolean
        Dim incport As Boolean
        Dim netaddr As IPAddress
        Dim tmpaddr As IPAddress
        Dim gatewayaddr As IPAddress
        Dim maskaddr As IPAddress
        Dim bytMask As Byte()
        Dim bytGate As Byte()
        Dim bytNaddr As Byte()
        Dim sSeq As String
        Dim dbsub As DataItems.dbSubnet
        Dim sMsg As String
        Dim ind As Integer


        Try
            bRet = True
            ' Both scan options default to False when the old database has no NETOPTIONS values
            ' for them.
            incsec = False
            incport = False

            '=== Get the include secondary and include routers options
            If (OldDBVersion < VERS_SUBNET_REDESIGN) Then
                ' Only pre-redesign databases keep these options in NETOPTIONS, as one global
                ' setting; the values read here are written into every converted subnet row as
                ' ScanSecondary and ScanRouter.
                sql = "SELECT * FROM NETOPTIONS"
                '=== In later versions of DB this should only have one row
                Using dtOld As DataTable = m_HostOld.FillDataTable("NETOPTIONS", sql, True)
                    If (dtOld.Rows.Count > 0) Then
                        drOld = dtOld.Rows(0)
                        ' IncSecPort is read only from version 11 onward, and IncRouterPort only
                        ' from VERS_ROUTER onward.
                        If (OldDBVersion >= 11) Then
                            incsec = CBool(drOld("IncSecPort"))
                        End If
                        If (OldDBVersion >= VERS_ROUTER) Then
                            incport = CBool(drOld("IncRouterPort"))
                        End If
                    End If
                End Using
            End If

            If (OldDBVersion >= VERS_SUBNET_REDESIGN) Then
                ' Redesigned tables are read in SubnetID order, so copied IDs keep their order;
                ' older tables are read in SeqNum order, which decides the new IDs handed out
                ' below.
                sql = "SELECT * FROM SUBNETS ORDER BY SubnetID"
            Else
                sql = "SELECT * FROM SUBNETS ORDER BY SeqNum"
            End If
            Using dtOld As DataTable = m_HostOld.FillDataTable("SUBNETS", sql, True)
                If (dtOld.Rows.Count > 0) Then
                    If (Not m_HostNew.Transaction_Begin(TranName)) Then
                        bRet = False
                    Else
                        Using dtNew As New DataTable("SUBNETS")
                            Using da As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                                ' val is the next SubnetID for converted rows. It starts at 1 and
                                ' is raised only after a row converts, so the IDs stay
                                ' consecutive.
                                val = 1
                                da.FillSchema(dtNew, SchemaType.Source)
                                For Each drOld In dtOld.Rows
                                    ' Every per-row address value is reset here, so a failed parse
                                    ' cannot pick up a value left over from the previous row.
                                    CIDR = 0
                                    bOK = True
                                    netaddr = Nothing
                                    tmpaddr = Nothing
                                    maskaddr = Nothing
                                    gatewayaddr = Nothing
                                    bytMask = Nothing
                                    bytGate = Nothing
                                    bytNaddr = Nothing

                                    drNew = dtNew.NewRow()

                                    ' Redesigned rows already hold every derived value, so they
                                    ' are copied without checks and bOK stays True.
                                    If (OldDBVersion >= VERS_SUBNET_REDESIGN) Then
                                        drNew("SubnetID") = drOld("SubnetID")
                                        drNew("Subnet") = drOld("Subnet")
                                        drNew("SeqNum") = drOld("SeqNum")
                                        drNew("NetMask") = drOld("NetMask")
                                        drNew("Gateway") = drOld("Gateway")
                                        drNew("CIDR") = drOld("CIDR")
                                        drNew("LegacySubnet") = drOld("LegacySubnet")
                                        drNew("LegacySeqNum") = drOld("LegacySeqNum")
                                        drNew("ScanPrimary") = drOld("ScanPrimary")
                                        drNew("ScanSecondary") = drOld("ScanSecondary")
                                        drNew("ScanRouter") = drOld("ScanRouter")
                                        drNew("UseRangePorts") = drOld("UseRangePorts")
                                    Else
                                        '=== Convert an ipv4 only subnet - this will most likely not have a netmask value unless it
                                        '      was set in a previous run of this conversion process.
                                        sSubnet = CStr(drOld("Subnet"))
                                        ' Lower-casing lets the ".xxx" suffix checks and the later
                                        ' 'x'-to-'0' replacement also match upper-case wildcards.
                                        sSubnet = sSubnet.ToLower()

                                        ' NetMask and Gateway exist only from version 3 onward;
                                        ' older rows start with both empty.
                                        If (OldDBVersion >= 3) Then
                                            sMask = CStr(drOld("NetMask"))
                                            sGateway = CStr(drOld("Gateway"))
                                        Else
                                            sMask = [String].Empty
                                            sGateway = [String].Empty
                                        End If

                                        '===   VERS_DONT_INCLUDE_EMPTY_NETMASK
                                        '   Note: when converting the subnets we discovered that in the older versions
                                        '   the netmask was not part of the pk, so all subnets in a datbase must have the
                                        '   same netmask. Since that was the case in the past we don't and shouldn't attempt to
                                        '   guess at a mas for subnets imported with version 3 thru versions prior to
                                        '   VERS_DONT_INCLUDE_EMPTY_NETMASK
                                        If (String.IsNullOrWhiteSpace(sMask)) Then
                                            ' The longest suffix is tested first, because
                                            ' ".xxx.xxx.xxx" also ends with ".xxx". For example,
                                            ' "10.xxx.xxx.xxx" gets 255.0.0.0. An empty mask on a
                                            ' subnet without a wildcard suffix stays empty, fails
                                            ' the format check below and fails the whole import.
                                            If (sSubnet.EndsWith(".xxx.xxx.xxx")) Then
                                                sMask = "255.0.0.0"
                                            ElseIf (sSubnet.EndsWith(".xxx.xxx")) Then
                                                sMask = "255.255.0.0"
                                            ElseIf (sSubnet.EndsWith(".xxx")) Then
                                                sMask = "255.255.255.0"
                                            End If
                                        End If

                                        '===   Mask verification
                                        '  There is a potential to have to adjust the ip address in the subnet if the netmask allows
                                        '  for it so we do the mask verification before the ip address verification
                                        If (bOK) Then
                                            ' A mask that passes the format check is parsed and
                                            ' written back through ToString, so the stored mask is
                                            ' in IPAddress's standard dotted form.
                                            If (IPSupport.ValidIPFormat(sMask)) Then
                                                maskaddr = IPAddress.Parse(sMask)
                                                sMask = maskaddr.ToString()
                                            Else
                                                bOK = False
                                            End If
                                        End If
                                        '=== This is an EXACT check for v10 style netmasks
                                        If (bOK) Then
                                            ' A CIDR value of zero or less fails the row, so a
                                            ' mask that parses but that MaskStringToCIDR rejects
                                            ' still stops the import.
                                            CIDR = IPSupport.MaskStringToCIDR(sMask)
                                            If (CIDR <= 0) Then
                                                bOK = False
                                            End If
                                        End If

                                        '===   Subnet IP conversion
                                        If (bOK) Then
                                            sSubnet = sSubnet.Replace("x"c, "0"c)
                                            If (IPSupport.ValidIPFormat(sSubnet)) Then
                                                tmpaddr = IPAddress.Parse(sSubnet)
                                                sSubnet = tmpaddr.ToString()
                                            Else
                                                bOK = False
                                            End If
                                        End If

                                        '===   Gateway conversion
                                        If (bOK AndAlso Not String.IsNullOrWhiteSpace(sGateway)) Then
                                            ' A gateway with an invalid format is not an error:
                                            ' gatewayaddr stays Nothing, and the text is later
                                            ' logged as an incompatible gateway and discarded.
                                            If (IPSupport.ValidIPFormat(sGateway)) Then
                                                gatewayaddr = IPAddress.Parse(sGateway)
                                            End If
                                        End If

                                        If (bOK AndAlso gatewayaddr IsNot Nothing) Then
                                            bytNaddr = tmpaddr.GetAddressBytes()
                                            bytMask = maskaddr.GetAddressBytes()
                                            bytGate = gatewayaddr.GetAddressBytes()
                                            For ind = 0 To 3
                                                If (bytMask(ind) <> 255) Then
                                                    Exit For
                                                End If
                                                If (bytNaddr(ind) <> bytGate(ind)) Then
                                                    '=== Incompatible gateway - break w/o setting netaddr so that gw is discarded 
                                                    gatewayaddr = Nothing
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        ' When a gateway survives, the network address comes from
                                        ' it instead of the wildcard text. sSubnet is replaced by
                                        ' that address, and a Nothing result fails the row.
                                        If (bOK) Then
                                            If (gatewayaddr IsNot Nothing) Then
                                                '=== We have a provided gateway address - arrange to use it
                                                netaddr = IPSupport.GetNetworkAddress(gatewayaddr, maskaddr)
                                            Else
                                                '=== No provided gateway address - compute one from the subnet and mask
                                                netaddr = IPSupport.GetNetworkAddress(tmpaddr, maskaddr)
                                            End If
                                            If (netaddr Is Nothing) Then
                                                bOK = False
                                            Else
                                                '=== Reset our subnet IP 
                                                sSubnet = netaddr.ToString()
                                            End If
                                        End If

                                        '=== Do we have to modify our checks from above because the subnet mask is wrong?
                                        If (bOK AndAlso gatewayaddr IsNot Nothing) Then
                                            ' A second check with dbSubnet: if it cannot compute
                                            ' its address values for this subnet and mask, or
                                            ' AddressOnSubnet rejects the gateway, the gateway is
                                            ' dropped but the row still converts.
                                            dbsub = New dbSubnet()
                                            dbsub.Subnet = sSubnet
                                            dbsub.NetMask = sMask
                                            If (Not dbsub.ComputeAddressValues()) Then
                                                gatewayaddr = Nothing
                                            ElseIf (Not dbsub.AddressOnSubnet(gatewayaddr.ToString())) Then
                                                gatewayaddr = Nothing
                                            End If
                                        End If

                                        ' Only a gateway that passed every check is kept. A
                                        ' non-empty original that was rejected is logged as a
                                        ' warning on the new database with its original text, and
                                        ' the column is then written as empty.
                                        If (bOK) Then
                                            If (gatewayaddr IsNot Nothing) Then
                                                sGateway = gatewayaddr.ToString()
                                            Else
                                                If (Not String.IsNullOrWhiteSpace(sGateway)) Then
                                                    '=== We have an incompatible gateway address - report it
                                                    sMsg = String.Format("Subnet {0} - Incompatible Gateway discarded - {1}", sSubnet, sGateway)
                                                    m_HostNew.DBLog_Add(LogMsgTypes.Warn, sMsg)
                                                End If
                                                '=== Gateway is not provided
                                                sGateway = [String].Empty
                                            End If
                                        End If

                                        ' LegacySubnet and LegacySeqNum keep the old wildcard text
                                        ' and key next to the converted values, and ScanPrimary is
                                        ' always on for converted rows.
                                        If (bOK) Then
                                            drNew("SubnetID") = val
                                            drNew("Subnet") = sSubnet
                                            drNew("NetMask") = sMask
                                            drNew("Gateway") = sGateway
                                            drNew("CIDR") = CIDR
                                            ' The new SeqNum is rebuilt from the normalized subnet
                                            ' address, so it can differ from the old SeqNum that
                                            ' decided the read order.
                                            sSeq = DeviceSupport.BuildIPSeq(sSubnet)
                                            drNew("SeqNum") = sSeq
                                            drNew("LegacySubnet") = drOld("Subnet")
                                            drNew("LegacySeqNum") = drOld("SeqNum")
                                            drNew("ScanPrimary") = True
                                            drNew("ScanSecondary") = incsec
                                            drNew("ScanRouter") = incport
                                            drNew("UseRangePorts") = False
                                            val += 1
                                        End If
                                    End If
                                    ' One bad row ends the loop with bRet False, so the insert
                                    ' below is skipped and the transaction rolls back; no subnets
                                    ' from this old database are imported.
                                    If (Not bOK) Then
                                        bRet = False
                                        Exit For
                                    End If

                                    ' Description, DNS and Active are filled for both branches.
                                    ' DNS1 and DNS2 exist only from version 8 onward and default
                                    ' to empty strings.
                                    drNew("Description") = drOld("Description")
                                    If (OldDBVersion >= 8) Then
                                        drNew.Item("DNS1") = drOld.Item("DNS1")
                                        drNew.Item("DNS2") = drOld.Item("DNS2")
                                    Else
                                        drNew.Item("DNS1") = ""
                                        drNew.Item("DNS2") = ""
                                    End If
                                    If (OldDBVersion >= VERS_SUBNETS_ACTIVE) Then
                                        ' Before VERS_SUBNETS_ACTIVE the column does not exist, so
                                        ' every subnet is imported as active.
                                        drNew("Active") = drOld("Active")
                                    Else
                                        drNew("Active") = True
                                    End If
                                    dtNew.Rows.Add(drNew)
                                Next
                                '=== Did we do ok for all rows?
                                If (bRet AndAlso dtNew.Rows.Count > 0) Then
                                    Using dbc As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                        da.InsertCommand = dbc.GetInsertCommand()
                                        m_HostNew.PerformUpdate(da, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using
                        '=== Check if we should commit or rollback transaction
                        If (bRet) Then
                            ' A failed commit also makes the method return False.
                            bRet = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return bRet

        Catch ex As Exception
            ' An exception at any point rolls back the named transaction, writes the exception to
            ' the trace output and returns False.
            m_HostNew.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Copies each kept device's THREATLEVELS rows and returns True when nothing needed copying or
    ''' the commit succeeded. It returns False when the transaction cannot start, the commit fails
    ''' or any step throws.
    ''' </summary>
    Private Function ImportThreatLevels( _
        ByVal OldDBVersion As Integer, _
        ByVal DropMacs As HashSet(Of String) _
        ) As Boolean

        Dim bRet As Boolean
        Dim DropRow As Boolean
        Dim sql As String
        Dim drOld As DataRow
        Dim drNew As DataRow
        Dim TranName As String = ""

        Try
            bRet = True
            ' Each device can have several rows, and ItemIndex gives their order within one
            ' MacNum.
            sql = "SELECT * FROM THREATLEVELS ORDER BY MacNum, ItemIndex"

            Using dtOld As DataTable = m_HostOld.FillDataTable("THREATLEVELS", sql, True)
                If (dtOld.Rows.Count > 0) Then
                    If (Not m_HostNew.Transaction_Begin(TranName)) Then
                        bRet = False
                    Else
                        Using dtNew As New DataTable("THREATLEVELS")
                            Using da As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                                da.FillSchema(dtNew, SchemaType.Source)
                                For Each drOld In dtOld.Rows
                                    ' Rows that DoDropRow flags for DropMacs are skipped, so
                                    ' dropped devices leave no threat levels behind.
                                    DropRow = DoDropRow(drOld, DropMacs)
                                    If (Not DropRow) Then
                                        drNew = dtNew.NewRow()
                                        drNew.Item("MacNum") = drOld.Item("MacNum")
                                        drNew.Item("ItemIndex") = drOld.Item("ItemIndex")
                                        drNew.Item("Description") = drOld.Item("Description")
                                        drNew.Item("MinPriority") = drOld.Item("MinPriority")
                                        drNew.Item("MaxPriority") = drOld.Item("MaxPriority")
                                        drNew.Item("UseAudio") = drOld.Item("UseAudio")
                                        drNew.Item("UseText") = drOld.Item("UseText")
                                        drNew.Item("ClearGroup") = drOld.Item("ClearGroup")
                                        ' Blink exists only from VERS_THREAT_LEVELS_BLINK onward;
                                        ' older rows import with blinking off.
                                        If (OldDBVersion >= VERS_THREAT_LEVELS_BLINK) Then
                                            drNew.Item("Blink") = drOld.Item("Blink")
                                        Else
                                            drNew.Item("Blink") = False
                                        End If
                                        dtNew.Rows.Add(drNew)
                                    End If
                                Next
                                ' When every row was dropped, no insert runs but the empty
                                ' transaction is still committed.
                                If (dtNew.Rows.Count > 0) Then
                                    Using dbc As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                        da.InsertCommand = dbc.GetInsertCommand()
                                        m_HostNew.PerformUpdate(da, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using
                        '=== Check if we should commit or rollback transaction
                        If (bRet) Then
                            ' The commit result is returned, so the caller sees a failed commit as
                            ' a failed import.
                            bRet = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return bRet

        Catch ex As Exception
            ' Same failure path as the other imports: roll back the named transaction, trace the
            ' exception, and return False.
            m_HostNew.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies each kept device's UPIPROPS row. The paging and interface columns that every old
    ''' version holds are copied directly. Later columns are copied only from the version that added
    ''' them and otherwise get fixed defaults. The transaction, commit and exception handling match
    ''' the other imports.
    ''' </summary>
    Private Function ImportUPIProps( _
        ByVal OldDBVersion As Integer, _
        ByVal DropMacs As HashSet(Of String) _
        ) As Boolean

        Dim bRet As Boolean
        Dim DropRow As Boolean
        Dim sql As String
        Dim drOld As DataRow
        Dim drNew As DataRow
        Dim TranName As String = ""

        Try
            bRet = True
            sql = "SELECT * FROM UPIPROPS ORDER BY MacNum"

            Using dtOld As DataTable = m_HostOld.FillDataTable("UPIPROPS", sql, True)
                If (dtOld.Rows.Count > 0) Then
                    If (Not m_HostNew.Transaction_Begin(TranName)) Then
                        bRet = False
                    Else
                        Using dtNew As New DataTable("UPIPROPS")
                            Using da As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                                da.FillSchema(dtNew, SchemaType.Source)
                                For Each drOld In dtOld.Rows
                                    ' Rows that DoDropRow flags for DropMacs are skipped before
                                    ' any column is read.
                                    DropRow = DoDropRow(drOld, DropMacs)
                                    If (Not DropRow) Then
                                        drNew = dtNew.NewRow()
                                        drNew.Item("MacNum") = drOld.Item("MacNum")
                                        '=== Paging props
                                        drNew.Item("AbsoluteTimeout") = drOld.Item("AbsoluteTimeout")
                                        drNew.Item("SilenceTimeout") = drOld.Item("SilenceTimeout")
                                        drNew.Item("PageSecCode") = drOld.Item("PageSecCode")
                                        drNew.Item("PassCode") = drOld.Item("PassCode")
                                        drNew.Item("ReverseFXSLeads") = drOld.Item("ReverseFXSLeads")
                                        drNew.Item("PageVolume") = drOld.Item("PageVolume")
                                        drNew.Item("CustomPageSound") = drOld.Item("CustomPageSound")
                                        drNew.Item("StoreForward") = drOld.Item("StoreForward")
                                        drNew.Item("ForwardRepeat") = drOld.Item("ForwardRepeat")
                                        drNew.Item("PrePageAlertTone") = drOld.Item("PrePageAlertTone")
                                        drNew.Item("InterPageDelay") = drOld.Item("InterPageDelay")
                                        drNew.Item("DTMFSignaling") = drOld.Item("DTMFSignaling")
                                        drNew.Item("DTMFDigits") = drOld.Item("DTMFDigits")
                                        drNew.Item("DelayAfterDTMF") = drOld.Item("DelayAfterDTMF")
                                        '=== Interface props
                                        drNew.Item("PotsPriority") = drOld.Item("PotsPriority")
                                        drNew.Item("IFMode") = drOld.Item("IFMode")
                                        ' All five FXO/FXS routing columns were added together, so
                                        ' one version check covers them. Older rows get no
                                        ' caller-ID wait, SIP_Only destinations for both, an empty
                                        ' auto destination and a ring timeout of 30.
                                        If (OldDBVersion >= VERS_UPI_FXO_OUT_ORIG) Then
                                            drNew.Item("FXOOutCIDWait") = drOld.Item("FXOOutCIDWait")
                                            drNew.Item("FXORPDest") = drOld.Item("FXORPDest")
                                            drNew.Item("FXSRPDest") = drOld.Item("FXSRPDest")
                                            drNew.Item("FXOAutoDest") = drOld.Item("FXOAutoDest")
                                            drNew.Item("FXSRingTimeout") = drOld.Item("FXSRingTimeout")
                                        Else
                                            drNew.Item("FXOOutCIDWait") = False
                                            drNew.Item("FXORPDest") = DeviceEnums.RPDestTypes.SIP_Only
                                            drNew.Item("FXSRPDest") = DeviceEnums.RPDestTypes.SIP_Only
                                            drNew.Item("FXOAutoDest") = ""
                                            drNew.Item("FXSRingTimeout") = 30
                                        End If
                                        ' Older rows get an FXOOutHookDelay of 1500.
                                        If (OldDBVersion >= VERS_UPI_FXO_HOOK_DELAY) Then
                                            drNew.Item("FXOOutHookDelay") = drOld.Item("FXOOutHookDelay")
                                        Else
                                            drNew.Item("FXOOutHookDelay") = 1500
                                        End If
                                        ' DialToneType and both FXO volume columns share the
                                        ' literal version 255. Older rows get the Standard tone
                                        ' type and volumes of zero.
                                        If (OldDBVersion >= 255) Then
                                            drNew.Item("DialToneType") = drOld.Item("DialToneType")
                                        Else
                                            drNew.Item("DialToneType") = DeviceEnums.UPIDialToneTypes.Standard
                                        End If
                                        If (OldDBVersion >= 255) Then
                                            drNew.Item("FXOOutRecVol") = drOld.Item("FXOOutRecVol")
                                            drNew.Item("FXOOutXmtVol") = drOld.Item("FXOOutXmtVol")
                                        Else
                                            drNew.Item("FXOOutRecVol") = 0
                                            drNew.Item("FXOOutXmtVol") = 0
                                        End If
                                        ' AutoDTMF defaults to an empty string for databases older
                                        ' than VERS_UPI_AUTO_DTMF.
                                        If (OldDBVersion >= VERS_UPI_AUTO_DTMF) Then
                                            drNew.Item("AutoDTMF") = drOld.Item("AutoDTMF")
                                        Else
                                            drNew.Item("AutoDTMF") = ""
                                        End If
                                        dtNew.Rows.Add(drNew)
                                    End If
                                Next
                                ' The insert is skipped when no rows remain after dropping, but
                                ' the transaction is still committed.
                                If (dtNew.Rows.Count > 0) Then
                                    Using dbc As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                        da.InsertCommand = dbc.GetInsertCommand()
                                        m_HostNew.PerformUpdate(da, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using
                        '=== Check if we should commit or rollback transaction
                        If (bRet) Then
                            ' The commit result becomes the return value.
                            bRet = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return bRet

        Catch ex As Exception
            ' Any exception rolls back the named transaction, traces the error and returns False.
            m_HostNew.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies each kept device's VERSIONINFO row, made of the MAC, its version data and, from
    ''' VERS_SSH_VERSION onward, the SSH version. It returns False on a failed transaction start, a
    ''' failed commit or an exception.
    ''' </summary>
    Private Function ImportVersionInfo( _
        ByVal OldDBVersion As Integer, _
        ByVal DropMacs As HashSet(Of String) _
        ) As Boolean

        Dim bRet As Boolean
        Dim DropRow As Boolean
        Dim sql As String
        Dim drOld As DataRow
        Dim drNew As DataRow
        Dim TranName As String = ""

        Try
            bRet = True
            sql = "SELECT * FROM VERSIONINFO ORDER BY MacNum"

            Using dtOld As DataTable = m_HostOld.FillDataTable("VERSIONINFO", sql, True)
                If (dtOld.Rows.Count > 0) Then
                    If (Not m_HostNew.Transaction_Begin(TranName)) Then
                        bRet = False
                    Else
                        Using dtNew As New DataTable("VERSIONINFO")
                            Using da As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                                da.FillSchema(dtNew, SchemaType.Source)
                                For Each drOld In dtOld.Rows
                                    ' Rows that DoDropRow flags for DropMacs are left out of the
                                    ' new database.
                                    DropRow = DoDropRow(drOld, DropMacs)
                                    If (Not DropRow) Then
                                        drNew = dtNew.NewRow()
                                        drNew.Item("MacNum") = drOld.Item("MacNum")
                                        drNew.Item("VersionData") = drOld.Item("VersionData")
                                        ' Databases older than VERS_SSH_VERSION have no SshVersion
                                        ' column, so the new row gets an empty string.
                                        If (OldDBVersion >= VERS_SSH_VERSION) Then
                                            drNew.Item("SshVersion") = drOld.Item("SshVersion")
                                        Else
                                            drNew.Item("SshVersion") = ""
                                        End If
                                        dtNew.Rows.Add(drNew)
                                    End If
                                Next
                                ' As in the other imports, the insert runs only when at least one
                                ' row was kept.
                                If (dtNew.Rows.Count > 0) Then
                                    Using dbc As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(da)
                                        da.InsertCommand = dbc.GetInsertCommand()
                                        m_HostNew.PerformUpdate(da, dtNew)
                                    End Using
                                End If
                            End Using
                        End Using
                        '=== Check if we should commit or rollback transaction
                        If (bRet) Then
                            ' The commit result becomes the method's return value.
                            bRet = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return bRet

        Catch ex As Exception
            ' An exception rolls back the named transaction, goes to the trace output, and makes
            ' the method return False.
            m_HostNew.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function


#End Region

End Class
