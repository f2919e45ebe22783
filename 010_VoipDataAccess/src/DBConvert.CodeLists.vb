' Copies code list, feature, flasher, group DTMF and group rows from the older database behind
' m_HostOld into the newer one behind m_HostNew, with one function and one transaction per table.
' Each function reads the whole old table into memory, builds an empty DataTable shaped by the new
' database's schema, copies the surviving rows column by column, and sends them as one batch of
' inserts before committing. The old schema version decides which columns are read and which get
' fixed defaults, using the version constants below. Rows are dropped through DoDropRow and the
' DropMacs set. Any exception rolls back the open transaction, is written to Trace, and makes the
' function return False, while an empty source table returns True without starting a transaction.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDeviceInfo

Partial Public Class DBConvert
    Implements IDisposable, IProgressEvent

    ''' <summary>
    ''' Sources at or above this version carry a ScopeID column in GROUPS, and ImportGroupsNEW reads
    ''' it; older sources are given ScopeID 0.
    ''' </summary>
    Private Const VERS_SCOPE_VALUES As Integer = 58
    ''' <summary>
    ''' From this version on, ImportCodeList copies each CODELIST row's own MacNum and also filters
    ''' rows through DoDropRow; below it MacNum is not read from the source.
    ''' </summary>
    Private Const VERS_CODE_LIST_MERGE As Integer = 65
    ''' <summary>
    ''' From this version on, ImportFlashers copies UseGroups from the source; rows from older
    ''' sources get False.
    ''' </summary>
    Private Const VERS_FLASH_GROUPS As Integer = 125
    ''' <summary>
    ''' From this version on, ImportFlashers copies FlashOnCalls from the source; rows from older
    ''' sources get False.
    ''' </summary>
    Private Const VERS_FLASH_ON_CALLS As Integer = 236

    ''' <summary>
    ''' From this version on, ImportGroupDTMF copies AutoSIP from the source; rows from older
    ''' sources get an empty string.
    ''' </summary>
    Private Const VERS_GROUP_DTMF_AUTO_SIP As Integer = 239

#Region "Table Import Functions"
    'CODELIST
    Private Function ImportCodeList(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
        ' Returns True when the table is empty or the commit succeeds, and False when the
        ' transaction cannot start, the commit fails or any step throws. Filtering applies only
        ' when DropMacs holds at least one entry; with Nothing or an empty set, every source row
        ' is copied.
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        ' Initialized so the Catch can always pass it to the rollback, even when the exception
        ' comes before Transaction_Begin.
        Dim TransactID As String = ""

        Dim dropMac As Boolean
        Dim macNum As String

        Dim SourRow As DataRow
        Dim DestRow As DataRow

        Try
            CommitOk = True
            'Get all entries in the SourceQuery
            SourceQuery = "SELECT * FROM CODELIST"
            ' The whole old table is loaded at once and stays in memory until the copy finishes.
            Using SourceTable As DataTable = m_HostOld.FillDataTable("CODELIST", SourceQuery, True)
                If SourceTable.Rows.Count > 0 Then
                    'begin a transaction
                    If Not m_HostNew.Transaction_Begin(TransactID) Then
                        ' When no transaction can be opened, nothing is written and the function
                        ' reports False.
                        CommitOk = False
                    Else
                        'Get a dataadapter for the transaction
                        Using DestTable As New DataTable("CODELIST")
                            ' The adapter is built on the new database with the same SELECT, so
                            ' FillSchema gives DestTable the new table's columns and types rather
                            ' than the old ones, and the command builder later derives its INSERT
                            ' from this SELECT.
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                ' Only the schema is loaded, with no rows, so every row DestTable
                                ' holds afterwards is an insert. If the schema carries a primary
                                ' key, a duplicate key throws on Rows.Add and the Catch rolls back
                                ' the whole table.
                                adp.FillSchema(DestTable, SchemaType.Source)
                                For Each SourRow In SourceTable.Rows
                                    'Determine whether to copy this record
                                    dropMac = False
                                    'first try filter by version
                                    If DropMacs IsNot Nothing AndAlso DropMacs.Count > 0 Then
                                        If Not dropMac Then
                                            ' DoDropRow is consulted only for sources at version
                                            ' 65 or later. Example: with a version 60 source,
                                            ' DropMacs {X} and a row whose ItemMac is X, DoDropRow
                                            ' is skipped and the ItemMac test below drops the row.
                                            If OldDBVersion >= VERS_CODE_LIST_MERGE Then
                                                If DoDropRow(SourRow, DropMacs) Then
                                                    dropMac = True
                                                End If
                                            End If
                                        End If
                                        'then filters other than version
                                        If Not dropMac Then
                                            ' CType throws InvalidCastException on a DBNull
                                            ' ItemMac, which aborts and rolls back the whole
                                            ' table, not just this row.
                                            macNum = CType(SourRow("ItemMac"), String)
                                            If DropMacs.Contains(macNum) Then
                                                dropMac = True
                                            End If
                                        End If
                                    End If
                                    If Not dropMac Then
                                        DestRow = DestTable.NewRow
                                        'copy the values from SourRow to DestRow
                                        If OldDBVersion >= VERS_CODE_LIST_MERGE Then
                                            DestRow("MacNum") = SourRow("MacNum")
                                        Else
                                            ' Sources below VERS_CODE_LIST_MERGE are not read for
                                            ' MacNum, so every row copied from them gets this
                                            ' fixed MAC string instead.
                                            DestRow("MacNum") = "00-00-00-00-00-00"
                                        End If
                                        ' The remaining columns are copied as they are, so their
                                        ' values must fit the column types FillSchema gave
                                        ' DestTable; otherwise the assignment throws into the
                                        ' Catch.
                                        DestRow("ItemMac") = SourRow("ItemMac")
                                        DestRow("ItemIndex") = SourRow("ItemIndex")
                                        DestRow("ItemType") = SourRow("ItemType")
                                        DestRow("DevType") = SourRow("DevType")
                                        DestRow("DialCode") = SourRow("DialCode")
                                        DestRow("Description") = SourRow("Description")

                                        'add the new row
                                        DestTable.Rows.Add(DestRow)
                                    End If
                                Next
                                ' When every row was dropped, no INSERT is built, but the
                                ' transaction is still committed.
                                If DestTable.Rows.Count > 0 Then
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        ' GetInsertCommand derives the INSERT from the adapter's
                                        ' SELECT. Only inserts are needed because every row in
                                        ' DestTable is in the Added state.
                                        adp.InsertCommand = builder.GetInsertCommand
                                        ' The rows are handed to PerformUpdate before
                                        ' Transaction_Commit, so the commit result decides what
                                        ' the function returns.
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using
                        If CommitOk Then
                            ' The commit result becomes the return value, so a failed commit
                            ' reports False even though the rows were already sent.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            ' Also reached with True when the source table is empty, since no transaction is begun
            ' in that case.
            Return CommitOk
        Catch ex As Exception
            ' The rollback uses the ID from Transaction_Begin. The exception text goes only to
            ' Trace, so the caller sees nothing but False.
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'CODELISTENTRY
    Private Function ImportCodeListEntry(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
        ' Moves the old CODELISTENTRY rows into the new CODELIST table. The source query reads
        ' CODELISTENTRY, but the adapter, schema and insert all target CODELIST, so these rows
        ' land beside those from ImportCodeList. MacNum is always copied from the source, and
        ' filtering runs only when DropMacs is non-empty.
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        Dim TransactID As String = ""

        Dim dropMac As Boolean
        Dim macNum As String

        Dim SourRow As DataRow
        Dim DestRow As DataRow
        ' Set as soon as any row is added, and used together with the row count to guard the
        ' insert.
        Dim rowCopied As Boolean

        Try
            CommitOk = True
            'Get all entries in the SourceQuery
            SourceQuery = "SELECT * FROM CODELISTENTRY"
            ' The old table is read under its own name; only the destination side switches to
            ' CODELIST below.
            Using SourceTable As DataTable = m_HostOld.FillDataTable("CODELISTENTRY", SourceQuery, True)

                If SourceTable.Rows.Count > 0 Then
                    '   begin a transaction
                    If Not (m_HostNew.Transaction_Begin(TransactID)) Then
                        CommitOk = False
                    Else
                        '       Get a new dataadapter and insert a row which uses the same schema
                        SourceQuery = "SELECT * FROM CODELIST"
                        Using DestTable As New DataTable("CODELIST")
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                ' Because the query was replaced, this loads the CODELIST schema,
                                ' so the columns written below must exist in CODELIST.
                                adp.FillSchema(DestTable, SchemaType.Source)
                                'Iterate through source table
                                For Each SourRow In SourceTable.Rows
                                    '       Determine whether to copy this record
                                    dropMac = False
                                    If DropMacs IsNot Nothing AndAlso DropMacs.Count > 0 Then
                                        ' Unlike ImportCodeList, DoDropRow runs whatever the
                                        ' OldDBVersion, and the ItemMac test is reached only when
                                        ' DoDropRow keeps the row. Example: with DropMacs {X},
                                        ' DoDropRow returning False and ItemMac X, the ItemMac
                                        ' test drops the row.
                                        If DoDropRow(SourRow, DropMacs) Then
                                            dropMac = True
                                        Else
                                            ' A DBNull ItemMac makes CType throw, rolling back
                                            ' every entry, not just this one.
                                            macNum = CType(SourRow("ItemMac"), String)
                                            If DropMacs.Contains(macNum) Then
                                                dropMac = True
                                            End If
                                        End If
                                    End If
                                    If Not dropMac Then
                                        DestRow = DestTable.NewRow
                                        '           Copy the old values to the new row
                                        DestRow("MacNum") = SourRow("MacNum")
                                        ' Every column, MacNum included, is copied straight from
                                        ' the source row, with no version-based default.
                                        DestRow("ItemMac") = SourRow("ItemMac")
                                        DestRow("ItemIndex") = SourRow("ItemIndex")
                                        DestRow("ItemType") = SourRow("ItemType")
                                        DestRow("DevType") = SourRow("DevType")
                                        DestRow("DialCode") = SourRow("DialCode")
                                        DestRow("Description") = SourRow("Description")

                                        DestTable.Rows.Add(DestRow)
                                        rowCopied = True
                                    End If
                                Next

                                'Push the added rows to the database
                                If DestTable.Rows.Count > 0 And rowCopied Then
                                    ' Runs only when at least one row was copied. The And
                                    ' evaluates both sides, which does no harm here since both are
                                    ' plain tests.
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        adp.InsertCommand = builder.GetInsertCommand
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using
                        '       Call commit transaction
                        '       Call rollback on failure
                        If (CommitOk) Then
                            ' As in the other imports, the commit result is what the caller
                            ' receives.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                    End If
                End If
            End Using
            Return CommitOk
        Catch ex As Exception
            ' The rollback uses the same transaction ID that Transaction_Begin was given.
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'FEATURES
    Private Function ImportFeatures(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
        ' Copies FEATURES rows ordered by MacNum and then FeatType, filling FeatString only for
        ' sources at version 133 or later. Unlike the code list imports, every row goes through
        ' DoDropRow with DropMacs passed as it is, with no Nothing or empty check here, so
        ' handling of those cases is left to DoDropRow.
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        Dim TransactID As String = ""

        Dim SourRow As DataRow
        Dim DestRow As DataRow

        Try
            CommitOk = True
            'Get all entries in the SourceQuery
            SourceQuery = "SELECT * FROM FEATURES ORDER BY MacNum, FeatType"
            ' The ORDER BY fixes the order in which rows are added to DestTable, and so the order
            ' in which the inserts are sent.
            Using SourceTable As DataTable = m_HostOld.FillDataTable("FEATURES", SourceQuery, True)

                If SourceTable.Rows.Count > 0 Then
                    '   begin a transaction
                    If Not m_HostNew.Transaction_Begin(TransactID) Then
                        CommitOk = False
                    Else
                        'Get a new dataadapter and insert a row which uses the same schema
                        Using DestTable As New DataTable("FEATURES")
                            ' The ORDER BY in the shared query does not affect FillSchema; only
                            ' the column layout is taken.
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                adp.FillSchema(DestTable, SchemaType.Source)
                                'Iterate through source table
                                For Each SourRow In SourceTable.Rows
                                    '       Determine whether to copy this record
                                    If Not DoDropRow(SourRow, DropMacs) Then
                                        DestRow = DestTable.NewRow
                                        'Copy the old values to the new data row
                                        DestRow("MacNum") = SourRow("MacNum")
                                        DestRow("FeatType") = SourRow("FeatType")
                                        DestRow("FeatState") = SourRow("FeatState")
                                        DestRow("FeatData") = SourRow("FeatData")
                                        ' Sources below 133 have no FeatString column to read, so
                                        ' their rows get String.Empty. Example: a version 120
                                        ' source writes String.Empty, and a version 133 source
                                        ' copies the stored text.
                                        If OldDBVersion >= 133 Then
                                            DestRow("FeatString") = SourRow("FeatString")
                                        Else
                                            DestRow("FeatString") = String.Empty
                                        End If

                                        DestTable.Rows.Add(DestRow)
                                    End If
                                Next

                                'Push the added rows to the database
                                If DestTable.Rows.Count > 0 Then
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        adp.InsertCommand = builder.GetInsertCommand
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using
                        '       Call commit transaction
                        If CommitOk Then
                            ' An empty source table skips this block entirely and returns True.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                        '       Call rollback on failure
                    End If
                End If
            End Using
            Return CommitOk
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'Flashers
    'Add new column
    'Add FlashOnCalls column to VERS_FLASH_ON_CALLS tables
    Private Function ImportFlashers(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
        ' Copies FLASHERS rows in MacNum order and fills UseGroups and FlashOnCalls with False
        ' when the source predates them. Example: a version 200 source copies UseGroups, since 200
        ' is at least 125, but writes False for FlashOnCalls, since 200 is below 236.
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        Dim TransactID As String = ""

        Dim SourRow As DataRow
        Dim DestRow As DataRow

        Try
            CommitOk = True
            'Get all entries in the SourceQuery
            SourceQuery = "SELECT * FROM FLASHERS ORDER BY MacNum"
            Using SourceTable As DataTable = m_HostOld.FillDataTable("FLASHERS", SourceQuery, True)

                If SourceTable.Rows.Count > 0 Then
                    '   begin a transaction
                    If Not (m_HostNew.Transaction_Begin(TransactID)) Then
                        CommitOk = False
                    Else
                        'Get a new dataadapter and insert a row which uses the same schema
                        Using DestTable As New DataTable("FLASHERS")
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                adp.FillSchema(DestTable, SchemaType.Source)
                                'Iterate through source table
                                For Each SourRow In SourceTable.Rows
                                    '       Determine whether to copy this record
                                    If Not DoDropRow(SourRow, DropMacs) Then
                                        DestRow = DestTable.NewRow
                                        '           Copy the old values to the new row
                                        DestRow("MacNum") = SourRow("MacNum")
                                        DestRow("FlashNum") = SourRow("FlashNum")
                                        DestRow("TextPage") = SourRow("TextPage")
                                        DestRow("AudioPage") = SourRow("AudioPage")
                                        DestRow("TextPriority") = SourRow("TextPriority")
                                        DestRow("AudioPriority") = SourRow("AudioPriority")
                                        ' The two flags are tested separately, so a source between
                                        ' the two versions gets one flag copied and the other
                                        ' defaulted.
                                        If OldDBVersion >= VERS_FLASH_GROUPS Then
                                            DestRow("UseGroups") = SourRow("UseGroups")
                                        Else
                                            DestRow("UseGroups") = False
                                        End If
                                        If OldDBVersion >= VERS_FLASH_ON_CALLS Then
                                            DestRow("FlashOnCalls") = SourRow("FlashOnCalls")
                                        Else
                                            DestRow("FlashOnCalls") = False
                                        End If
                                        DestTable.Rows.Add(DestRow)
                                    End If
                                Next

                                'Push the added rows to the database
                                If DestTable.Rows.Count > 0 Then
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        adp.InsertCommand = builder.GetInsertCommand
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        '       Call commit transaction
                        If CommitOk Then
                            ' The commit result becomes the function's result.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                        '       Call rollback on failure
                    End If
                End If
            End Using
            Return CommitOk
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies GROUPDTMF rows ordered by MacNum, Channel and GroupID. AutoSIP is read only from
    ''' sources at version 239 or later and is set to an empty string otherwise. Filtering relies on
    ''' DoDropRow alone.
    ''' </summary>
    Private Function ImportGroupDTMF(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        Dim TransactID As String = ""

        Dim SourRow As DataRow
        Dim DestRow As DataRow

        Try
            CommitOk = True
            'Get all entries in the SourceQuery
            SourceQuery = "SELECT * FROM GROUPDTMF ORDER BY MacNum, Channel, GroupID"
            Using SourceTable As DataTable = m_HostOld.FillDataTable("GROUPDTMF", SourceQuery, True)

                If SourceTable.Rows.Count > 0 Then
                    '   begin a transaction
                    If Not m_HostNew.Transaction_Begin(TransactID) Then
                        CommitOk = False
                    Else
                        'Get a new dataadapter And insert a row which uses the same schema
                        Using DestTable As New DataTable("GROUPDTMF")
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                adp.FillSchema(DestTable, SchemaType.Source)
                                'Iterate through source table
                                For Each SourRow In SourceTable.Rows
                                    '       Determine whether to copy this record
                                    If Not DoDropRow(SourRow, DropMacs) Then
                                        DestRow = DestTable.NewRow
                                        '           Copy the old values to the new row
                                        DestRow("MacNum") = SourRow("MacNum")
                                        DestRow("Channel") = SourRow("Channel")
                                        DestRow("GroupID") = SourRow("GroupID")
                                        DestRow("AutoDTMF") = SourRow("AutoDTMF")
                                        If OldDBVersion >= VERS_GROUP_DTMF_AUTO_SIP Then
                                            DestRow("AutoSIP") = SourRow("AutoSIP")
                                        Else
                                            ' A string value, not DBNull, is written for older
                                            ' sources, so the new column always receives a value.
                                            DestRow("AutoSIP") = ""
                                        End If
                                        DestTable.Rows.Add(DestRow)
                                    End If
                                Next

                                'Push the added rows to the database
                                If DestTable.Rows.Count > 0 Then
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        adp.InsertCommand = builder.GetInsertCommand
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        '       Call commit transaction
                        If CommitOk Then
                            ' As elsewhere, the commit outcome is what the caller sees.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                        '       Call rollback on failure
                    End If
                End If
            End Using
            Return CommitOk
        Catch ex As Exception
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'GROUPSNEW
    Private Function ImportGroupsNEW(OldDBVersion As Integer, DropMacs As HashSet(Of String), ScopedOnly As Boolean) As Boolean
        ' Copies GROUPS rows, or only the scoped ones. With ScopedOnly False, every row that
        ' DoDropRow keeps is copied; with ScopedOnly True, a row must also have MacNum equal to
        ' the fixed MAC string and a ScopeID above zero. ScopeID is read from sources at version
        ' 58 or later and taken as 0 for older ones, and the derived value, not the source column,
        ' is written.
        Dim CommitOk As Boolean = True
        Dim SourceQuery As String
        Dim TransactID As String = ""

        Dim macNum As String
        Dim ScopeID As Integer
        Dim includeRow As Boolean

        Dim SourRow As DataRow
        Dim DestRow As DataRow

        Try
            CommitOk = True
            SourceQuery = "SELECT * FROM GROUPS ORDER BY MacNum, GroupID"
            'Get all entries in the SourceQuery
            Using SourceTable As DataTable = m_HostOld.FillDataTable("GROUPS", SourceQuery, True)

                If SourceTable.Rows.Count > 0 Then
                    '   begin a transaction
                    If Not (m_HostNew.Transaction_Begin(TransactID)) Then
                        CommitOk = False
                    Else
                        'Get a new dataadapter And insert a row which uses the same schema
                        Using DestTable As New DataTable("GROUPS")
                            Using adp As DbDataAdapter = m_HostNew.GetDbDataAdapter(SourceQuery)
                                adp.FillSchema(DestTable, SchemaType.Source)
                                'Iterate through source table
                                For Each SourRow In SourceTable.Rows
                                    '       Determine whether to copy this record
                                    If Not DoDropRow(SourRow, DropMacs) Then
                                        includeRow = False
                                        ' CType throws on a DBNull MacNum, aborting the whole
                                        ' table.
                                        macNum = CType(SourRow("MacNum"), String)
                                        If OldDBVersion >= VERS_SCOPE_VALUES Then
                                            ' CInt also throws on a DBNull ScopeID, which sends
                                            ' the whole import to the Catch.
                                            ScopeID = CInt(SourRow("ScopeID"))
                                        Else
                                            ScopeID = 0
                                        End If
                                        ' Example: with ScopedOnly True and a version 50 source,
                                        ' ScopeID is always 0, so no row passes and nothing is
                                        ' inserted. The empty transaction is still committed, and
                                        ' True is returned if that commit succeeds.
                                        If ScopedOnly Then
                                            ' Example: a row with the fixed MAC and ScopeID 3 is
                                            ' included. The same MAC with ScopeID 0 is skipped,
                                            ' and so is another MAC with ScopeID 3.
                                            If macNum = "00-00-00-00-00-00" And ScopeID > 0 Then
                                                includeRow = True
                                            End If
                                        Else
                                            includeRow = True
                                        End If
                                        If includeRow Then
                                            DestRow = DestTable.NewRow
                                            'Copy the old values to the new data row
                                            DestRow("MacNum") = macNum
                                            DestRow("GroupID") = SourRow("GroupID")
                                            DestRow("Priority") = SourRow("Priority")
                                            DestRow("GroupName") = SourRow("GroupName")
                                            DestRow("MulticastAddr") = SourRow("MulticastAddr")
                                            DestRow("MulticastPort") = SourRow("MulticastPort")
                                            ' Writes the derived ScopeID, so sources older than 58
                                            ' get 0 in the new column.
                                            DestRow("ScopeID") = ScopeID
                                            'add the new row
                                            DestTable.Rows.Add(DestRow)
                                        End If
                                    End If
                                Next

                                'Push the added rows to the database
                                If DestTable.Rows.Count > 0 Then
                                    Using builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adp)
                                        adp.InsertCommand = builder.GetInsertCommand
                                        ' The insert runs only when at least one row passed both
                                        ' filters.
                                        m_HostNew.PerformUpdate(adp, DestTable)
                                    End Using
                                End If
                            End Using
                        End Using

                        '       Call commit transaction
                        If CommitOk Then
                            ' The commit still runs when ScopedOnly filtered out every row.
                            CommitOk = m_HostNew.Transaction_Commit()
                        Else
                            m_HostNew.Transaction_Rollback()
                        End If
                        '       Call rollback on failure
                    End If
                End If
            End Using
            Return CommitOk
        Catch ex As Exception
            ' The rollback uses the ID passed to Transaction_Begin; the exception is logged to
            ' Trace and reported only as False.
            m_HostNew.Transaction_Rollback(TransactID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
