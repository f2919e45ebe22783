' Copies chosen settings tables from one SQLite database file into another of the same schema
' version, and finalizes a converted database by running version-dependent upgrade steps.
' TransferSettings opens the source into m_HostOld and the destination into m_HostNew, checks both
' versions, then calls ImportTableData once per selected table. Each table copy runs in its own
' transaction on m_HostNew, so tables copied before a later failure or a cancellation stay
' committed. ImportTableData and ImportAdminProps need both hosts connected first. FinalizeConvert
' opens its own connection and applies every upgrade step in a single transaction.
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common

Partial Public Class DBConvert
    Implements IDisposable, IProgressEvent

#Region "Class Level Declarations"

    ''' <summary>
    ''' Schema version below which a converted database has its boxes flagged for the default group
    ''' during finalization.
    ''' </summary>
    Private Const VERS_HAS_DEFAULT_GROUP = 229  'added 9-18-12
    ''' <summary>
    ''' Exact schema version that both files in a settings transfer must report; a file at 270 or
    ''' 272 is rejected.
    ''' </summary>
    Private Const VERS_BOXES_ORIG_TYPE = 271    'added 2-18-16

    ''' <summary>
    ''' Device information handed to the BaseAccess connection that FinalizeConvert opens.
    ''' </summary>
    Private DEVINFO As VoipDeviceInfo.DeviceInfo

    ''' <summary>
    ''' Source connection, set by TransferSettings and read by the import methods.
    ''' </summary>
    Private m_HostOld As AccessHost
    ''' <summary>
    ''' Destination connection: every import deletes, inserts and commits through this host.
    ''' </summary>
    Private m_HostNew As AccessHost

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns True only when no check failed and no cancellation was seen; ErrorMsg then stays
    ''' empty. An exception is only traced, so the result stays False and ErrorMsg may be empty. An
    ''' empty or Nothing Items set skips all work and returns True unless cancellation was already
    ''' requested.
    ''' </summary>
    Public Function TransferSettings(ByVal SrcFile As String,
                                     ByVal DstFile As String,
                                     ByVal DBPasswd As String,
                                     ByVal Items As HashSet(Of DataFlags),
                                     ByVal Token As Threading.CancellationToken,
                                     ByRef ErrorMsg As String) As Boolean

        Try
            TransferSettings = False

            ErrorMsg = ""
            Dim sErrPref As String = "Transfer Settings : "

            ' The hosts are closed before any file checks so that a stale connection from an
            ' earlier call is never reused.
            If Items Is Nothing OrElse Items.Count < 1 Then
                'do nothing
            ElseIf Not CloseConnections() Then
                ErrorMsg = sErrPref & "Unable to initialize connections"
            ElseIf Not IO.File.Exists(SrcFile) Then
                ErrorMsg = sErrPref & "MISSING FILE : " & SrcFile
            ElseIf Not IO.File.Exists(DstFile) Then
                ErrorMsg = sErrPref & "MISSING FILE : " & DstFile
            ElseIf StrComp(SrcFile, DstFile, CompareMethod.Text) = 0 Then
                ErrorMsg = sErrPref & "Source and Destination files must be different"
            Else
                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    'open the source file
                    m_HostOld = New AccessHost(SrcFile, DBPasswd, DataCommon.DataProviders.SQLite, True)
                    m_HostOld.JournalMode = DataSupport.MiscSupport.JournalModes.Memory
                    If Not m_HostOld.Connect() Then
                        ErrorMsg = sErrPref & "Failed to connect to source database"
                    Else
                        Dim sSql As String = "SELECT DBVersion FROM DBVERSION"
                        Dim iVers As Integer = m_HostOld.ExecuteIntQuery(sSql)
                        ' The source must match version 271 exactly; anything older or newer stops
                        ' the transfer before any table is touched.
                        If iVers <> VERS_BOXES_ORIG_TYPE Then
                            ErrorMsg = sErrPref & "Wrong version of source database"
                        End If
                    End If
                End If

                ' Skipped when the source check set ErrorMsg or cancellation was requested, so the
                ' destination is never opened in those cases.
                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    'open the destination file
                    m_HostNew = New AccessHost(DstFile, DBPasswd, DataCommon.DataProviders.SQLite, True)
                    m_HostNew.JournalMode = DataSupport.MiscSupport.JournalModes.Memory
                    If Not m_HostNew.Connect() Then
                        ErrorMsg = sErrPref & "Failed to connect to destination database"
                    Else
                        Dim sSql As String = "SELECT DBVersion FROM DBVERSION"
                        Dim iVers As Integer = m_HostNew.ExecuteIntQuery(sSql)
                        If iVers <> VERS_BOXES_ORIG_TYPE Then
                            ErrorMsg = sErrPref & "Wrong version of destination database"
                        End If
                    End If
                End If

                ' Each block below repeats the same guard, so the first failure or cancellation
                ' skips every later table while keeping the tables already committed.
                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.NetOptions) Then
                        If Not ImportTableData("NETOPTIONS") Then
                            ErrorMsg = sErrPref & "Transfer of Tool Network Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.Subnets) Then
                        'do subnets first, then ipranges
                        If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                            If Not ImportTableData("SUBNETS") Then
                                ErrorMsg = sErrPref & "Transfer of Subnet Definitions failed"
                            End If
                        End If
                        If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                            If Not ImportTableData("IPRANGES") Then
                                ErrorMsg = sErrPref & "Transfer of IP Address Ranges failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.IgnoreList) Then
                        If Not ImportTableData("IGNORELIST") Then
                            ErrorMsg = sErrPref & "Transfer of Ignore List failed"
                        End If
                    End If
                End If

                ' The three job tables commit separately: if JOBNOTES fails, the JOBINFO rows
                ' already copied remain in the destination.
                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.JobInfo) Then
                        If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                            If Not ImportTableData("JOBINFO") Then
                                ErrorMsg = sErrPref & "Transfer of Job Information failed"
                            End If
                        End If
                        If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                            If Not ImportTableData("JOBNOTES") Then
                                ErrorMsg = sErrPref & "Transfer of Job Notes failed"
                            End If
                        End If
                        If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                            If Not ImportTableData("JOBCONTACTS") Then
                                ErrorMsg = sErrPref & "Transfer of Job Contacts failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.CSRInfo) Then
                        If Not ImportTableData("CSRINFO") Then
                            ErrorMsg = sErrPref & "Transfer of CSR Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And Not Token.IsCancellationRequested Then
                    If Items.Contains(DataFlags.EncryptCache) Then
                        If Not ImportTableData("ENCRYPTCACHE") Then
                            ErrorMsg = sErrPref & "Transfer of Encryption Cache failed"
                        End If
                    End If
                End If

            End If

            ' A failure message takes priority over cancellation; the abort message is set only
            ' when every step that ran succeeded.
            If ErrorMsg.Length = 0 Then
                If Token.IsCancellationRequested Then
                    ErrorMsg = sErrPref & "Transfer of settings was aborted"
                Else
                    TransferSettings = True
                End If
            End If

        Catch ex As Exception
            ' No ErrorMsg is set here, so the caller gets False with whatever message was built
            ' before the exception.
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on every path, including early returns from the checks and exceptions.
            CloseConnections()
        End Try

    End Function

    ''' <summary>
    ''' Runs every upgrade step inside one transaction on its own BaseAccess connection, so either
    ''' all steps commit or none do. Only the first two steps set ErrorMsg; later failures clear bOk
    ''' only, leaving ErrorMsg empty. The result is True only when the commit itself succeeds. For
    ''' example, an old version of 150 runs the default-group flagging (below 229) but skips the
    ''' hunt-group and input-config conversions (below 102 and 136).
    ''' </summary>
    Private Function FinalizeConvert(ByVal DBPath As String,
                                     ByVal DBPasswd As String,
                                     ByVal OldDBVersion As Integer,
                                     ByVal OldToolVers As String,
                                     ByRef ErrorMsg As String) As Boolean

        Dim sTrans As String = ""
        Dim bOk As Boolean
        Try
            FinalizeConvert = False
            bOk = True
            ErrorMsg = ""

            ' This connection is separate from m_HostOld and m_HostNew, so finalization does not
            ' depend on a prior TransferSettings call.
            Using DB As New BaseAccess(DBPath, DBPasswd, DEVINFO, AllowSecurity)
                DB.JournalMode = DataSupport.MiscSupport.JournalModes.Memory

                If Not DB.Connect Then
                    bOk = False
                    ErrorMsg = "Unable to initialize connection for finalization"

                Else
                    Try
                        ' sTrans receives the transaction name, which the inner Catch passes back
                        ' to roll back this same transaction.
                        If Not DB.Transaction_Begin(sTrans) Then
                            bOk = False
                            ErrorMsg = "Failed to start transaction for finalization"
                        Else
                            ' The old tool version is written first; if this fails, no later
                            ' upgrade step runs.
                            If Not DB.DBVersion_WriteToolVersion(OldToolVers) Then
                                bOk = False
                                ErrorMsg = "Unable to finalize version information"

                            ElseIf Not DB.DevConds_Synchronize() Then
                                bOk = False
                                ErrorMsg = "Unable to finalize device feature settings"

                            Else
                                'If db existed before UR-33, and subnets have old info for start and end address,
                                'Populate the new ip range fields with numbers but don't delete the unmatched macs.
                                'This is so right after conversion, the matched ones can be visually verified before 
                                'deleting the unused ones.		
                                If bOk AndAlso OldDBVersion < VERS_SUBNET_REDESIGN Then
                                    ' A False result here stops all later steps and rolls back the
                                    ' whole finalization.
                                    If Not DB.IPPool_ConvertToRanges() Then
                                        bOk = False
                                    End If
                                End If

                                'add new secured feature bits
                                If bOk AndAlso OldDBVersion < 210 Then
                                    ' Runs for any database older than version 210, for example
                                    ' 205.
                                    If Not DB.Features_ConvertLegacySecurity Then
                                        bOk = False
                                    End If
                                End If

                                ' The steps from here to the default-group check run
                                ' unconditionally on every finalization, in this order.
                                If bOk AndAlso Not DB.SIPChannels_Clean Then
                                    bOk = False
                                End If

                                If bOk AndAlso Not DB.CodeList_DeleteExcluded Then
                                    bOk = False 'delete any unsupported device codes
                                End If

                                If bOk AndAlso Not DB.StaticCache_DeleteExcluded Then
                                    bOk = False 'delete any unsupported property cached values
                                End If

                                If bOk AndAlso Not DB.CodeList_SetParentTypes Then
                                    bOk = False 'assign this column
                                End If

                                If bOk AndAlso Not DB.StaticCache_SetParentTypes Then
                                    bOk = False 'assign this column
                                End If

                                If bOk AndAlso Not DB.Boxes_DeleteVirtualRelays(True) Then
                                    bOk = False
                                End If

                                If bOk AndAlso Not DB.Inputs_SynchFunctions("") Then
                                    bOk = False 'put functions inline with the devices
                                End If

                                'set to default state, only versions 1.11 - 1.83 purpose was marked and not implemented
                                If bOk AndAlso OldDBVersion >= VERS_RELAY_CTL And OldDBVersion < 84 Then
                                    ' Example: an old version of 83 gets the relay control reset,
                                    ' while 84 or later skips it.
                                    If Not DB.Relays_PerformRelayCtlReset Then
                                        bOk = False
                                    End If
                                End If

                                If bOk AndAlso OldDBVersion < 102 Then
                                    ' Example: version 101 is converted, while 102 and later are
                                    ' not.
                                    If Not DB.Inputs_ConvertToHunt Then 'initialize hunt groups for binary inputs
                                        bOk = False
                                    End If
                                End If

                                If bOk AndAlso OldDBVersion < 136 Then
                                    ' Runs for versions below 136, for example 120.
                                    If Not DB.Properties_InitInputConfig Then
                                        bOk = False
                                    End If
                                End If

                                If bOk AndAlso OldDBVersion < VERS_HAS_DEFAULT_GROUP Then
                                    ' Uses the 229 constant declared at the top: a database at 228
                                    ' is flagged, one at 229 is not.
                                    If Not DB.Boxes_FlagAllForDefaultGroup Then
                                        bOk = False
                                    End If
                                End If
                            End If

                            ' Any single failed step rolls back all earlier steps, including the
                            ' tool version write.
                            If bOk Then
                                FinalizeConvert = DB.Transaction_Commit
                            Else
                                DB.Transaction_Rollback()
                            End If
                        End If

                    Catch ex As Exception
                        bOk = False
                        DB.Transaction_Rollback(sTrans)
                        Trace.WriteLine(ex.ToString)
                    End Try

                End If
            End Using

        Catch ex As Exception
            bOk = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Copies a whole table with no row filtering by passing CheckDropMacs as False.
    ''' </summary>
    Private Function ImportTableData(ByVal TableName As String) As Boolean

        Try
            ' Exceptions raised inside the overload are already caught there; this Catch only
            ' covers the call itself.
            ImportTableData = ImportTableData(TableName, False, Nothing)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the destination table's contents with the source rows inside one transaction on
    ''' m_HostNew. When CheckDropMacs is True, DoDropRow decides for each row whether it is skipped.
    ''' Columns are matched by name from the source table, so each source column must exist in the
    ''' destination schema; otherwise the DataRow indexer throws and the transaction is rolled back.
    ''' If the source has no rows, the DELETE is still committed and the destination table ends up
    ''' empty.
    ''' </summary>
    Private Function ImportTableData(ByVal TableName As String,
                                       ByVal CheckDropMacs As Boolean,
                                       ByVal DropMacs As HashSet(Of String)) As Boolean

        Dim sTrans As String = ""
        Try
            Dim bOk As Boolean = True

            If Not m_HostNew.Transaction_Begin(sTrans) Then
                bOk = False

            Else
                'clear the table in dst file
                Dim sSql As String = "DELETE FROM " & TableName
                ' The delete runs before reading the source so that copied rows never mix with
                ' rows already in the destination.
                m_HostNew.PerformCommand(sSql)

                'copy data from src file
                sSql = "SELECT * FROM " & TableName
                ' The same SELECT text is later given to the destination adapter, so both sides
                ' describe the same table by name.
                Using dtSrc As DataTable = m_HostOld.FillDataTable(TableName, sSql, True)
                    If dtSrc.Rows.Count > 0 Then
                        Using dtDst As New DataTable(TableName)
                            Using daDst As Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(sSql)
                                ' Loading only the schema gives dtDst the destination's column
                                ' types and keys without pulling in any rows.
                                daDst.FillSchema(dtDst, SchemaType.Source)

                                Dim bDrop As Boolean
                                For Each rowSrc As DataRow In dtSrc.Rows
                                    bDrop = False
                                    If CheckDropMacs Then
                                        bDrop = DoDropRow(rowSrc, DropMacs)
                                    End If

                                    If Not bDrop Then
                                        Dim rowDst As DataRow = dtDst.NewRow()
                                        Dim sCol As String
                                        ' The loop runs over source columns; a destination-only
                                        ' column keeps its default value in the new row.
                                        For Each oCol As DataColumn In dtSrc.Columns
                                            sCol = oCol.ColumnName
                                            rowDst(sCol) = rowSrc(sCol)
                                        Next
                                        dtDst.Rows.Add(rowDst)
                                    End If
                                Next

                                If dtDst.Rows.Count > 0 Then
                                    ' The command builder derives the INSERT from the schema
                                    ' loaded above; it is built only when at least one row
                                    ' survived the drop filter.
                                    Using dcbo As Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(daDst)
                                        daDst.InsertCommand = dcbo.GetInsertCommand()
                                        m_HostNew.PerformUpdate(daDst, dtDst)
                                    End Using
                                End If
                            End Using    'DbdataAdapter
                        End Using    'DataTable
                    End If
                End Using    'DataTable

                ' When only the DELETE ran, because the source was empty or every row was dropped,
                ' this still commits the cleared table.
                If bOk Then
                    bOk = m_HostNew.Transaction_Commit()
                Else
                    m_HostNew.Transaction_Rollback()
                End If
            End If

            Return bOk

        Catch ex As Exception
            ' The transaction name returned by Transaction_Begin targets the rollback; if Begin
            ' itself threw, sTrans is still empty.
            m_HostNew.Transaction_Rollback(sTrans)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies only MacNum, RingbackTimeout and CodecType into ADMINPROPS, filtering every row
    ''' through DoDropRow. Unlike ImportTableData, it does not clear the destination first. The
    ''' transaction is opened only when the source has rows, so an empty source leaves the
    ''' destination untouched and returns True.
    ''' </summary>
    Private Function ImportAdminProps(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean

        Dim sTrans As String = ""
        Try
            Dim bOk As Boolean = True

            Dim sSql As String = "SELECT * FROM ADMINPROPS ORDER BY MacNum"
            ' The rows are read in MacNum order, so they are inserted in that order.
            Using dtSrc As DataTable = m_HostOld.FillDataTable("ADMINPROPS", sSql, True)
                If dtSrc.Rows.Count > 0 Then

                    ' The transaction begins only after the source rows are loaded, so a source
                    ' read failure never opens a transaction on the destination.
                    If Not m_HostNew.Transaction_Begin(sTrans) Then
                        bOk = False

                    Else
                        Using dtDst As New DataTable("ADMINPROPS")
                            Using daDst As Data.Common.DbDataAdapter = m_HostNew.GetDbDataAdapter(sSql)
                                daDst.FillSchema(dtDst, SchemaType.Source)

                                For Each rowSrc As DataRow In dtSrc.Rows
                                    ' Filtering is always applied here, whatever DropMacs
                                    ' contains.
                                    If Not DoDropRow(rowSrc, DropMacs) Then
                                        Dim rowDst As DataRow = dtDst.NewRow()
                                        rowDst("MacNum") = rowSrc("MacNum")
                                        rowDst("RingbackTimeout") = rowSrc("RingbackTimeout")
                                        ' CodecType exists in the source only from version 123. A
                                        ' version 122 source gets CODEC_UNDEF, while 123 copies
                                        ' the stored value.
                                        If OldDBVersion >= 123 Then
                                            rowDst("CodecType") = rowSrc("CodecType")
                                        Else
                                            rowDst("CodecType") = Codecs.CODEC_UNDEF
                                        End If

                                        dtDst.Rows.Add(rowDst)
                                    End If
                                Next

                                ' If every row was dropped, nothing is inserted, but the empty
                                ' transaction is still committed below.
                                If dtDst.Rows.Count > 0 Then
                                    Using dcbo As Data.Common.DbCommandBuilder = m_HostNew.GetDbCommandBuilder(daDst)
                                        daDst.InsertCommand = dcbo.GetInsertCommand()
                                        m_HostNew.PerformUpdate(daDst, dtDst)
                                    End Using
                                End If
                            End Using    'DbdataAdapter
                        End Using    'DataTable

                        If bOk Then
                            bOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using    'DataTable

            Return bOk

        Catch ex As Exception
            m_HostNew.Transaction_Rollback(sTrans)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
