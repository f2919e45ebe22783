' Builds a fresh local configuration database by copying a blank default database to a temporary
' file and then copying tables row by row into it through two OLE DB connections: dbConnOld is the
' source and dbConnNew is the target. LoadSnapshot checks a snapshot's tag and version, runs the
' per-table Import methods in a fixed order, finalizes the result and copies it over the system
' database. UpgradeDatabase does the same for a few categories of an existing database. The Import
' methods default columns that older sources lack, and most skip rows whose MAC is in the drop set
' that ImportBoxes builds.
Imports System.Data.OleDb
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Holds the two open connections and the progress counters as instance fields. A load or upgrade
''' must therefore not overlap another call on the same object. Every Import method reads through
''' dbConnOld and writes through dbConnNew, so LoadSnapshot or UpgradeDatabase must open both
''' connections before any import runs. Dispose closes whatever is still open.
''' </summary>
Friend Class clsImportDB
    Implements IDisposable

    '************************************************************************************************
    'Public Types
    '************************************************************************************************
    Public Delegate Function LoadSnapshotDelegate(ByVal SnapshotPath As String, ByVal SystemDBPath As String, _
                                                  ByVal DefaultDBPath As String, ByVal DefaultDBVersion As Int32, _
                                                  ByVal DBPasswd As String, ByVal KeepValues As Boolean, _
                                                  ByVal LoadItems As HashSet(Of SnapLoadItems), _
                                                  ByRef ErrorMsg As String, ByRef SnapToolVers As String, _
                                                  ByRef AnyDropped As Boolean) As Boolean

    ''' <summary>
    ''' Raised synchronously from RaiseLoadProgress with a status message and a percentage from 0 to
    ''' 100. RaiseLoadProgress catches any exception a handler throws, so a failing handler cannot
    ''' abort the load.
    ''' </summary>
    Public Event LoadSnapshotProgress(ByVal sender As Object, ByVal e As ProgressEventArgs)

    '************************************************************************************************
    'Public Constants
    '************************************************************************************************
    Private Const VALID_DB_TAG As String = "VIP102TOOLDB"

    ''' <summary>
    ''' Number of RaiseLoadProgress calls that counts as 100 percent. How many calls a load actually
    ''' makes depends on which categories are selected and on the snapshot version.
    ''' RaiseLoadProgress therefore clamps its counter instead of relying on this number being
    ''' exact.
    ''' </summary>
    Private Const NUM_LOAD_STEPS As Integer = 75   'ESTIMATE
    Private Const NUM_LOAD_LSS As Integer = 16  'ESTIMATE

    '************************************************************************************************
    'Private data members
    '************************************************************************************************
    Private m_LoadStep As Integer = 0
    ''' <summary>
    ''' Percentage last sent with LoadSnapshotProgress. LoadSnapshot resets it and m_LoadStep to
    ''' zero at the start of every call, so a second load on the same object starts its progress bar
    ''' from the beginning.
    ''' </summary>
    Private m_LoadProgress As Integer = 0

    '************************************************************************************************
    'Non-Core Version Numbers
    '************************************************************************************************
    Private Const VERS_ADDR_BOOK As Int32 = 3
    ''' <summary>
    ''' Each VERS_ constant is the lowest source database version at which a table or column is
    ''' read. The Import methods read a gated column from the source only when OldDBVersion is at
    ''' least the constant; otherwise they write a fixed fallback. Constants that share a value gate
    ''' their features at the same version, so they always switch together.
    ''' </summary>
    Private Const VERS_IGNORE_LIST As Int32 = 3
    Private Const VERS_SUBNET_VALS As Int32 = 3
    Private Const VERS_MAX_THREADS As Int32 = 3
    Private Const VERS_FTP_MODE As Int32 = 5
    Private Const VERS_848_INPT_RLY As Int32 = 6
    Private Const VERS_RELAY_GROUPS As Int32 = 6
    Private Const VERS_SIP_CHANNELS As Int32 = 8
    Private Const VERS_RELAYSUPERVISE As Int32 = 8
    Private Const VERS_GROUP_DTMF As Int32 = 8
    Private Const VERS_VOLUME_OFFSETS As Int32 = 8
    Private Const VERS_TIME_ZONES As Int32 = 8
    Private Const VERS_BOX_PROPS As Int32 = 8
    Private Const VERS_CODE_LIST As Int32 = 8
    Private Const VERS_DOMAINNAME As Int32 = 8
    Private Const VERS_PRIVACY_TONE As Int32 = 8
    Private Const VERS_CHANNEL_DESC As Int32 = 8
    Private Const VERS_SETUP_PORT_ADDR As Int32 = 8
    Private Const VERS_DNS_SERVERS As Int32 = 8
    Private Const VERS_TIME_SERVER As Int32 = 8
    Private Const VERS_BEACON As Int32 = 8
    Private Const VERS_GROUP_NAME As Int32 = 8
    Private Const VERS_INPUT_SUPER As Int32 = 8
    Private Const VERS_RESEND_INT As Int32 = 8
    Private Const VERS_RESEND_CHECK As Int32 = 9
    Private Const VERS_SIP_AUTO_DEST As Int32 = 9
    Private Const VERS_SIP_TONES As Int32 = 9
    Private Const VERS_NORTEL As Int32 = 11
    Private Const VERS_BOXLIST As Int32 = 11
    Private Const VERS_GROUPMEMLIST As Int32 = 11
    Private Const VERS_JUSTSCANNED As Int32 = 11
    Private Const VERS_HOSTNAME As Int32 = 11
    Private Const VERS_TALKBACK_PROPS As Int32 = 11
    Private Const VERS_SIP_VOX_SILENCE As Int32 = 11
    Private Const VERS_SIP_REALM As Int32 = 11
    Private Const VERS_SIP_OUTBOUND As Int32 = 11
    Private Const VERS_TOS_BITS As Int32 = 11
    Private Const VERS_SEC_SETUPPORT As Int32 = 11
    Private Const VERS_GROUPS_MCAST As Int32 = 11
    Private Const VERS_DND_OVERRIDE As Int32 = 11
    Private Const VERS_CHNL_PREANNOUNCE As Int32 = 11
    Private Const VERS_SIP_EXTENSIONS As Int32 = 11
    Private Const VERS_WAS_REPLACED As Int32 = 16
    Private Const VERS_SEC_AUTO_DEST As Int32 = 16
    Private Const VERS_FMT_24_HOUR As Int32 = 17
    Private Const VERS_STUN_SERVER As Int32 = 18
    Private Const VERS_REPLACE_REVS As Int32 = 20
    Private Const VERS_GROUPS_REDESIGN As Int32 = 23
    Private Const VERS_SIP_ADDR As Int32 = 24
    Private Const VERS_RINGBACK_TONE As Int32 = 25
    Private Const VERS_INCOMPLETE_MSG As Int32 = 25
    Private Const VERS_FIRM_SUGGEST As Int32 = 28
    Private Const VERS_AUX_INPUT As Int32 = 31
    Private Const VERS_SECURE As Int32 = 32
    Private Const VERS_BOXLIST_IP As Int32 = 34
    Private Const VERS_PLATFORM_REV As Int32 = 36
    Private Const VERS_USE_DEFAULTS As Int32 = 37
    Private Const VERS_DEBUG_PORTS As Int32 = 40
    Private Const VERS_SIP_SEC_AUTO_DEST As Int32 = 44
    Private Const VERS_RELAY_CTL As Int32 = 45
    Private Const VERS_CHANNEL_TIMERS As Int32 = 46
    Private Const VERS_SIP_SERVERS As Int32 = 46
    Private Const VERS_LSS_TABLES As Int32 = 50
    Private Const VERS_BUILD_REVS As Int32 = 51
    Private Const VERS_INPUT_CONFIG As Int32 = 53
    Private Const VERS_SIP_ACTIVE As Int32 = 54
    Private Const VERS_GMCAST_ACTIVE As Int32 = 54
    Private Const VERS_PLATFORM_TAG As Int32 = 55
    Private Const VERS_FAILOVER As Int32 = 57
    Private Const VERS_SCOPE_VALUES As Int32 = 58
    Private Const VERS_ROUTER As Int32 = 60
    Private Const VERS_SERIAL_CARDS As Int32 = 61
    Private Const VERS_SERIAL_FIELDS As Int32 = 62
    Private Const VERS_CODE_LIST_MERGE As Int32 = 65
    Private Const VERS_GROUP_BITMAPS As Int32 = 67
    Private Const VERS_HYBRID_PROPS As Int32 = 69
    Private Const VERS_ONE_WAY_FLAG As Int32 = 70
    Private Const VERS_SIP_EXT_TIMERS As Int32 = 71
    Private Const VERS_FTP_CONNECT_SECS As Int32 = 72
    Private Const VERS_HYBRID_EXTRA As Int32 = 73
    Private Const VERS_RELAY_CLOCK_TYPE As Int32 = 74
    Private Const VERS_HYBRID_INPUTS As Int32 = 74
    Private Const VERS_JOB_INFO As Int32 = 75
    Private Const VERS_SIP_RELAY_TONE As Int32 = 76
    Private Const VERS_DSCP_TRANSLATE As Int32 = 77
    Private Const VERS_GROUP_SELECT As Int32 = 78
    Private Const VERS_SSH_CONNECT_SECS As Int32 = 80
    Private Const VERS_USE_SECURE As Int32 = 81
    Private Const VERS_ADMIN_PROPS As Int32 = 83
    Private Const VERS_HYBRID_INPUTS_EXT As Int32 = 83
    Private Const VERS_FLASHERS As Int32 = 84
    Private Const VERS_RELAY_CTL_RESET As Int32 = 84
    Private Const VERS_LED_CTRL As Int32 = 85
    Private Const VERS_RELAY_FAIL_THRESHOLD As Int32 = 86

    '************************************************************************************************
    'Private Members
    '************************************************************************************************
    Private dbConnOld As OleDb.OleDbConnection
    ''' <summary>
    ''' Target connection to the temporary copy of the default blank database, which every Import
    ''' method inserts into. LoadSnapshot and UpgradeDatabase call CloseConnections from their
    ''' Finally blocks, which returns both connection fields to Nothing after every call unless
    ''' closing itself fails.
    ''' </summary>
    Private dbConnNew As OleDb.OleDbConnection
    ''' <summary>
    ''' Set by the first Dispose call so that any later call does nothing.
    ''' </summary>
    Private m_Disposed As Boolean = False

    '***********************************************************************************
    '* Name: Sub New
    '* Abstract: Creates a new instance of this class
    '***********************************************************************************
    Public Sub New()
        ' Neither connection exists until LoadSnapshot or UpgradeDatabase opens one, so both
        ' fields start as Nothing; CloseConnections relies on that to know what to close.
        Try
            dbConnOld = Nothing
            dbConnNew = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    '***********************************************************************************
    '* Name: Dispose (IDisposable)
    '* Abstract: This method is to be called to clean up resources used by this class
    '***********************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The m_Disposed flag is set before closing, so even if CloseConnections throws, a second
        ' Dispose will not try again. The empty Catch means Dispose never throws to its caller.
        Try
            If (Not (m_Disposed)) Then
                m_Disposed = True
                CloseConnections()
            End If

        Catch ex As Exception
            'IGNORE ERROR

        End Try
    End Sub

    '***********************************************************************************
    '* Name: CloseConnects (Private)
    '* Abstract: This method closes any open database connections
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function CloseConnections() As Boolean
        ' Closes, disposes and clears each connection that is set, so it is safe to call at any
        ' point, including when neither connection was opened. If closing throws it returns False
        ' and a field may stay set. LoadSnapshot and UpgradeDatabase refuse to start in that case
        ' rather than reuse a half-closed connection.
        Try
            If (dbConnOld IsNot Nothing) Then
                dbConnOld.Close()
                dbConnOld.Dispose()
                dbConnOld = Nothing
            End If

            ' The target connection is handled the same way as the source. If closing the source
            ' threw, this block is never reached and dbConnNew stays open until a later call
            ' succeeds.
            If (dbConnNew IsNot Nothing) Then
                dbConnNew.Close()
                dbConnNew.Dispose()
                dbConnNew = Nothing
            End If

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: DoDropRow (Private)
    '* Abstract: This method is used to determine if a row of data should be manually
    '*           dropped from the data being imported.  This is used for LSS.
    '* Inputs: dbRow : The row of data
    '*         DropMacs : Set of MAC addresses that are being dropped
    '* Return: True to drop the row, False to import the row
    '***********************************************************************************
    Private Function DoDropRow(ByVal dbRow As DataRow, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Returns True only when DropMacs has entries and the row's MacNum text is one of them. A
        ' null or empty set keeps every row. A missing MacNum column, or a DBNull that CStr cannot
        ' convert, throws and is caught here, so such a row is kept. Example: with DropMacs
        ' holding "A", a row with MacNum "A" gives True and one with "B" gives False.
        Try
            Dim sMac As String
            Dim Result As Boolean = False

            If ((DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0)) Then
                ' MacNum is read by column name, so callers must only pass rows from tables that
                ' have a MacNum column; ImportTableData guards this with its CheckDropMacs flag.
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

    '***********************************************************************************
    '* Name: FixString (Private)
    '* Abstract: This method takes a string and formats it for use in a database
    '*           command.  This is done by doubling any occurance of a single quote
    '*           which prevents the database engine from treating it as the end-of-
    '*           string delimiter
    '* Inputs: strInput : The string to be formatted
    '* Return: If successful, the formatted string
    '***********************************************************************************
    Private Function FixString(ByVal strInput As String) As String
        Try
            Dim Result As String

            Result = strInput
            Result = Replace(Result, "'", "''")

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return strInput

        End Try
    End Function

    '***********************************************************************************
    '* Name: RaiseLoadProgress (Private)
    '* Abstract: This method manages the counter that determines the progress of the load
    '*           process, and raised progress events
    '* Inputs: msgStr : The message to be displayed for the current progress point
    '***********************************************************************************
    Private Sub RaiseLoadProgress(ByVal msgStr As String)
        ' Advances m_LoadStep by one, never past the step total, and turns it into a whole
        ' percentage with integer division. The event is raised from the Finally block, so a
        ' message goes out even if the arithmetic threw; it then carries the previously stored
        ' percentage.
        Try
            Dim NumSteps As Integer

            NumSteps = CType(IIf(False, NUM_LOAD_STEPS + NUM_LOAD_LSS, NUM_LOAD_STEPS), Integer)

            ' The counter stops at NumSteps once more calls are made than were estimated. The
            ' second test brings it back to the cap if it was already above it.
            If (m_LoadStep < NumSteps) Then
                m_LoadStep += 1
            End If
            If (m_LoadStep > NumSteps) Then
                m_LoadStep = NumSteps
            End If

            ' Integer division truncates. With 75 steps, the third call gives 3 * 100 \ 75 = 4
            ' percent, the 38th gives 50, and the 75th and every later call give 100.
            m_LoadProgress = (m_LoadStep * 100) \ NumSteps
            If (m_LoadProgress > 100) Then m_LoadProgress = 100

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Try
                ' A handler's exception is swallowed here so that UI code subscribed to the event
                ' cannot interrupt a load half way through writing the working file.
                RaiseEvent LoadSnapshotProgress(Me, _
                                                New ProgressEventArgs(msgStr, m_LoadProgress))
            Catch ex As Exception
                'IGNORE ERROR
            End Try

        End Try
    End Sub

    '***********************************************************************************
    '* Name: LoadSnapshot
    '* Abstract: This method loads a snapshot file (*.vsn) into the local data base, 
    '*           overwriting all current data.  The version information is cleared so
    '           that it can be determined if the data is "ready"
    '* Inputs: SnapshotPath : The full path of the snapshot file
    '*         SystemDBPath : The full path of the data base
    '*         DefaultDBPath : The full path of the default blank database
    '*         DefaultDBVersion : The version number of the default database
    '*         KeepValues = Preserve Subnets and IGNORELIST
    '*         LoadItems : Flags for categories of data to load
    '* Outputs: ErrorMsg : The load error message
    '*          SnapToolVers : String containing version info of the tool that created
    '*                         the snapshot
    '*          AnyDropped : Flag indicating if any items were dropped during the load
    '* Return: True if successful, False if failed
    '***********************************************************************************
    Public Function LoadSnapshot(ByVal SnapshotPath As String, _
                                 ByVal SystemDBPath As String, _
                                 ByVal DefaultDBPath As String, _
                                 ByVal DefaultDBVersion As Int32, _
                                 ByVal DBPasswd As String, _
                                 ByVal KeepValues As Boolean, _
                                 ByVal LoadItems As HashSet(Of SnapLoadItems), _
                                 ByRef ErrorMsg As String, _
                                 ByRef SnapToolVers As String, _
                                 ByRef AnyDropped As Boolean) As Boolean
        'STACK : frmMain.LoadSnapshot() --> clsImportDB.LoadSnapshot()
        Dim Result As Boolean = False
        ' Works only on copies, never on the snapshot or the system database directly. The
        ' snapshot is copied to a temp file opened as dbConnOld, the blank default is copied to a
        ' second temp file opened as dbConnNew, and the selected categories are imported from one
        ' to the other. Only after finalization succeeds is the new temp file copied over
        ' SystemDBPath. Each step runs only while ErrorMsg is empty, so the first failure skips
        ' everything after it. An exception returns False with ErrorMsg holding whatever was last
        ' set, possibly nothing.
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbCmd As OleDb.OleDbCommand
        Dim dbReader As OleDb.OleDbDataReader
        Dim dbRow As DataRow
        Dim dbData As DataSet
        ' Replaced by ImportBoxes with the MACs of devices it left out, then passed to every later
        ' per-device import so those devices' rows are skipped in all tables. In a load without
        ' devices it stays empty and nothing is dropped.
        Dim DropMacs As HashSet(Of String)
        Dim LoadScope As Boolean
        Dim LoadDevices As Boolean
        Dim LoadSecurity As Boolean
        Dim LoadSubnets As Boolean
        Dim LoadIgnores As Boolean
        Dim LoadJobInfo As Boolean
        Dim LoadNetOptions As Boolean
        ' Version read from the snapshot's own DBVERSION row. Every Import call compares it with
        ' the VERS_ constants to decide which columns exist in the source.
        Dim OldDBVersion As Int32
        Dim sConnString As String
        Dim CompleteSecure As Boolean = False
        Dim sNewTable As String
        Dim sCmd As String
        Dim sTempOld As String = ""
        Dim sTempNew As String = ""
        ' Connection string of the new temp file. It is kept after dbConnNew is closed so that
        ' FinalizeLoadedSnapshot can open its own connection to the same file.
        Dim sConnNew As String = ""
        Dim ModelStr As String = ""
        Dim NewDBVersion As Int32
        Dim ValidLoad As Boolean
        ' True when scope definitions are loaded without devices. ImportGroupsNEW then keeps only
        ' scope-level group rows instead of the whole groups table.
        Dim ScopedOnly As Boolean

        Try
            Result = False
            ' The ByRef outputs are cleared first, so the caller never sees values left from a
            ' previous call, even when validation fails on the first check.
            ErrorMsg = ""
            SnapToolVers = ""
            AnyDropped = False
            ' The counters are instance fields that may hold values from an earlier call, so
            ' progress is restarted for each load.
            m_LoadStep = 0
            m_LoadProgress = 0

            '***********************************
            '* Create empty drop-mac list      *
            '***********************************
            DropMacs = New HashSet(Of String)

            '************************
            '* Init load status     *
            '************************
            RaiseLoadProgress("Preparing to load snapshot...")

            '**************************************************************
            '* Validate that there is at least one item to be loaded      *
            '**************************************************************
            If (LoadItems.Count = 0) Then
                'NO ITEMS SELECTED
                ErrorMsg = "No items selected for the load"
                ' An empty LoadItems returns before any file is touched; the Finally block then
                ' finds no temp files to delete. A null LoadItems throws on Count and is caught,
                ' so the call returns False with an empty ErrorMsg.
                Return False
            End If

            '*****************************************
            '* Configure local data as needed        *
            '*****************************************
            LoadJobInfo = LoadItems.Contains(SnapLoadItems.JobInfo)
            ' Each flag records whether its category was selected. The flags decide which tables
            ' are imported from the snapshot and, when KeepValues is set, which categories are
            ' preserved from the current system database instead.
            LoadDevices = LoadItems.Contains(SnapLoadItems.Devices)
            LoadScope = LoadItems.Contains(SnapLoadItems.ScopeDefs)
            LoadSecurity = LoadItems.Contains(SnapLoadItems.Security)
            LoadSubnets = LoadItems.Contains(SnapLoadItems.Subnets)
            LoadNetOptions = LoadItems.Contains(SnapLoadItems.NetOptions)
            LoadIgnores = LoadItems.Contains(SnapLoadItems.IgnoreList)

            '**********************************************
            '* Close any connections that could remain    *
            '**********************************************
            If (Not (CloseConnections())) Then
                ' The connection fields are reused between calls, so anything left open is closed
                ' first. If closing fails, the load stops before any temp file is created.
                ErrorMsg = "Unable to initialize data connections"
                Return False
            End If

            '*************************************
            '* Check for existance of key files  *
            '*************************************
            If (Not (System.IO.File.Exists(SnapshotPath))) Then
                ' Both input files must exist before anything is copied. SystemDBPath is not
                ' checked here; it is only read when values are preserved and written as the very
                ' last step.
                ErrorMsg = "MISSING FILE : " & SnapshotPath
                Return False
            End If

            ' The default blank database is checked up front, so a missing template fails with a
            ' clear message instead of a failed copy later.
            If (Not (System.IO.File.Exists(DefaultDBPath))) Then
                ErrorMsg = "MISSING FILE : " & DefaultDBPath
                Return False
            End If

            '*******************************************************************
            '* OPEN SNAPSHOT FILE AND ANALYZE BEFORE START OF THE LOAD PROCESS *
            '*******************************************************************
            If (ErrorMsg.Length = 0) Then
                'COPY SNAPSHOT DATA TO TEMP FILE FOR ANALYZE
                RaiseLoadProgress("Analyzing snapshot file...")
                ' The snapshot is never opened in place. GetTempFileName creates an empty,
                ' uniquely named file, CopyFile fills it, and the Finally block deletes it whether
                ' the load succeeds or fails.
                sTempOld = System.IO.Path.GetTempFileName()
                If (Not (CopyFile(SnapshotPath, sTempOld))) Then
                    ErrorMsg = "Unable to create temporary copy of snapshot file"
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            If (ErrorMsg.Length = 0) Then
                'MAKE SURE FILE ATTRIBUTES ARE WRITABLE
                Dim Attrib As System.IO.FileAttributes

                ' If the copy carries the read-only attribute, only that bit is cleared and every
                ' other attribute is kept. The temp copy must be writable because ImportGroupsOLD
                ' deletes rows through dbConnOld.
                Attrib = System.IO.File.GetAttributes(sTempOld)
                If ((Attrib And System.IO.FileAttributes.ReadOnly) <> 0) Then
                    Attrib = Attrib And (Not (System.IO.FileAttributes.ReadOnly))
                    System.IO.File.SetAttributes(sTempOld, Attrib)
                End If
            End If

            If (ErrorMsg.Length = 0) Then
                'CONNECT TO SNAPSHOT FILE
                sConnString = BuildConnectString(sTempOld, DBPasswd)
                dbConnOld = New System.Data.OleDb.OleDbConnection(sConnString)
                dbConnOld.Open()

                'RETRIEVE VERSION INFORMATION FROM SNAPSHOT FILE
                '*** DBVERSION TABLE ***
                sNewTable = "DBVERSION"
                sCmd = "SELECT * FROM DBVERSION"
                dbData = New DataSet()
                ' FillSchema before Fill gives the in-memory table the source's column types and
                ' keys, so the casts below see typed values.
                dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
                dbDataAdapt.FillSchema(dbData, SchemaType.Source, sNewTable)
                dbDataAdapt.Fill(dbData, sNewTable)
                ' A snapshot with no DBVERSION row cannot be checked for tag or version, so the
                ' load stops before the working file is created.
                If (dbData.Tables(sNewTable).Rows.Count = 0) Then
                    ErrorMsg = "Unable to retrieve snapshot version information"
                    'PROCEED TO FINALLY BLOCK
                Else
                    ' Only the first row is read. DBVersion and DBTag must be non-null or the
                    ' conversions throw and end the load in Catch; a null ToolVers simply becomes
                    ' an empty string.
                    dbRow = dbData.Tables(sNewTable).Rows(0)
                    OldDBVersion = CType(dbRow("DBVersion"), Int32)
                    ModelStr = CStr(dbRow("DBTag"))
                    If (dbRow.IsNull("ToolVers")) Then
                        SnapToolVers = ""
                    Else
                        SnapToolVers = CStr(dbRow("ToolVers"))
                    End If
                End If
                ' The DataSet and adapter are released straight away, but the connection stays
                ' open because the imports below read through it.
                dbData.Dispose()
                dbDataAdapt.Dispose()
                dbData = Nothing
                dbDataAdapt = Nothing

                '*************************************
                '* vvv CHECK DB TAG IS CORRECT vvv
                '*************************************
                If ((ErrorMsg.Length = 0) AndAlso (ModelStr <> VALID_DB_TAG)) Then
                    ' The tag must equal VALID_DB_TAG, so a database made for another tool, or a
                    ' damaged file whose tag does not match, is rejected before any data is
                    ' copied.
                    ErrorMsg = "The file is not a valid snapshot for this tool or is corrupt"
                    'PROCEED TO FINALLY BLOCK
                End If

                '**************************************
                '* vvv CHECK VERSION IS NOT NEWER vvv
                '**************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion > DefaultDBVersion)) Then
                    ' A snapshot newer than the default database is refused, because the default
                    ' has no columns for anything added after its version. Older or equal versions
                    ' are converted field by field. Example: a snapshot at version 90 loaded
                    ' against a default at 86 stops here.
                    ErrorMsg = "The file was created with a newer version of the tool"
                    ' The snapshot's tool version is appended only when one was stored, so the
                    ' message never ends in an empty pair of brackets.
                    If (Len(SnapToolVers) > 0) Then
                        ErrorMsg = ErrorMsg & " - (" & SnapToolVers & ")"
                    End If
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            If (ErrorMsg.Length = 0) Then
                'COPY DEFAULT BLANK DATABASE FILE TO WORK AREA - TO IMPORT SNAPSHOT DATA
                RaiseLoadProgress("Initializing data file...")
                ' The blank default database is copied so the imports fill an empty schema of the
                ' current version. The template file itself is never modified, and the copy is
                ' removed in Finally.
                sTempNew = System.IO.Path.GetTempFileName()
                If (Not (CopyFile(DefaultDBPath, sTempNew))) Then
                    ErrorMsg = "Unable to create temporary working file"
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            If (ErrorMsg.Length = 0) Then
                'OPEN DEFAULT BLANK DB WORK FILE
                sConnString = BuildConnectString(sTempNew, DBPasswd)
                ' Saved separately because sConnString is overwritten later when the system
                ' database is opened for preserving values.
                sConnNew = sConnString
                dbConnNew = New System.Data.OleDb.OleDbConnection(sConnString)
                dbConnNew.Open()

                'READ PRE-POPULATED VERSION INFORMATION FROM WORK FILE
                sCmd = "SELECT DBVersion FROM DBVERSION"
                ' The working file must really be the version the caller expects, or the VERS_
                ' tests would write columns that are not there. The result of Read is not checked,
                ' so an empty DBVERSION table throws on the field access and the load ends in
                ' Catch.
                dbCmd = New OleDb.OleDbCommand(sCmd, dbConnNew)
                dbReader = dbCmd.ExecuteReader()
                dbReader.Read()
                NewDBVersion = CType(dbReader("DBVersion"), Int32)
                dbReader.Close()
                dbCmd.Dispose()

                '******************************************
                '* CONFIRM RIGHT VERSION OF DEFAULT DB    *            
                '******************************************
                If (NewDBVersion <> DefaultDBVersion) Then
                    ErrorMsg = "Incorrect version of the default database"
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            '****************
            '* LOAD OPTIONS *
            '****************
            If (LoadNetOptions And (ErrorMsg.Length = 0)) Then
                ' Tool network settings are a single-row table; ImportNetOptions merges the
                ' snapshot's row into the row already present in the default database instead of
                ' adding a second one.
                RaiseLoadProgress("Loading Tool Network Settings...")
                ValidLoad = ImportNetOptions(OldDBVersion)
                If (Not (ValidLoad)) Then
                    ErrorMsg = "Import of Tool Network Settings failed"
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            ' Subnets and the IP address pool always travel together, both here and in the
            ' preservation step. The pool is copied column by column by position with no version
            ' handling, so its layout must match in both files.
            If (LoadSubnets) Then
                '*******************
                '* LOAD SUBNETS    *
                '*******************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Subnets...")
                    ValidLoad = ImportSubnets(OldDBVersion)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Subnets failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************
                '* LOAD IPAddrPool *
                '*******************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading IP Address Pool...")
                    ValidLoad = ImportTableData("IPPOOL")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of IP Address Pool failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If
            End If

            '***************************
            '* LOAD IGNORE LIST        *
            '***************************
            If (LoadIgnores AndAlso (ErrorMsg.Length = 0)) Then
                ' The ignore list runs before ImportBoxes, so no drop set exists yet. Its rows are
                ' never filtered by device.
                RaiseLoadProgress("Loading Ignore List...")
                ValidLoad = ImportIgnoreList(OldDBVersion)
                If (Not (ValidLoad)) Then
                    ErrorMsg = "Import of Ignore List failed"
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            '****************************
            '* LOAD JOB INFO AND NOTES  *
            '****************************
            If (LoadJobInfo AndAlso (OldDBVersion >= VERS_JOB_INFO)) Then

                ' Snapshots below VERS_JOB_INFO have no job tables, so selecting JobInfo for them
                ' loads nothing and reports no error. The three tables are copied generically in
                ' the order info, notes, contacts.
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Job Information...")
                    ValidLoad = ImportTableData("JOBINFO")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Job Information failed"
                    End If
                End If

                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Job Notes...")
                    ValidLoad = ImportTableData("JOBNOTES")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Job Notes failed"
                    End If
                End If

                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Job Contacts...")
                    ValidLoad = ImportTableData("JOBCONTACTS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Job Contacts failed"
                    End If
                End If

            End If


            '*********************
            '* LOAD DEVICE TABLE *
            '*********************
            If (LoadDevices AndAlso (ErrorMsg.Length = 0)) Then
                ' ImportBoxes must run before every other device table. It replaces DropMacs with
                ' the MACs of the devices it left out, and each later import uses that set to skip
                ' the same devices' rows.
                RaiseLoadProgress("Loading Boxes...")
                ValidLoad = ImportBoxes(OldDBVersion, DropMacs)
                If (Not (ValidLoad)) Then
                    ErrorMsg = "Import of Boxes failed"
                    'PROCEED TO FINALLY BLOCK
                ElseIf ((DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0)) Then
                    ' AnyDropped tells the caller that some devices in the snapshot were not
                    ' loaded. It is set only when the box import succeeded and the set is
                    ' non-empty.
                    AnyDropped = True
                End If
            End If

            ' Scope items and audio groups are needed both for a full device load and for a
            ' scope-only load. With devices the drop set from ImportBoxes applies; in a scope-only
            ' load the set is still empty.
            If (LoadDevices Or LoadScope) Then
                '***************************************
                '* vvv Load ScopeItems vvv
                '***************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SCOPE_VALUES)) Then
                    ' Scope items exist from VERS_SCOPE_VALUES on. Rows of dropped devices are
                    ' skipped by MacNum.
                    RaiseLoadProgress("Loading Scope Definitions...")
                    ValidLoad = ImportTableData("SCOPEITEMS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Scope Definitions failed"
                    End If
                End If

                '**************************************
                '* vvv Load GROUPS table vvv          *
                '**************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Audio Groups...")
                    ' A scope-only load passes True, so ImportGroupsNEW keeps only the scope-level
                    ' group rows.
                    ScopedOnly = CBool(IIf(LoadDevices, False, True))
                    ' From VERS_GROUPS_REDESIGN the groups table is copied almost as is. Older
                    ' snapshots need ImportGroupsOLD, which rebuilds group and member rows and
                    ' runs only for a full device load, so a scope-only load of an old snapshot
                    ' imports no groups at all.
                    If (OldDBVersion >= VERS_GROUPS_REDESIGN) Then
                        ValidLoad = ImportGroupsNEW(OldDBVersion, DropMacs, ScopedOnly)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Audio Groups failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    ElseIf (Not (ScopedOnly)) Then
                        ValidLoad = ImportGroupsOLD(OldDBVersion, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Audio Groups failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If
                End If
            End If


            '************************
            '* Device-Only tables
            '************************
            If (LoadDevices) Then

                '****************************
                '* Load Serial Card Info    *
                '****************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SERIAL_CARDS)) Then
                    ' Tables owned by individual devices follow. Each is gated by the snapshot
                    ' version at which it first appears and filtered through DropMacs by its
                    ' MacNum.
                    RaiseLoadProgress("Loading Serial Cards...")
                    ValidLoad = ImportTableData("SERIALCARDS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Serial Cards failed"
                    End If
                End If

                '****************************
                '* Load HybridProps Info    *
                '****************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_HYBRID_PROPS)) Then
                    ' Hybrid properties need fallbacks for snapshots older than VERS_HYBRID_EXTRA,
                    ' so they go through ImportHybridProps rather than the generic copy.
                    RaiseLoadProgress("Loading Hybrid Properties...")
                    ValidLoad = ImportHybridProps(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Hybrid Properties failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '****************************
                '* Load BoxProps Info       *
                '****************************
                If ((ErrorMsg.Length = 0) AndAlso ((OldDBVersion >= VERS_ADMIN_PROPS))) Then
                    ' Admin properties are copied generically from VERS_ADMIN_PROPS on; for older
                    ' snapshots the default database's contents for this table stay as they are.
                    RaiseLoadProgress("Loading Admin Properties...")
                    ValidLoad = ImportTableData("ADMINPROPS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Admin Properties failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                ' Below VERS_BOX_PROPS there is no PROPERTIES table to read. ImportBoxes has
                ' already built those rows from the old BOXES data, so this step only runs for
                ' newer snapshots and the two paths never both write property rows.
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_BOX_PROPS)) Then
                    RaiseLoadProgress("Loading Box Properties...")
                    ValidLoad = ImportProperties(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Box Properties failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '**************************************
                '* vvv Import network header info vvv *
                '**************************************
                If (ErrorMsg.Length = 0) Then
                    ' Network rows are imported for every snapshot version; ImportNetwork fills in
                    ' ports and servers that older files lack.
                    RaiseLoadProgress("Loading Device Network Data...")
                    ValidLoad = ImportNetwork(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Device Network Data failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '****************************
                '* vvv LOAD CHANNELS table vvv
                '****************************
                If (ErrorMsg.Length = 0) Then
                    ' Channels, inputs and relays have no version gate because every snapshot
                    ' version has these tables; only their newer columns get fallbacks.
                    RaiseLoadProgress("Loading Channels...")
                    ValidLoad = ImportChannels(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Channels failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '****************************
                '* vvv LOAD INPUTS table vvv
                '****************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Inputs...")
                    ValidLoad = ImportInputs(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Inputs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************************
                '* vvv LOAD GROUPSELECT table vvv
                '*******************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_GROUP_SELECT)) Then
                    ' Input group selection rows are copied unchanged from VERS_GROUP_SELECT on,
                    ' skipping dropped devices.
                    RaiseLoadProgress("Loading Input Group Selection...")
                    ValidLoad = ImportTableData("GROUPSELECT", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Input Group Selection failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '****************************
                '* vvv LOAD HybridInputs    *
                '****************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_HYBRID_INPUTS)) Then
                    ' Hybrid inputs exist from VERS_HYBRID_INPUTS. Their group and relay columns
                    ' get fallbacks below VERS_HYBRID_INPUTS_EXT.
                    RaiseLoadProgress("Loading Hybrid Inputs...")
                    ValidLoad = ImportHybridInputs(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Hybrid Inputs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '***********************
                '* LOAD RELAYS         *
                '***********************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Relays...")
                    ValidLoad = ImportRelays(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Relays failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '***********************
                '* LOAD RELAY SUPERVISE*
                '***********************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_RELAYSUPERVISE)) Then
                    ' Relay supervision, flasher and LED tables are copied generically, each from
                    ' the version at which it appears, skipping dropped devices.
                    RaiseLoadProgress("Loading Relay Supervision...")
                    ValidLoad = ImportTableData("RELAYSUPERVISE", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Relay Supervision failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************
                '* vvv LOAD FLASHERS    *
                '************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_FLASHERS)) Then
                    RaiseLoadProgress("Loading Flashers...")
                    ValidLoad = ImportTableData("FLASHERS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Flashers failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************
                '* vvv LOAD LEDCTRL     *
                '************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_LED_CTRL)) Then
                    RaiseLoadProgress("Loading Device LEDS...")
                    ValidLoad = ImportTableData("LEDCTRL", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Device LEDS failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '********************************
                '* vvv LOAD GROUP MEMBER LIST   *
                '********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_GROUPMEMLIST)) Then
                    ' Member lists appear at VERS_GROUPMEMLIST. From VERS_GROUP_BITMAPS each row
                    ' already holds one data map and is copied generically. Older rows keep a
                    ' packed GroupData string that ImportGroupMemListOLD expands. Example: version
                    ' 40 goes through ImportGroupMemListOLD and version 70 through
                    ' ImportTableData.
                    RaiseLoadProgress("Loading Group Member List...")
                    If (OldDBVersion >= VERS_GROUP_BITMAPS) Then
                        ValidLoad = ImportTableData("GROUPMEMLIST", True, DropMacs)
                    Else
                        ' For snapshots below VERS_GROUPS_REDESIGN, ImportGroupsOLD has already
                        ' deleted from the snapshot copy every member row whose ItemMac matches a
                        ' MAC in its GROUPS table. Only the remaining rows are expanded here.
                        ValidLoad = ImportGroupMemListOLD(OldDBVersion, DropMacs)
                    End If
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Group Member List failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*****************************
                '* vvv LOAD STATICCACHE      *
                '*****************************
                If (ErrorMsg.Length = 0) Then
                    ' The phone book table is copied without MAC filtering, while its conflict
                    ' entries that follow are filtered by DropMacs.
                    RaiseLoadProgress("Loading Phone Book...")
                    ValidLoad = ImportTableData("STATICCACHE")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Phone Book failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************************
                '* vvv LOAD STATICENTRY        *
                '*******************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Phone Book Conflicts...")
                    ValidLoad = ImportTableData("STATICENTRY", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Phone Book Conflicts failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************************
                '* vvv LOAD CODETRANS          *
                '*******************************
                If (ErrorMsg.Length = 0) Then
                    ' Code translation, caller-ID ringing and comment rows are per device with no
                    ' version gate, so all three are filtered by DropMacs for every snapshot.
                    RaiseLoadProgress("Loading Code Translation Entries...")
                    ValidLoad = ImportTableData("CODETRANS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Code Translation Entries failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************************
                '* vvv LOAD CIDRINGING         *
                '*******************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading CID Ringing Entries...")
                    ValidLoad = ImportTableData("CIDRINGING", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of CID Ringing Entries failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*******************************
                '* vvv LOAD COMMENTS           *
                '*******************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Comments...")
                    ValidLoad = ImportTableData("COMMENTS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Comments failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If


                '********************************************************
                '* vvv LOAD RELAYGROUP, RELAYGROUPENTRY, RELAYGROUPMEMS, *
                '*          SYSLOG, and ADVNETWORK tables vvv           *
                '********************************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_RELAY_GROUPS)) Then
                    ' Control groups and their member rows are copied unfiltered, while the entry
                    ' rows loaded between them are filtered by DropMacs. All three appear at
                    ' VERS_RELAY_GROUPS and are skipped together for older snapshots.
                    RaiseLoadProgress("Loading Control Groups...")
                    ValidLoad = ImportTableData("RELAYGROUP")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Control Groups failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_RELAY_GROUPS)) Then
                    RaiseLoadProgress("Loading Control Group Conflicts...")
                    ValidLoad = ImportTableData("RELAYGROUPENTRY", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Control Group Conflicts failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_RELAY_GROUPS)) Then
                    RaiseLoadProgress("Loading Control Group Members...")
                    ValidLoad = ImportTableData("RELAYGROUPMEMS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Control Group Members failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                ' The I/O input and relay tables, syslog, advanced network and broadcast subnet
                ' tables all appear at VERS_848_INPT_RLY, so an older snapshot skips the whole run
                ' of them.
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_848_INPT_RLY)) Then
                    RaiseLoadProgress("Loading I/O Inputs...")
                    ValidLoad = ImportInputs848(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of I/O Inputs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_848_INPT_RLY)) Then
                    RaiseLoadProgress("Loading I/O Relays...")
                    ValidLoad = ImportTableData("RELAYS848", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of I/O Relays failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_848_INPT_RLY)) Then
                    RaiseLoadProgress("Loading Syslog Settings...")
                    ValidLoad = ImportTableData("SYSLOG", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Syslog Settings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_848_INPT_RLY)) Then
                    RaiseLoadProgress("Loading Advanced Network Settings...")
                    ValidLoad = ImportTableData("ADVNETWORK", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Advanced Network Settings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '********************************
                '* vvv LOAD BROADSUBNETS tbl    * 
                '********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_848_INPT_RLY)) Then
                    RaiseLoadProgress("Loading Subnet Broadcast Addresses...")
                    ValidLoad = ImportTableData("BROADSUBNETS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Subnet Broadcast Addresses failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '**********************************************
                '* vvv LOAD table SIPCHANNELS and PROPERTIES vvv
                '**********************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SIP_CHANNELS)) Then
                    ' ImportSIPChannels must run before ImportSIPExtensions. For snapshots below
                    ' version 11 it creates the extension rows itself. For snapshots below
                    ' VERS_SIP_EXT_TIMERS the extension import reads timer values from the
                    ' SIPCHANNELS rows already written to the new file.
                    RaiseLoadProgress("Loading SIP Identities...")
                    ValidLoad = ImportSIPChannels(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of SIP Identities failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*********************************
                '* vvv LOAD SIP EXTENSION TABLE vvv
                '*********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SIP_EXTENSIONS)) Then
                    ' Only snapshots from VERS_SIP_EXTENSIONS on have their own extension table.
                    ' Older ones rely on the rows ImportSIPChannels created.
                    RaiseLoadProgress("Loading SIP Extensions...")
                    ValidLoad = ImportSIPExtensions(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of SIP Extensions failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '***************************************
                '* vvv LOAD SIP EXT AUDIO GROUP TABLE vvv
                '***************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SIP_CHANNELS)) Then
                    ' Audio group links use the earlier VERS_SIP_CHANNELS gate.
                    ' ImportSIPAudioGroups writes ExtensionNum 1 below version 11, matching the
                    ' single extension created for those snapshots.
                    RaiseLoadProgress("Loading SIP Extension Audio Groups...")
                    ValidLoad = ImportSIPAudioGroups(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of SIP Extension Audio Groups failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*************************************
                '* vvv LOAD SIP BACKUP SERVERS TABLE *
                '*************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SIP_SERVERS)) Then
                    ' SIP backup servers, group DTMF strings and volume offsets are copied
                    ' generically from their versions on, skipping dropped devices.
                    RaiseLoadProgress("Loading SIP Backup Servers...")
                    ValidLoad = ImportTableData("SIPSERVERS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of SIP Backup Servers failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '***************************
                '* vvv LOAD GROUP DTMF vvv
                '***************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_GROUP_DTMF)) Then
                    RaiseLoadProgress("Loading Audio Group DTMF strings...")
                    ValidLoad = ImportTableData("GROUPDTMF", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Audio Group DTMF strings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************
                '* vvv LOAD VOLUME OFFSETS
                '************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_VOLUME_OFFSETS)) Then
                    RaiseLoadProgress("Loading Volume Offsets...")
                    ValidLoad = ImportTableData("VOLUMEOFFSETS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Volume Offsets failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '****************************************
                '* vvv LOAD CODETIMER and CODETIME2 vvv
                '****************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_CODE_LIST)) Then
                    If (ErrorMsg.Length = 0) Then
                        ' From VERS_CODE_LIST the code list header table is loaded. Below
                        ' VERS_CODE_LIST_MERGE the separate entry table is also read and its rows
                        ' are appended to the same CODELIST table. Example: version 50 runs both
                        ' steps, version 70 only the first.
                        RaiseLoadProgress("Loading Code List...")
                        ValidLoad = ImportCodeList(OldDBVersion, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Code List failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If

                    If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion < VERS_CODE_LIST_MERGE)) Then
                        RaiseLoadProgress("Loading Code List Entries...")
                        ValidLoad = ImportCodeListEntry(OldDBVersion, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Code List Entries failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If
                End If

                '*********************************
                '* vvv LOAD TIMEZONES table vvv
                '*********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_TIME_ZONES)) Then
                    ' Time zone rows are per device and exist from VERS_TIME_ZONES on.
                    RaiseLoadProgress("Loading Time Zones...")
                    ValidLoad = ImportTableData("TIMEZONES", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Time Zones failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************************************
                '* vvv LOAD BOXLIST, NORTEL, NORTELPROPS table vvv
                '************************************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_BOXLIST)) Then
                    ' The full box list is filtered on both MacNum and ItemMac, so neither a
                    ' dropped device's own list nor entries pointing at it survive.
                    RaiseLoadProgress("Loading Full Box List...")
                    ValidLoad = ImportBoxList(OldDBVersion, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Full Box List failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                ' The three related tables share the VERS_NORTEL gate and are copied generically
                ' in a fixed order, each stopping the chain if it fails.
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_NORTEL)) Then
                    If (ErrorMsg.Length = 0) Then
                        RaiseLoadProgress("Loading Nortel Entries...")
                        ValidLoad = ImportTableData("NORTEL", True, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Nortel Entries failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If

                    If (ErrorMsg.Length = 0) Then
                        RaiseLoadProgress("Loading Nortel Mappings...")
                        ValidLoad = ImportTableData("NORTELMAPS", True, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Nortel Mappings failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If

                    If (ErrorMsg.Length = 0) Then
                        RaiseLoadProgress("Loading Nortel Properties...")
                        ValidLoad = ImportTableData("NORTELPROPS", True, DropMacs)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Import of Nortel Properties failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If
                End If

                '********************************
                '* vvv LOAD SIPADDRESSLIST
                '********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SIP_ADDR)) Then
                    ' SIP address list and failover rows are copied generically from their
                    ' versions on, skipping dropped devices.
                    RaiseLoadProgress("Loading SIP Address List...")
                    ValidLoad = ImportTableData("SIPADDRESSLIST", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of SIP Address List failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '********************************
                '* vvv LOAD FAILOVER
                '********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_FAILOVER)) Then
                    RaiseLoadProgress("Loading Failover Settings...")
                    ValidLoad = ImportTableData("FAILOVER", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Failover Settings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*********************************
                '* vvv LOAD Router INPUT Table
                '*********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_ROUTER)) Then
                    ' Router input and output tables both start at VERS_ROUTER and are imported
                    ' inputs first.
                    RaiseLoadProgress("Loading Router Inputs...")
                    ValidLoad = ImportTableData("ROUTERINPUTS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Router Inputs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '*********************************
                '* vvv LOAD Router OUTPUT Table
                '*********************************
                If ((ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_ROUTER)) Then
                    RaiseLoadProgress("Loading Router Outputs...")
                    ValidLoad = ImportTableData("ROUTEROUTPUTS", True, DropMacs)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Router Outputs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If
            End If

            '**************************
            '* Security-Only tables   *
            '**************************
            If ((LoadSecurity And CompleteSecure) AndAlso (ErrorMsg.Length = 0) AndAlso (OldDBVersion >= VERS_SECURE)) Then

                '************************************************
                '* vvv LOAD table SECURESYSTEM                  *
                '************************************************
                If (ErrorMsg.Length = 0) Then
                    ' Security tables are loaded in a fixed order. System settings come first
                    ' through ImportSecureSystem, which merges into the existing row; the ID, box,
                    ' user, port, channel and group tables follow as generic copies without MAC
                    ' filtering.
                    RaiseLoadProgress("Loading Security System Settings...")
                    ValidLoad = ImportSecureSystem(OldDBVersion)
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security System Settings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************************************
                '* vvv LOAD table SECUREIDS                     *
                '************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security IDs...")
                    ValidLoad = ImportTableData("SECUREIDS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security IDs failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************************************
                '* vvv LOAD table SECUREBOXES                   *
                '************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Boxes...")
                    ValidLoad = ImportTableData("SECUREBOXES")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Boxes failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************************************
                '* vvv LOAD table SECUREUSERS                   *
                '************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Users...")
                    ValidLoad = ImportTableData("SECUREUSERS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Users failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '************************************************
                '* vvv LOAD table SECUREPORTS                   *
                '************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Ports...")
                    ValidLoad = ImportTableData("SECUREPORTS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Ports failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '**************************************************
                '* vvv LOAD table SECURECHANNELS, SECURECHMAPS vvv
                '**************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Channels...")
                    ValidLoad = ImportTableData("SECURECHANNELS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Channels failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Channel Mappings...")
                    ValidLoad = ImportTableData("SECURECHANNELMAPS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Channel Mappings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                '**************************************************
                '* vvv LOAD table SECUREGROUPS, SECUREGROUPMAPS vvv
                '**************************************************
                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Groups...")
                    ValidLoad = ImportTableData("SECUREGROUPS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Groups failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If

                If (ErrorMsg.Length = 0) Then
                    RaiseLoadProgress("Loading Security Group Mappings...")
                    ValidLoad = ImportTableData("SECUREGROUPMAPS")
                    If (Not (ValidLoad)) Then
                        ErrorMsg = "Import of Security Group Mappings failed"
                        'PROCEED TO FINALLY BLOCK
                    End If
                End If
            End If


            '******************************************
            '* Close the loaded data file for update  *
            '******************************************
            If ((ErrorMsg.Length = 0) AndAlso (dbConnOld IsNot Nothing)) Then
                ' The snapshot copy is closed here so dbConnOld can be reused for the current
                ' system database in the preservation step. After an earlier error it stays open
                ' until CloseConnections runs.
                dbConnOld.Close()
                dbConnOld.Dispose()
                dbConnOld = Nothing
            End If

            '*****************************************
            '*  Load any of the retained items       *
            '*  (this was postponed due to problem   *
            '*   with updating the loaded data file) *
            '*****************************************
            If ((ErrorMsg.Length = 0) AndAlso (KeepValues)) Then
                ' Preservation runs only when at least one of the four preservable categories was
                ' not loaded from the snapshot. Each such category is read from the live system
                ' database instead, so the replacement file keeps the user's current values.
                ' Example: loading only Devices with KeepValues keeps network settings, subnets,
                ' pool, ignore list and job data.
                If ((Not (LoadNetOptions)) Or _
                    (Not (LoadSubnets)) Or _
                    (Not (LoadIgnores)) Or _
                    (Not (LoadJobInfo))) Then

                    ' The system database is opened as the source through the same dbConnOld
                    ' field, so every Import method below reads the current database without any
                    ' change to its code.
                    sConnString = BuildConnectString(SystemDBPath, DBPasswd)
                    dbConnOld = New System.Data.OleDb.OleDbConnection(sConnString)
                    dbConnOld.Open()

                    '*************************
                    '* LOAD NET OPTIONS      *
                    '*************************
                    If (Not (LoadNetOptions) AndAlso (ErrorMsg.Length = 0)) Then
                        RaiseLoadProgress("Preserving Tool Network Settings...")
                        ' DefaultDBVersion is passed as the source version because the system
                        ' database is treated as already being in the current format. Every column
                        ' gated at or below that version is read rather than defaulted.
                        ValidLoad = ImportNetOptions(DefaultDBVersion)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Preservation of Tool Network Settings failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If

                    '*****************************************
                    '* LOAD SUBNETS AND IPADDRPOOL           *
                    '*****************************************
                    If (Not (LoadSubnets)) Then

                        '*********************************
                        '* LOAD SUBNETS                  *
                        '*********************************
                        If (ErrorMsg.Length = 0) Then
                            ' Subnets and the pool are preserved together, mirroring the snapshot
                            ' path, so a pool never arrives without its subnets.
                            RaiseLoadProgress("Preserving Subnets...")
                            ValidLoad = ImportSubnets(DefaultDBVersion)
                            If (Not (ValidLoad)) Then
                                ErrorMsg = "Preservation of Subnets failed"
                                'PROCEED TO FINALLY BLOCK
                            End If
                        End If

                        '*************************
                        '* LOAD IPADDRPOOL       *
                        '*************************
                        If (ErrorMsg.Length = 0) Then
                            RaiseLoadProgress("Preserving IP Address Pool...")
                            ValidLoad = ImportTableData("IPPOOL")
                            If (Not (ValidLoad)) Then
                                ErrorMsg = "Preservation of IP Address Pool failed"
                                'PROCEED TO FINALLY BLOCK
                            End If
                        End If
                    End If

                    '*************************
                    '* LOAD IGNORELIST       *
                    '*************************
                    If (Not (LoadIgnores) AndAlso (ErrorMsg.Length = 0)) Then
                        RaiseLoadProgress("Preserving Ignore List...")
                        ' The ignore list is preserved with the same version reasoning as the
                        ' network settings.
                        ValidLoad = ImportIgnoreList(DefaultDBVersion)
                        If (Not (ValidLoad)) Then
                            ErrorMsg = "Preservation of Ignore List failed"
                            'PROCEED TO FINALLY BLOCK
                        End If
                    End If

                    '**********************************************
                    '* LOAD JOBINFO, JOBNOTES, and JOBCONTACTS    *
                    '**********************************************
                    If (Not (LoadJobInfo)) Then
                        ' Job tables are preserved without the VERS_JOB_INFO check used for the
                        ' snapshot, since the system database is read as current.
                        If (ErrorMsg.Length = 0) Then
                            RaiseLoadProgress("Preserving Job Information...")
                            ValidLoad = ImportTableData("JOBINFO")
                            If (Not (ValidLoad)) Then
                                ErrorMsg = "Preservation of Job Information failed"
                            End If
                        End If

                        If (ErrorMsg.Length = 0) Then
                            RaiseLoadProgress("Preserving Job Notes...")
                            ValidLoad = ImportTableData("JOBNOTES")
                            If (Not (ValidLoad)) Then
                                ErrorMsg = "Preservation of Job Notes failed"
                            End If
                        End If

                        If (ErrorMsg.Length = 0) Then
                            RaiseLoadProgress("Preserving Job Contacts...")
                            ValidLoad = ImportTableData("JOBCONTACTS")
                            If (Not (ValidLoad)) Then
                                ErrorMsg = "Preservation of Job Contacts failed"
                            End If
                        End If

                    End If


                End If
            End If

            '*****************************************
            '* Close data file connection            *
            '*****************************************
            CloseConnections()

            '*****************************************
            '* Finalize the data file                *
            '*****************************************
            If (ErrorMsg.Length = 0) Then
                RaiseLoadProgress("Finalizing data...")
                ' Both connections are closed by now, so FinalizeLoadedSnapshot opens the working
                ' file through sConnNew. When it fails without a message, a generic one is
                ' supplied so the caller always gets text for this failure.
                ValidLoad = FinalizeLoadedSnapshot(sConnNew, OldDBVersion, ErrorMsg)
                If (ValidLoad) Then
                    ErrorMsg = ""
                ElseIf (Len(ErrorMsg) = 0) Then
                    ErrorMsg = "Unable to properly finalize data"
                End If
            End If

            '*****************************************
            '* Replace the local system database     *
            '* file with the temp imported file      *
            '*****************************************
            If (ErrorMsg.Length = 0) Then
                'ALL FILES ARE VALID, READY TO PERFORM THE SNAPSHOT LOAD
                '*** OVERWRITE THE LOCAL DATABASE WITH THE NEW FILE *** 
                If (CopyFile(sTempNew, SystemDBPath)) Then
                    ' Only now is the system database overwritten. Any earlier failure leaves it
                    ' untouched, because all the work happened in temp files. Result becomes True
                    ' only after this copy succeeds.
                    RaiseLoadProgress("Snapshot File Loaded")
                    Result = True
                Else
                    ' If the final copy fails, the system database's state depends on CopyFile,
                    ' but the working file is still deleted in Finally.
                    ErrorMsg = "Unable to overwrite current system database"
                End If
            End If

        Catch ex As Exception
            ' An exception leaves Result False; ErrorMsg keeps whatever message was set before the
            ' failure, which may be empty.
            Trace.WriteLine(ex.ToString)

        Finally
            Try
                ' Cleanup runs on every path, including the early returns after validation.
                ' Connections are closed before the temp files are deleted, and each step has its
                ' own Try so one failure does not stop the others.
                CloseConnections()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            'DELETE THE UPCONVERTED TEMP FILE
            Try
                ' sTempNew and sTempOld stay empty until their temp files are created, so an early
                ' exit deletes nothing it did not make.
                If (Len(sTempNew) > 0) Then
                    RemoveFile(sTempNew)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            'DELETE THE ORIGINAL SNAPSHOT TEMP FILE
            Try
                If (Len(sTempOld) > 0) Then
                    RemoveFile(sTempOld)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Try

        Return Result
    End Function

    '***********************************************************************************
    '* Name: UpgradeDatabase
    '* Abstract: This method converts the local data base to the current format while
    '*           preserving as much data as pernitted and appropriate
    '* Inputs: OldDBPath : The full path of the old database
    '*         OldDBVersion : The current database version
    '*         DefaultDBPath : The full path of the default blank database
    '*         DefaultDBVersion : The version number of the default database
    '*         LoadItems : Set of data sets to upgrade
    '* Return: True if successful, False if failed
    '***********************************************************************************
    Public Function UpgradeDatabase(ByVal OldDBPath As String, _
                                    ByVal OldDBVersion As Int32, _
                                    ByVal DefaultDBPath As String, _
                                    ByVal DefaultDBVersion As Int32, _
                                    ByVal DBPasswd As String, _
                                    ByVal LoadItems As HashSet(Of SnapLoadItems)) _
                                    As Boolean
        ' Rebuilds an existing database in place. A blank default copy is opened as dbConnNew,
        ' OldDBPath itself is opened as dbConnOld, the chosen categories are imported, and the
        ' temp file then replaces OldDBPath. Only NetOptions, Subnets with IPPOOL, IgnoreList and
        ' JobInfo are acted on; any other value in LoadItems has no effect. Errors go only to
        ' Trace, so the caller learns of a failure from the False result alone.
        Dim NewDBVersion As Int32
        Dim sSysTempFileNew As String = ""
        Dim sConnNew As String
        Dim dbCmd As OleDb.OleDbCommand
        Dim dbReader As OleDb.OleDbDataReader
        Dim ErrorMsg As String
        Dim Result As Boolean
        Dim ValidLoad As Boolean
        Dim sConnSys As String

        Try
            Result = False
            ' ValidLoad starts True so that, when LoadItems is empty, the blank copy can still be
            ' written back.
            ValidLoad = True
            ErrorMsg = ""

            ' The checks are chained with ElseIf, so the first failure fixes ErrorMsg and nothing
            ' is copied or opened.
            If (Not (CloseConnections())) Then
                ErrorMsg = "UpgradeDatabase : Unable to initialize connections"
            ElseIf (Not (System.IO.File.Exists(OldDBPath))) Then
                ErrorMsg = "UpgradeDatabase : MISSING FILE : " & OldDBPath
            ElseIf (Not (System.IO.File.Exists(DefaultDBPath))) Then
                ErrorMsg = "UpgradeDatabase : MISSING FILE : " & DefaultDBPath
            Else
                'COPY DEFAULT BLANK DATABASE FILE TO WORK AREA
                sSysTempFileNew = System.IO.Path.GetTempFileName()
                ' GetTempFileName has already created the file, so sSysTempFileNew is set before
                ' the copy and the Finally block removes it even if the copy fails.
                If (Not (CopyFile(DefaultDBPath, sSysTempFileNew))) Then
                    ErrorMsg = "UpgradeDatabase : Unable to create temporary file"
                Else
                    'OPEN BOTH DATABASES
                    sConnSys = BuildConnectString(OldDBPath, DBPasswd)
                    sConnNew = BuildConnectString(sSysTempFileNew, DBPasswd)
                    ' Unlike LoadSnapshot, the source is opened directly instead of through a temp
                    ' copy. The imports used here only read from it, so it is not changed until
                    ' the final copy.
                    dbConnOld = New System.Data.OleDb.OleDbConnection(sConnSys)
                    dbConnOld.Open()
                    dbConnNew = New System.Data.OleDb.OleDbConnection(sConnNew)
                    dbConnNew.Open()

                    'CONFIRM RIGHT VERSION OF DEFAULT DB
                    dbCmd = New OleDb.OleDbCommand("SELECT DBVersion FROM DBVERSION", dbConnNew)
                    ' Read is not checked, so a default database without a DBVERSION row throws
                    ' here, and the method returns False through Catch.
                    dbReader = dbCmd.ExecuteReader()
                    dbReader.Read()
                    NewDBVersion = CType(dbReader("DBVersion"), Int32)
                    dbReader.Close()
                    dbCmd.Dispose()

                    ' A default database of the wrong version sets ValidLoad False. That skips
                    ' every import and the final overwrite, so OldDBPath is left exactly as it
                    ' was.
                    If (NewDBVersion <> DefaultDBVersion) Then
                        ValidLoad = False
                        ErrorMsg = "UpgradeDatabase : Wrong version of default database"
                    End If

                    '**********************************
                    '* UPGRADE THE SELECTED DATA SETS *
                    '**********************************
                    If ((LoadItems IsNot Nothing) AndAlso (LoadItems.Count > 0)) Then
                        ' Each category runs only while ValidLoad is still True, so the first
                        ' failed import stops the rest. With a null or empty LoadItems no import
                        ' runs, ValidLoad stays True, and the blank default copy still replaces
                        ' OldDBPath.
                        If (ValidLoad AndAlso LoadItems.Contains(SnapLoadItems.NetOptions) AndAlso _
                            Not (ImportNetOptions(OldDBVersion))) Then
                            ValidLoad = False
                            ErrorMsg = "UpgradeDatabase : Upgrade of NETOPTIONS failed"
                        End If

                        ' Subnets and IPPOOL are upgraded together; a failed subnet import skips
                        ' the pool because of the repeated ValidLoad test.
                        If (ValidLoad AndAlso LoadItems.Contains(SnapLoadItems.Subnets)) Then
                            If (ValidLoad AndAlso Not (ImportSubnets(OldDBVersion))) Then
                                ValidLoad = False
                                ErrorMsg = "UpgradeDatabase : Upgrade of SUBNETS failed"
                            End If
                            If (ValidLoad AndAlso Not (ImportTableData("IPPOOL"))) Then
                                ValidLoad = False
                                ErrorMsg = "UpgradeDatabase : Upgrade of IPPOOL failed"
                            End If
                        End If

                        If (ValidLoad AndAlso LoadItems.Contains(SnapLoadItems.IgnoreList) AndAlso _
                            Not (ImportIgnoreList(OldDBVersion))) Then
                            ValidLoad = False
                            ErrorMsg = "UpgradeDatabase : Upgrade of IGNORELIST failed"
                        End If

                        ' Job tables are only upgraded from VERS_JOB_INFO on, since older
                        ' databases have none to read.
                        If (ValidLoad AndAlso LoadItems.Contains(SnapLoadItems.JobInfo) AndAlso _
                            (OldDBVersion >= VERS_JOB_INFO)) Then
                            If (ValidLoad AndAlso Not (ImportTableData("JOBINFO"))) Then
                                ValidLoad = False
                                ErrorMsg = "UpgradeDatabase : Upgrade of JOBINFO failed"
                            End If
                            If (ValidLoad AndAlso Not (ImportTableData("JOBNOTES"))) Then
                                ValidLoad = False
                                ErrorMsg = "UpgradeDatabase : Upgrade of JOBNOTES failed"
                            End If
                            If (ValidLoad AndAlso Not (ImportTableData("JOBCONTACTS"))) Then
                                ValidLoad = False
                                ErrorMsg = "UpgradeDatabase : Upgrade of JOBCONTACTS failed"
                            End If
                        End If
                    End If

                    ' Connections are closed before the copy, so OldDBPath and the temp file are
                    ' no longer open through them when the copy runs.
                    CloseConnections()

                    '*** OVERWRITE THE OLD DATABASE WITH THE NEW FILE ***
                    If (ValidLoad) Then
                        ' OldDBPath is replaced only when every selected import succeeded and the
                        ' default version matched.
                        If (CopyFile(sSysTempFileNew, OldDBPath)) Then
                            Result = True
                        Else
                            ErrorMsg = "UpgradeDatabase : Unable to overwrite current database"
                        End If
                    End If
                End If
            End If

            ' ErrorMsg never leaves this method; writing it to Trace is its only use.
            If (Len(ErrorMsg) > 0) Then
                Trace.WriteLine(ErrorMsg)
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Connections and the temp file are released on every path, including after an
            ' exception or an early check failure.
            CloseConnections()

            Try
                If (Len(sSysTempFileNew) > 0) Then
                    RemoveFile(sSysTempFileNew)
                End If
            Catch ex2 As Exception
                Trace.WriteLine(ex2.ToString)
            End Try

        End Try
    End Function

    '***********************************************************************************
    '* Name: FinalizeLoadedSnapshot
    '* Abstract: This method cleans up the database by performing various actions. This
    '*           usually involves version-specific operations that would be too difficult
    '*           (if not impossible) to accomplish with a basic table dump
    '* Inputs: ConnectString : The OLE connection string to the database
    '*         OldDBVersion : The version of the loaded snapshot
    '* Outputs: ErrorMsg : Optional error message string
    '* Return: True if successful, False if failed
    '***********************************************************************************
    Private Function FinalizeLoadedSnapshot(ByVal ConnectString As String, ByVal OldDBVersion As Int32, _
                                            ByRef ErrorMsg As String) As Boolean
        'STACK : clsImportDB.LoadSnapShot() --> clsImportDB.FinalizeLoadedSnapshot()
        Dim dbAccess As VoipDataAccess.BaseAccess = Nothing
        ' Runs fix-ups on the finished working file through a BaseAccess object, in this order:
        ' DBVersion_WriteToolVersion, SIPChannels_Clean, CodeList_DeleteExcluded,
        ' CodeList_SetParentTypes, StaticCache_SetParentTypes, and for some versions
        ' Relays_PerformRelayCtlReset. Each step runs only while Result is still True. Only the
        ' first two failures set ErrorMsg; later ones return False with it empty, and LoadSnapshot
        ' supplies its own message for that case.
        Dim Result As Boolean

        Try
            Result = True
            ErrorMsg = ""
            ' A new connection is built from the connection string because LoadSnapshot has
            ' already closed dbConnNew. DEVINFO is handed to the access object along with two
            ' False flags.
            dbAccess = New VoipDataAccess.BaseAccess(ConnectString, DEVINFO, False, False)
            If (Not (dbAccess.Connect())) Then
                'UNABLE TO CONNECT TO DB
                Result = False
                ' When the connection fails, Result is False, so every later step is skipped and
                ' only the dispose code runs.
                ErrorMsg = "Unable to initialize connection for finalization"
                'PROCEED TO FINALLY BLOCK

            ElseIf (Not (dbAccess.DBVersion_WriteToolVersion(WhoAmIVersion))) Then
                'UNABLE TO UPDATE VERSION INFO
                Result = False
                ' The tool version is written before any data clean-up, so a file whose version
                ' stamp could not be written is never finalized further.
                ErrorMsg = "Unable to properly finalize version information"
                'PROCEED TO FINALLY BLOCK
            End If

            'CLEAR OUT ANY PRE-EXISTING SIPENABLE VALUES
            If ((Result) AndAlso (Not (dbAccess.SIPChannels_Clean()))) Then
                ' The SIP, code list and static cache steps add no message of their own; the
                ' caller reports a generic finalize failure.
                Result = False
                'PROCEED TO FINALLY BLOCK
            End If

            'DELETE ANY UNWANTED CODELISTS
            If ((Result) AndAlso (Not (dbAccess.CodeList_DeleteExcluded()))) Then
                Result = False
                'PROCEED TO FINALLY BLOCK
            End If

            'SET PARENT TYPES OF CODELISTS
            If ((Result) AndAlso (Not (dbAccess.CodeList_SetParentTypes()))) Then
                Result = False
                'PROCEED TO FINALLY BLOCK
            End If

            'SET PARENT TYPES OF STATICCACHE
            If ((Result) AndAlso (Not (dbAccess.StaticCache_SetParentTypes()))) Then
                Result = False
                'PROCEED TO FINALLY BLOCK
            End If

            'PERFORM RELAY CTL RESET
            If ((Result) AndAlso (OldDBVersion >= VERS_RELAY_CTL) _
                            AndAlso (OldDBVersion < VERS_RELAY_CTL_RESET)) Then
                ' The relay control reset applies only to snapshots from VERS_RELAY_CTL up to, but
                ' not including, VERS_RELAY_CTL_RESET. Example: version 60 is reset; versions 30
                ' and 84 are not.
                If (Not (dbAccess.Relays_PerformRelayCtlReset())) Then
                    Result = False
                    'PROCEED TO FINALLY BLOCK
                End If
            End If

            'Disconnect from DB and release reference
            dbAccess.Dispose()
            ' Clearing the variable after disposing keeps the Finally block from disposing the
            ' same object a second time.
            dbAccess = Nothing

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Reached with a live object only when an exception skipped the normal dispose above.
            If (dbAccess IsNot Nothing) Then
                dbAccess.Dispose()
                dbAccess = Nothing
            End If

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportTableData
    '* Abstract: This method performs a generic copy of the information from one
    '*           table in a database to one in another.  Only non-null fields are copied
    '* Inputs: TableName : The name of the table
    '* Outputs: TableName : The name of the table that was imported
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportTableData(ByVal TableName As String) As Boolean
        ' Plain copy with no MAC filtering, for tables whose rows are not tied to a dropped device
        ' or have no MacNum column.
        Try
            Return ImportTableData(TableName, False, Nothing)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

        '***********************************************************************************
        '* Name: ImportTableData (overloaded)
        '* Abstract: This method is the main worker method for performed generic table
        '*           copies.
        '* Inputs: TableName : The name of the table
        '*         CheckDropMacs : Flag indicating that the caller wants to skip the rows
        '*                         that have a MAC value in the drop Macs list
        '*         DropMacs : The list of MAC addresses to be dropped
        '* Return: True is successful, False if failed
        '***********************************************************************************
    Private Function ImportTableData(ByVal TableName As String, _
                                    ByVal CheckDropMacs As Boolean, _
                                    ByVal DropMacs As HashSet(Of String)) _
                                    As Boolean

        ' Copies every row of TableName from dbConnOld to the table of the same name in dbConnNew,
        ' using one DataSet that holds a filled source table and an empty target table. Rows move
        ' as whole ItemArrays, so columns are matched by position and both databases need the
        ' table with the same column order; there is no version handling. An empty source writes
        ' nothing and still returns True. Any failure, including a missing table in either file,
        ' returns False.
        Try
            Dim bDropRow As Boolean
            Dim dbRowNew As DataRow
            Dim dbRowOld As DataRow
            Dim dbData As DataSet
            Dim dbDataAdapt As OleDb.OleDbDataAdapter
            Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
            Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
            Dim i As Integer
            Dim NumRows As Int32
            Dim OldName As String
            Dim NewName As String
            Dim sCmd As String

            '*** INITIALIZE CONVERSION ***
            OldName = "TableOld"
            NewName = "TableNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM " & TableName
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            ' Row count of the source only; the target's existing rows are never loaded, so they
            ' are neither compared nor removed.
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                ' The target adapter runs the same SELECT against the new file but loads only its
                ' schema, so every row added afterwards is in the Added state and becomes an
                ' INSERT.
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*****************************************************************
                '*** IMPORT THE TABLE DATA FROM OLD TO NEW DB (IF SPECIFIED)   ***
                '*****************************************************************
                For i = 0 To (NumRows - 1)
                    bDropRow = False
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '********************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (LSS) ***
                    '********************************************
                    If (CheckDropMacs) Then
                        ' Rows are tested only when the caller asks for it. DoDropRow reads
                        ' MacNum, so callers pass True only for tables that have that column.
                        bDropRow = DoDropRow(dbRowOld, DropMacs)
                    End If

                    If (Not (bDropRow)) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        ' ItemArray copies the values in column order, key columns included,
                        ' without checking column names.
                        dbRowNew.ItemArray = dbRowOld.ItemArray
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '***************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '***************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                ' The command builder derives the INSERT from the target adapter's SELECT; Update
                ' then inserts each added row into the new file.
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbDataAdapt2.Dispose()
                dbCmdBuilder = Nothing
                dbDataAdapt2 = Nothing
            End If

            'FINALIZE
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            ' Also reached for an empty source table, which counts as a successful copy of
            ' nothing.
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportBoxes
    '* Abstract: This method imports the data from the BOXES table. It is the main
    '*           table that the other table (PROPERTIES) depend on.  This is used to
    '*           to "synthesize" that data for an old-format snapshot file, or used to
    '*           create the PROPERTIES data when converting a VIP-102B LSS database
    '*           to support the new unified configuration
    '* Inputs: OldDBVersion : The version number of the input table
    '* Outputs: DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportBoxes(ByVal OldDBVersion As Int32, ByRef DropMacs As HashSet(Of String)) As Boolean
        ' Copies the device table, which the other per-device tables depend on. Devices whose
        ' DEVINFO type is flagged LSSDevice are left out and their MACs returned in DropMacs for
        ' the later imports. Fields missing from old versions get fallbacks. For snapshots below
        ' VERS_BOX_PROPS a PROPERTIES row with fixed defaults is built for each kept device.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbRowProps As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter = Nothing
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter = Nothing
        Dim dbDataAdapt3 As OleDb.OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim bDropRow As Boolean
        Dim NumRows As Int32
        Dim sMacNum As String
        Dim nType As Int32
        Dim vMajor As Int32
        Dim vMinor As Int32
        Dim Model As String
        Dim ScanState As Int32
        Dim SeparateHost As Boolean
        Dim TempZone As Int32
        Dim NoProperties As Boolean
        Dim OldName As String
        Dim NewName As String
        Dim PropName As String
        Dim sCmd As String

        ' DropMacs is ByRef and is replaced with a new set before anything else, so whatever the
        ' caller passed is discarded. If an exception occurs, the partly filled set reaches the
        ' caller along with False.
        Try
            '***********************************************
            '* vvv INITIALIZE DROPPED ITEM VARIABLES vvv
            '***********************************************
            DropMacs = New HashSet(Of String)

            '***********************************************
            '* vvv INITIALIZE CONVERSION VARIABLES vvv
            '***********************************************
            NoProperties = False

            '*********************************************
            '* Set flag based on old version
            '*********************************************
            If (OldDBVersion < VERS_BOX_PROPS) Then
                'PROPERTIES FIELDS DON'T EXIST IN VERSIONS < 8
                NoProperties = True
            End If

            '*** INITIALIZE CONVERSION ***
            OldName = "BoxesOld"
            NewName = "BoxesNew"
            ' The table name used in the DataSet must match the database table, because the
            ' PROPERTIES adapter's INSERT is built from its own SELECT and Update is pointed at
            ' this name.
            PropName = "PROPERTIES"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM BOXES ORDER BY MacNum"
            ' Boxes are read in MacNum order, so kept boxes, and any property rows built for them,
            ' are added in MAC order.
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                ' Only the schema of the new BOXES table is loaded; no rows are read, so every row
                ' added is inserted.
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '********************************************
                '* vvv INITIALIZE ADAPTER FOR PROPERTIES vvv
                '********************************************
                If (NoProperties) Then
                    '*** Setup DB fetch command ***
                    sCmd = "SELECT * FROM PROPERTIES WHERE 1=2"
                    ' The WHERE 1=2 query returns no rows. It exists so FillSchema can give the
                    ' PROPERTIES table its shape and the adapter can later build an INSERT for it.
                    dbDataAdapt3 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                    dbDataAdapt3.FillSchema(dbData, SchemaType.Source, PropName)
                End If

                '****************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB  ***
                '  ***************************************
                For i = 0 To (NumRows - 1)
                    bDropRow = False
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*****************************************
                    '* vvv Read CRITICAL DATA INTO MEMORY vvv
                    '*****************************************
                    sMacNum = CStr(dbRowOld("MacNum"))
                    ' Type, firmware revision and scan state are read first because the drop test
                    ' and the fallbacks below depend on them. A null in any of these columns
                    ' throws and fails the whole import.
                    nType = CType(dbRowOld("DevType"), Int32)
                    vMajor = CType(dbRowOld("SoftwareMajor"), Int32)
                    vMinor = CType(dbRowOld("SoftwareMinor"), Int32)
                    ScanState = CType(dbRowOld("ScanState"), Int32)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (DEVINFO(nType).LSSDevice) Then
                        ' Dropping depends on the device type alone. The MAC goes into DropMacs,
                        ' so that device's rows in every later table are skipped too.
                        bDropRow = True
                        DropMacs.Add(sMacNum)
                    End If

                    If (Not (bDropRow)) Then
                        '***************************************
                        '* Setup the row for the Device Table
                        '***************************************
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = sMacNum
                        ' WasVerified always starts False for an imported box, whatever the
                        ' snapshot held.
                        dbRowNew("WasVerified") = False
                        dbRowNew("IPAddress") = dbRowOld("IPAddress")
                        dbRowNew("BoxName") = dbRowOld("BoxName")
                        dbRowNew("DevType") = dbRowOld("DevType")
                        dbRowNew("Channels") = dbRowOld("Channels")
                        dbRowNew("Inputs") = dbRowOld("Inputs")
                        dbRowNew("Relays") = dbRowOld("Relays")
                        dbRowNew("SoftwareMajor") = dbRowOld("SoftwareMajor")
                        dbRowNew("SoftwareMinor") = dbRowOld("SoftwareMinor")
                        dbRowNew("ToolVersMajor") = dbRowOld("ToolVersMajor")
                        dbRowNew("ToolVersMinor") = dbRowOld("ToolVersMinor")
                        dbRowNew("ScanState") = dbRowOld("ScanState")
                        dbRowNew("UpdateRequired") = dbRowOld("UpdateRequired")
                        dbRowNew("ResetRequired") = dbRowOld("ResetRequired")
                        dbRowNew("lastupdatename") = dbRowOld("lastupdatename")
                        dbRowNew("lastupdatetime") = dbRowOld("lastupdatetime")
                        dbRowNew("dialcodelength") = dbRowOld("dialcodelength")
                        dbRowNew("StartupRev") = dbRowOld("StartupRev")

                        '***********************************
                        '* Strip "VIP-" from model number
                        '***********************************
                        Model = CStr(dbRowOld("Model"))
                        ' Only a prefix at the very start is removed. InStr returns 1 only there,
                        ' and Mid keeps everything from the fifth character on; a model without
                        ' the prefix is stored unchanged.
                        If (InStr(Model, "VIP-") = 1) Then
                            Model = Mid(Model, Len("VIP-") + 1)
                        End If
                        dbRowNew("Model") = Model

                        '*********************************************************************
                        '* vvv STORE FIELDS NOT AVAILABLE IN PRE-VERSION 8 backup files vvv
                        '*********************************************************************
                        If (OldDBVersion >= VERS_DOMAINNAME) Then
                            ' The domain name written here can still be cleared further down if
                            ' the box ends up without a host name.
                            dbRowNew("DomainName") = dbRowOld("DomainName")
                        Else
                            dbRowNew("DomainName") = ""
                        End If

                        If (OldDBVersion >= VERS_JUSTSCANNED) Then
                            dbRowNew("JustScanned") = dbRowOld("JustScanned")
                        Else
                            dbRowNew("JustScanned") = False
                        End If

                        If (OldDBVersion >= VERS_HOSTNAME) Then
                            dbRowNew("HostName") = dbRowOld("HostName")
                        Else
                            '***********************************************
                            '* Use the BoxName and DomainName for HostName
                            '***********************************************
                            SeparateHost = DEVINFO(nType).SeparateHost.HasFeature(vMajor, vMinor)
                            ' Old snapshots have no HostName column, so one is derived. Devices
                            ' whose firmware revision has the SeparateHost feature get an empty
                            ' host name; others reuse their box name. The feature test uses the
                            ' major and minor revision read above.
                            If (SeparateHost) Then
                                '*** BoxNames cannot be a host name ***
                                dbRowNew("HostName") = ""
                            Else
                                '****************************************************
                                '*** This device type CAN have a Host Name, so  ***
                                '*** use the original BoxName as the Host Name  ***
                                '****************************************************
                                dbRowNew("HostName") = dbRowOld("BoxName")
                            End If
                        End If

                        ' Runs after both branches, so a domain name never survives without a host
                        ' name, whether the host name was copied or derived.
                        If (Len(dbRowNew("HostName")) = 0) Then
                            dbRowNew("DomainName") = ""
                        End If

                        ' Snapshots below VERS_WAS_REPLACED have no replacement flag, so boxes
                        ' start as not replaced.
                        If (OldDBVersion >= VERS_WAS_REPLACED) Then
                            dbRowNew("WasReplaced") = dbRowOld("WasReplaced")
                        Else
                            dbRowNew("WasReplaced") = False
                        End If

                        If (OldDBVersion >= VERS_REPLACE_REVS) Then
                            dbRowNew("ReplaceMajor") = dbRowOld("ReplaceMajor")
                            dbRowNew("ReplaceMinor") = dbRowOld("ReplaceMinor")
                            dbRowNew("ReplaceStartup") = dbRowOld("ReplaceStartup")
                        Else
                            ' Below VERS_REPLACE_REVS the replacement revision fields are seeded
                            ' from the box's current software and startup revisions.
                            dbRowNew("ReplaceMajor") = dbRowOld("SoftwareMajor")
                            dbRowNew("ReplaceMinor") = dbRowOld("SoftwareMinor")
                            dbRowNew("ReplaceStartup") = dbRowOld("StartupRev")
                        End If

                        ' Firmware suggestion defaults to False below VERS_FIRM_SUGGEST.
                        If (OldDBVersion >= VERS_FIRM_SUGGEST) Then
                            dbRowNew("FirmSuggest") = dbRowOld("FirmSuggest")
                        Else
                            dbRowNew("FirmSuggest") = False
                        End If

                        If ((OldDBVersion >= VERS_SECURE) And (0 <> 0)) Then
                            dbRowNew("SecureStamp") = dbRowOld("SecureStamp")
                        Else
                            dbRowNew("SecureStamp") = ""
                        End If


                        ' Platform revision and tag are blank for snapshots that predate them.
                        If (OldDBVersion >= VERS_PLATFORM_REV) Then
                            dbRowNew("PlatformRev") = dbRowOld("PlatformRev")
                        Else
                            dbRowNew("PlatformRev") = ""
                        End If

                        ' UseDefaults is False for boxes from snapshots below VERS_USE_DEFAULTS.
                        If (OldDBVersion >= VERS_USE_DEFAULTS) Then
                            dbRowNew("UseDefaults") = dbRowOld("UseDefaults")
                        Else
                            dbRowNew("UseDefaults") = False
                        End If

                        If (OldDBVersion >= VERS_BUILD_REVS) Then
                            dbRowNew("SoftwareBuild") = dbRowOld("SoftwareBuild")
                            dbRowNew("ReplaceBuild") = dbRowOld("ReplaceBuild")
                        Else
                            ' Build numbers are absent below VERS_BUILD_REVS and are set to 0 for
                            ' both the current and replacement firmware.
                            dbRowNew("SoftwareBuild") = 0
                            dbRowNew("ReplaceBuild") = 0
                        End If

                        If (OldDBVersion >= VERS_INPUT_CONFIG) Then
                            dbRowNew("InputConfig") = dbRowOld("InputConfig")
                        Else
                            ' Older snapshots get the Unknown input configuration value instead of
                            ' a guessed one.
                            dbRowNew("InputConfig") = DeviceEnums.InputConfigs.Unknown
                        End If

                        If (OldDBVersion >= VERS_PLATFORM_TAG) Then
                            dbRowNew("PlatformTag") = dbRowOld("PlatformTag")
                        Else
                            dbRowNew("PlatformTag") = ""
                        End If

                        If (OldDBVersion >= VERS_ONE_WAY_FLAG) Then
                            dbRowNew("OneWayFlag") = dbRowOld("OneWayFlag")
                        Else
                            dbRowNew("OneWayFlag") = False
                        End If

                        If (OldDBVersion >= VERS_USE_SECURE) Then
                            dbRowNew("UseSecure") = dbRowOld("UseSecure")
                        Else
                            ' For snapshots below VERS_USE_SECURE the flag is derived. ScanState
                            ' 10 forces False; otherwise it is True only for device types whose
                            ' DEVINFO entry reports AlwaysSecureComm.
                            If (ScanState = 10) Then
                                '****************************
                                '* Unsecure device in // scan
                                '****************************
                                dbRowNew("UseSecure") = False
                            ElseIf (DEVINFO(nType).AlwaysSecureComm()) Then
                                '****************************
                                '* New secure device in // scan
                                '****************************
                                dbRowNew("UseSecure") = True
                            Else
                                '*********************************************
                                '* Existing device, still communicating unsecure
                                '*********************************************
                                dbRowNew("UseSecure") = False
                            End If
                        End If

                        '***********************************************************
                        '* vvv Default is NOT ASKED if insecure comm NOT allowed
                        '***********************************************************
                        dbRowNew("AskedUnsecure") = False

                        ' Flasher counts are 0 below VERS_FLASHERS. The AskedUnsecure line above
                        ' sets that field to False for every box regardless of version.
                        If (OldDBVersion >= VERS_FLASHERS) Then
                            dbRowNew("Flashers") = dbRowOld("Flashers")
                        Else
                            dbRowNew("Flashers") = 0
                        End If

                        '====================================================
                        'Only create this row if actually going to be used
                        '====================================================

                        dbData.Tables(NewName).Rows.Add(dbRowNew)

                        '**************************************************************************
                        '* vvv CONVERT TABLES IF NO PROPERTIES EXISTED (VERSION 7 OR EARLIER) vvv
                        '**************************************************************************
                        If (NoProperties) Then

                            '*******************************************************************************
                            '* vvv LOAD BoxTimeZone into work variable and convert to minutes-offset vvv
                            '*******************************************************************************

                            TempZone = CType(dbRowOld("boxtimezone"), Int32)

                            ' One PROPERTIES row per kept box is built only for snapshots below
                            ' VERS_BOX_PROPS, since those have no PROPERTIES table. Log level and
                            ' time zone come from the old BOXES row; every other field takes a
                            ' fixed default.
                            dbRowProps = dbData.Tables(PropName).NewRow()
                            dbRowProps("MacNum") = sMacNum
                            dbRowProps("LogLevel") = dbRowOld("loglevel")
                            dbRowProps("BoxTimeZone") = TempZone
                            ' The stored offset is the mapped zone value times 60. For example, a
                            ' mapped value of -5 is stored as -300.
                            dbRowProps("TimeOffset") = DeviceInfo.MapVIPTimeZoneToOffset(TempZone) * 60
                            dbRowProps("UseDST") = True
                            dbRowProps("PreDelay") = 500
                            dbRowProps("PostDelay") = 250
                            dbRowProps("DoorTime") = 5
                            dbRowProps("HoldTime") = 10
                            dbRowProps("Threshold") = 1500
                            dbRowProps("XmtDelay") = 10
                            dbRowProps("SIPTrunk") = False
                            dbRowProps("Fmt24Hour") = False
                            dbRowProps("RelayCtl") = 0 'MANUAL
                            dbRowProps("SIPActive") = True
                            dbRowProps("GMCastActive") = True
                            dbData.Tables(PropName).Rows.Add(dbRowProps)
                        End If
                    End If

                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                ' Box rows are inserted before the built PROPERTIES rows, so each property row is
                ' written after the box with the same MacNum.
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '*****************************************
                '*** SAVE PROPERTY ROWS IN NEW DATAFILE ***
                '*****************************************
                If (NoProperties) Then
                    ' dbDataAdapt3 exists only when NoProperties is True, so the same flag guards
                    ' its use here.
                    dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt3)
                    dbDataAdapt3.InsertCommand = dbCmdBuilder.GetInsertCommand()
                    dbDataAdapt3.Update(dbData, PropName)
                    dbCmdBuilder.Dispose()
                    dbCmdBuilder = Nothing
                End If

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            ' True even when every box was dropped, in which case only DropMacs carries
            ' information.
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportBoxList
    '* Abstract: This method copies the BOXLIST table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the table in the old database
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportBoxList(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies the full box list, whose rows link a device in MacNum to another device in
        ' ItemMac. A row is dropped when either MAC is in DropMacs. IPAddr is blank for snapshots
        ' before VERS_BOXLIST_IP.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim bDropRow As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sItemMac As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "BoxListOld"
            NewName = "BoxListNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM BOXLIST"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '****************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB  ***
                '  ***************************************
                For i = 0 To (NumRows - 1)
                    bDropRow = False
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If ((DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0)) Then
                        ' DoDropRow tests MacNum first, and ItemMac is read only when that test
                        ' passes. A null ItemMac would throw and fail the import.
                        If (DoDropRow(dbRowOld, DropMacs)) Then
                            'DROP DEVICE ITEM FIRST (MAC NUM)
                            bDropRow = True
                        Else
                            'DROP RELATED ITEM SECOND (ITEM MAC)
                            sItemMac = CStr(dbRowOld("ItemMac"))
                            If (DropMacs.Contains(sItemMac)) Then
                                bDropRow = True
                            End If
                        End If
                    End If

                    If (Not (bDropRow)) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("ItemMac") = dbRowOld("ItemMac")
                        dbRowNew("BoxName") = dbRowOld("BoxName")
                        dbRowNew("DevType") = dbRowOld("DevType")
                        dbRowNew("Channels") = dbRowOld("Channels")
                        dbRowNew("SoftwareMajor") = dbRowOld("SoftwareMajor")
                        dbRowNew("SoftwareMinor") = dbRowOld("SoftwareMinor")

                        '*********************************************************************
                        '* vvv STORE FIELDS NOT AVAILABLE IN PRE-VERSION 32 backup files vvv
                        '*********************************************************************
                        If (OldDBVersion >= VERS_BOXLIST_IP) Then
                            ' Box list IP addresses exist from VERS_BOXLIST_IP on; older rows get
                            ' an empty string.
                            dbRowNew("IPAddr") = dbRowOld("IPAddr")
                        Else
                            dbRowNew("IPAddr") = ""
                        End If
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportChannels
    '* Abstract: This method copies the CHANNELS table from one version of a database
    '*           to another.  Conversions include the replacment of NULL values for
    '*           fields added since the original version
    '* Inputs: OldDBVersion : The version number of the table in the old database
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportChannels(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies channel rows ordered by MacNum and Channel, skipping dropped devices, and fills
        ' every column the source version lacks with a fixed fallback. Example: a version 30
        ' snapshot keeps its privacy tone, description, DND and ringback values, but gets AuxInput
        ' False, zero timers, Supervised False and OneWayFlag False.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim bDropRow As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "ChannelsOld"
            NewName = "ChannelsNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM CHANNELS ORDER BY MacNum, Channel"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*****************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB***
                '*****************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    bDropRow = DoDropRow(dbRowOld, DropMacs)
                    ' DoDropRow is called unconditionally here; with an empty drop set it returns
                    ' False at once.
                    If (Not (bDropRow)) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("Channel") = dbRowOld("Channel")
                        dbRowNew("dialcode") = dbRowOld("dialcode")
                        dbRowNew("autodestination") = dbRowOld("autodestination")
                        dbRowNew("cidname") = dbRowOld("cidname")
                        dbRowNew("cidnumber") = dbRowOld("cidnumber")
                        dbRowNew("codectype") = dbRowOld("codectype")
                        dbRowNew("fwdbusy") = dbRowOld("fwdbusy")
                        dbRowNew("fwdnoanswer") = dbRowOld("fwdnoanswer")
                        dbRowNew("numrings") = dbRowOld("numrings")
                        dbRowNew("vox") = dbRowOld("vox")
                        dbRowNew("recvol") = dbRowOld("recvol")
                        dbRowNew("xmtvol") = dbRowOld("xmtvol")

                        '*********************************************************************
                        '* vvv STORE FIELDS NOT AVAILABLE IN PRE-VERSION 8 backup files vvv
                        '*********************************************************************
                        If (OldDBVersion >= VERS_PRIVACY_TONE) Then
                            dbRowNew("privacytone") = dbRowOld("privacytone")
                        Else
                            ' Privacy tone is True and the description blank for snapshots below
                            ' version 8.
                            dbRowNew("privacytone") = True
                        End If

                        If (OldDBVersion >= VERS_CHANNEL_DESC) Then
                            dbRowNew("Description") = dbRowOld("Description")
                        Else
                            dbRowNew("Description") = ""
                        End If

                        If (OldDBVersion >= VERS_DND_OVERRIDE) Then
                            dbRowNew("dndoverride") = dbRowOld("dndoverride")
                        Else
                            ' The DND override falls back to 40 below VERS_DND_OVERRIDE.
                            dbRowNew("dndoverride") = 40
                        End If

                        If (OldDBVersion >= VERS_CHNL_PREANNOUNCE) Then
                            dbRowNew("PreAnnounce") = dbRowOld("PreAnnounce")
                        Else
                            dbRowNew("PreAnnounce") = True
                        End If

                        ' The secondary auto destination is blank below VERS_SEC_AUTO_DEST,
                        ' matching how the primary one is copied unchanged.
                        If (OldDBVersion >= VERS_SEC_AUTO_DEST) Then
                            dbRowNew("secautodestination") = dbRowOld("secautodestination")
                        Else
                            dbRowNew("secautodestination") = ""
                        End If

                        If (OldDBVersion >= VERS_RINGBACK_TONE) Then
                            dbRowNew("RingbackTone") = dbRowOld("RingbackTone")
                        Else
                            dbRowNew("RingbackTone") = True
                        End If

                        If (OldDBVersion >= VERS_INCOMPLETE_MSG) Then
                            dbRowNew("IncompleteMsg") = dbRowOld("IncompleteMsg")
                        Else
                            dbRowNew("IncompleteMsg") = False
                        End If

                        If (OldDBVersion >= VERS_AUX_INPUT) Then
                            dbRowNew("AuxInput") = dbRowOld("AuxInput")
                        Else
                            dbRowNew("AuxInput") = False
                        End If

                        ' Idle timeout and call timer both arrive at VERS_CHANNEL_TIMERS and are 0
                        ' before it.
                        If (OldDBVersion >= VERS_CHANNEL_TIMERS) Then
                            dbRowNew("IdleTimeout") = dbRowOld("IdleTimeout")
                            dbRowNew("CallTimer") = dbRowOld("CallTimer")
                        Else
                            dbRowNew("IdleTimeout") = 0
                            dbRowNew("CallTimer") = 0
                        End If

                        If (OldDBVersion >= VERS_SERIAL_FIELDS) Then
                            dbRowNew("Supervised") = dbRowOld("Supervised")
                        Else
                            dbRowNew("Supervised") = False
                        End If

                        If (OldDBVersion >= VERS_ONE_WAY_FLAG) Then
                            dbRowNew("OneWayFlag") = dbRowOld("OneWayFlag")
                        Else
                            dbRowNew("OneWayFlag") = False
                        End If

                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportCodeList
    '* Abstract: This method copies the CODELIST table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The current database version
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportCodeList(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies CODELIST rows. A row is dropped when its ItemMac is a dropped device and, from
        ' VERS_CODE_LIST_MERGE on, when its MacNum is one. Below that version the MacNum column is
        ' neither read nor tested, and every row is written with the all-zero MacNum.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim bDropRow As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sItemMac As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "CodeListOld"
            NewName = "CodeListNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM CODELIST"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '********************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB   ***
                '*********************************************
                For i = 0 To (NumRows - 1)
                    bDropRow = False
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If ((DropMacs IsNot Nothing) AndAlso _
                        (DropMacs.Count > 0)) Then
                        If (Not (bDropRow) AndAlso (OldDBVersion >= VERS_CODE_LIST_MERGE)) Then
                            bDropRow = DoDropRow(dbRowOld, DropMacs)
                        End If
                        If (Not (bDropRow)) Then
                            ' ItemMac is checked for every version, so entries pointing at a
                            ' dropped device are removed even from pre-merge lists.
                            sItemMac = CStr(dbRowOld("ItemMac"))
                            If (DropMacs.Contains(sItemMac)) Then
                                bDropRow = True
                            End If
                        End If
                    End If

                    If (Not (bDropRow)) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        ' Pre-merge rows are written with the all-zero MacNum instead of copying a
                        ' value from the source.
                        If (OldDBVersion >= VERS_CODE_LIST_MERGE) Then
                            dbRowNew("MacNum") = dbRowOld("MacNum")
                        Else
                            dbRowNew("MacNum") = "00-00-00-00-00-00"
                        End If
                        dbRowNew("ItemMac") = dbRowOld("ItemMac")
                        dbRowNew("ItemIndex") = dbRowOld("ItemIndex")
                        dbRowNew("ItemType") = dbRowOld("ItemType")
                        dbRowNew("DevType") = dbRowOld("DevType")
                        dbRowNew("DialCode") = dbRowOld("DialCode")
                        dbRowNew("Description") = dbRowOld("Description")
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportCodeListEntry
    '* Abstract: This method copies the CODELISTENTRY table from one version of a data
    '*           base to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportCodeListEntry(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) _
        As Boolean
        ' Reads the separate CODELISTENTRY table of pre-merge snapshots and appends its rows to
        ' CODELIST in the new database, so after the load both kinds of row share one table.
        ' LoadSnapshot calls it only for versions from VERS_CODE_LIST up to VERS_CODE_LIST_MERGE,
        ' after ImportCodeList has written its rows.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim bDropRow As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sItemMac As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "CodeListOld"
            NewName = "CodeListNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM CODELISTENTRY"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                ' The target adapter selects from CODELIST, not CODELISTENTRY, so the rows go into
                ' the merged table.
                sCmd = "SELECT * FROM CODELIST"
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '********************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB   ***
                '*********************************************
                For i = 0 To (NumRows - 1)
                    bDropRow = False
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If ((DropMacs IsNot Nothing) AndAlso _
                        (DropMacs.Count > 0)) Then
                        'DROP DEVICE ITEM FIRST (MAC NUM)
                        bDropRow = DoDropRow(dbRowOld, DropMacs)
                        ' Unlike ImportCodeList, MacNum is tested for every version here, then
                        ' ItemMac.
                        If (Not (bDropRow)) Then
                            'DROP RELATED ITEM SECOND (ITEM MAC)
                            sItemMac = CStr(dbRowOld("ItemMac"))
                            If (DropMacs.Contains(sItemMac)) Then
                                bDropRow = True
                            End If
                        End If
                    End If

                    If (Not (bDropRow)) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        ' MacNum is copied from the entry row as is, while ImportCodeList writes
                        ' the all-zero MacNum for the same versions.
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("ItemMac") = dbRowOld("ItemMac")
                        dbRowNew("ItemIndex") = dbRowOld("ItemIndex")
                        dbRowNew("ItemType") = dbRowOld("ItemType")
                        dbRowNew("DevType") = dbRowOld("DevType")
                        dbRowNew("DialCode") = dbRowOld("DialCode")
                        dbRowNew("Description") = dbRowOld("Description")
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportGroupsNEW
    '* Abstract: This method copies the GROUPS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The current database version
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '*         ScopedOnly : True if only overridden groups definitions should be loaded
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportGroupsNEW(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String), _
                                     ByVal ScopedOnly As Boolean) As Boolean
        ' Copies redesigned GROUPS rows ordered by MacNum and GroupID, skipping dropped devices.
        ' When ScopedOnly is True, only rows with the all-zero MacNum and a ScopeID above zero are
        ' kept; otherwise every remaining row is kept. ScopeID is read from VERS_SCOPE_VALUES on
        ' and is 0 before, so a scope-only load of an older snapshot keeps no groups.
        Dim bKeepRow As Boolean
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sMac As String
        Dim ScopeID As Integer
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "GroupsOld"
            NewName = "GroupsNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM GROUPS ORDER BY MacNum, GroupID"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '****************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB  ***
                '****************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        bKeepRow = False
                        sMac = CType(dbRowOld("MacNum"), String)

                        '*****************************
                        '* vvv GET ScopeID if OK vvv
                        '*****************************
                        If (OldDBVersion >= VERS_SCOPE_VALUES) Then
                            ' The ScopeID column is read only from the version at which it exists;
                            ' a null value throws and fails the import.
                            ScopeID = CType(dbRowOld("ScopeID"), Integer)
                        Else
                            ScopeID = 0
                        End If

                        '***************************
                        '* vvv APPLY ScopeID FILTER vvv
                        '***************************
                        If (ScopedOnly) Then
                            ' Example: the all-zero MacNum with ScopeID 3 is kept, the same MacNum
                            ' with ScopeID 0 is not, and a row with any other MacNum is not.
                            If ((sMac = "00-00-00-00-00-00") And (ScopeID > 0)) Then
                                bKeepRow = True
                            End If
                        Else
                            bKeepRow = True
                        End If

                        If (bKeepRow) Then
                            dbRowNew = dbData.Tables(NewName).NewRow()
                            dbRowNew("MacNum") = sMac
                            dbRowNew("GroupID") = dbRowOld("GroupID")
                            dbRowNew("Priority") = dbRowOld("Priority")
                            dbRowNew("GroupName") = dbRowOld("GroupName")
                            dbRowNew("MulticastAddr") = dbRowOld("MulticastAddr")
                            dbRowNew("MulticastPort") = dbRowOld("MulticastPort")
                            ' The locally computed ScopeID is written, so rows from older
                            ' snapshots store 0.
                            dbRowNew("ScopeID") = ScopeID
                            dbData.Tables(NewName).Rows.Add(dbRowNew)
                        End If
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbDataAdapt2.Dispose()
                dbCmdBuilder = Nothing
                dbDataAdapt2 = Nothing
            End If

            '****************
            '* FINALIZE
            '****************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportGroupsOLD
    '* Abstract: This method copies the GROUPS and GROUPMEMLIST tables from one version 
    '            of a database to another.
    '  Inputs
    '*  OldDBVersion : The version number of the input table
    '*  DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportGroupsOLD(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Converts pre-redesign groups, stored as one row per box and group with a packed member
        ' string, into the redesigned layout. The first row for a GroupID becomes a shared row
        ' with the all-zero MacNum. A later row for the same GroupID gets its own row under its
        ' box's MAC only when its priority, multicast values, scope or name differ. Each kept
        ' row's GroupData is expanded into GROUPMEMLIST rows with ItemMac set to the box's MAC.
        Dim dbRowNew As DataRow
        Dim dbRowMem As DataRow
        Dim dbRowOld As DataRow
        Dim sBitMap As String
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbDataAdapt3 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim dbCmd As OleDb.OleDbCommand
        Dim NewGroup As DbGroup
        Dim ChangeGroup As DbGroup
        Dim dbGroups As Dictionary(Of String, DbGroup)
        Dim Result As Boolean
        Dim DataMap As Int32
        Dim i As Integer
        Dim NumRows As Int32
        Dim NewName As String
        Dim NewGrpName As String
        Dim GroupID As String
        Dim sMac As String
        Dim OldMac As String
        Dim GroupMem As dbGroupMember
        Dim bResult As Boolean
        Dim NumMaps As Int32
        Dim MemName As String
        Dim ListName As String
        Dim sMCastAddr As String
        Dim nMCastPort As Int32
        Dim nPriority As Int32
        Dim ScopeID As Int32
        Dim dbCommand As String

        Try
            Result = True
            OldMac = ""

            '*** INITIALIZE CONVERSION ***
            ListName = "GroupsOld"
            NewName = "GroupsNew"
            MemName = "GROUPMEMLIST"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            dbData = New DataSet()
            dbCommand = "SELECT * FROM GROUPS ORDER BY MacNum, GroupID"

            ' Rows are ordered by MacNum then GroupID. The per-box delete further down depends on
            ' all rows of one MAC being adjacent.
            dbDataAdapt = New OleDb.OleDbDataAdapter(dbCommand, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, ListName)
            dbDataAdapt.Fill(dbData, ListName)
            NumRows = dbData.Tables(ListName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                'Dictionary of group names created
                dbGroups = New Dictionary(Of String, DbGroup)

                dbDataAdapt2 = New OleDb.OleDbDataAdapter(dbCommand, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                dbCommand = "SELECT * FROM GROUPMEMLIST"
                ' Member rows go through their own adapter on the new file, under the database
                ' table's name in the DataSet.
                dbDataAdapt3 = New OleDb.OleDbDataAdapter(dbCommand, dbConnNew)
                dbDataAdapt3.FillSchema(dbData, SchemaType.Source, MemName)


                '**************************************************
                '* IMPORT THE DATA FROM OLD TO NEW DB             *
                '*    COLLECT UNIQUE GROUP ENTRIES                *
                '**************************************************
                dbCmd = New OleDbCommand()
                ' This command runs against the source, not the new file, and is reused for every
                ' per-box delete below.
                dbCmd.Connection = dbConnOld
                For Each dbRowOld In dbData.Tables(ListName).Rows
                    sMac = CStr(dbRowOld("MacNum"))

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        ' GroupID, Priority and GroupData are read for every version; a null in
                        ' any of them throws and fails the import.
                        GroupID = CStr(dbRowOld("GroupID"))
                        nPriority = CInt(dbRowOld("Priority"))
                        sBitMap = CStr(dbRowOld("GroupData"))

                        ' Names, multicast values and scope exist only from their versions on.
                        ' Older rows compare as an empty name, address "", port 0 and scope 0.
                        If (OldDBVersion >= VERS_GROUP_NAME) Then
                            NewGrpName = CStr(dbRowOld("GroupName"))
                        Else
                            NewGrpName = ""
                        End If

                        If (OldDBVersion >= VERS_GROUPS_MCAST) Then
                            sMCastAddr = CStr(dbRowOld("MulticastAddr"))
                            nMCastPort = CInt(dbRowOld("MulticastPort"))
                        Else
                            sMCastAddr = ""
                            nMCastPort = 0
                        End If

                        If (OldDBVersion >= VERS_SCOPE_VALUES) Then
                            ScopeID = CInt(dbRowOld("ScopeID"))
                        Else
                            ScopeID = 0
                        End If

                        ' The dictionary is keyed by GroupID alone and holds the values of the
                        ' first row seen. Example: box A's group 5 is written with the all-zero
                        ' MacNum. Box B's group 5 with identical values writes only member rows.
                        ' Box C's group 5 with a different priority gets its own row under C's
                        ' MAC.
                        If (dbGroups.ContainsKey(GroupID)) Then
                            NewGroup = dbGroups(GroupID)
                            ' A single differing field is enough to need a box-specific row;
                            ' otherwise the shared row covers this box.
                            If ((nPriority <> NewGroup.Priority) Or _
                                (sMCastAddr <> NewGroup.MulticastAddr) Or _
                                (nMCastPort <> NewGroup.MulticastPort) Or _
                                (ScopeID <> NewGroup.ScopeID) Or _
                                (StrComp(NewGrpName, NewGroup.GroupName) <> 0)) Then
                                dbRowNew = dbData.Tables(NewName).NewRow()
                                dbRowNew("MacNum") = sMac
                                dbRowNew("GroupID") = GroupID
                                dbRowNew("Priority") = nPriority
                                dbRowNew("GroupName") = NewGrpName
                                dbRowNew("MulticastAddr") = sMCastAddr
                                dbRowNew("MulticastPort") = nMCastPort
                                dbRowNew("ScopeID") = ScopeID
                                dbData.Tables(NewName).Rows.Add(dbRowNew)
                            End If
                        Else
                            dbRowNew = dbData.Tables(NewName).NewRow()
                            dbRowNew("MacNum") = "00-00-00-00-00-00"
                            dbRowNew("GroupID") = GroupID
                            dbRowNew("Priority") = nPriority
                            dbRowNew("GroupName") = NewGrpName
                            dbRowNew("MulticastAddr") = sMCastAddr
                            dbRowNew("MulticastPort") = nMCastPort
                            dbRowNew("ScopeID") = ScopeID
                            dbData.Tables(NewName).Rows.Add(dbRowNew)

                            'APPLY NAME TO ALL MATCHING GROUPS FROM OTHER BOXES
                            ChangeGroup = New DbGroup()
                            ' The cached entry copies the shared row's values, so later rows are
                            ' compared with the first box's settings, not with the previous box's.
                            ChangeGroup.MacNum = "00-00-00-00-00-00"
                            ChangeGroup.GroupID = GroupID
                            ChangeGroup.Priority = nPriority
                            ChangeGroup.GroupName = NewGrpName
                            ChangeGroup.MulticastAddr = sMCastAddr
                            ChangeGroup.MulticastPort = nMCastPort
                            ChangeGroup.ScopeID = ScopeID

                            'CACHE GROUP DATA SO MORE GROUP ITEMS CAN BE TESTED AGAINST IT
                            dbGroups.Add(GroupID, ChangeGroup)
                        End If

                        ' Member rows are built for every kept group row, whether or not a group
                        ' row was written for it, so each box keeps its own membership under the
                        ' shared group.
                        If (dbGroupMember.DataStringHasMembers(sBitMap)) Then
                            '******************************************
                            '* EXPAND DATA STRING INTO INDIVIDUAL ROWS
                            '******************************************
                            GroupMem = New dbGroupMember()
                            bResult = GroupMem.SetMemberData(sBitMap)

                            ' A string that fails to parse loses only this row's members. The loop
                            ' continues, and the method returns False once everything else has
                            ' been saved.
                            If (Not (bResult)) Then
                                'ERROR WITH WITH DATA, ROW IS LOST
                                Result = False
                            Else
                                'OK data - propogate rows
                                NumMaps = GroupMem.NumDataMaps
                                If (NumMaps > 0) Then
                                    For i = 0 To (NumMaps - 1)
                                        ' Only non-zero maps are stored, each with its position i
                                        ' as DataIndex; a zero map holds no members. Example: maps
                                        ' 0 and 6 give one row with DataIndex 1 and DataMap 6.
                                        DataMap = GroupMem.GetRawDataMap(i)
                                        If (DataMap > 0) Then
                                            dbRowMem = dbData.Tables(MemName).NewRow()
                                            dbRowMem("MacNum") = "00-00-00-00-00-00"
                                            dbRowMem("ItemMac") = sMac
                                            dbRowMem("GroupID") = GroupID
                                            dbRowMem("DataIndex") = i
                                            dbRowMem("DataMap") = DataMap
                                            dbData.Tables(MemName).Rows.Add(dbRowMem)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                    '*************************
                    '* DELETE ALL EXPANDED
                    '* DATA FOR ONE BOX AT ONCE
                    '*************************
                    If (StrComp(OldMac, sMac) <> 0) Then
                        ' The delete runs once per MAC, on that box's first row, even for boxes
                        ' that were dropped. It removes rows from the source's GROUPMEMLIST by
                        ' ItemMac. ImportGroupMemListOLD, which reads the same table later in the
                        ' load, therefore only finds rows for MACs that have no GROUPS row.
                        ' Snapshots below VERS_GROUPMEMLIST have no such table.
                        If (OldDBVersion >= VERS_GROUPMEMLIST) Then
                            dbCommand = "DELETE * FROM GROUPMEMLIST WHERE (ItemMac=?)"
                            dbCmd.CommandText = dbCommand
                            dbCmd.Parameters.Clear()
                            dbCmd.Parameters.AddWithValue("@ItemMac", sMac)
                            NumRows = dbCmd.ExecuteNonQuery()
                        End If
                        ' OldMac starts empty, so the first box always triggers a delete.
                        OldMac = sMac
                    End If
                Next

                '*************************
                '* SAVE DATA IN NEW FILE
                '*************************
                If (dbData.Tables(NewName).Rows.Count > 0) Then
                    ' Each save is skipped when nothing was added, so no command builder is made
                    ' for an empty table.
                    dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                    dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                    dbDataAdapt2.Update(dbData, NewName)
                    dbCmdBuilder.Dispose()
                    dbCmdBuilder = Nothing
                End If
                If (dbData.Tables(MemName).Rows.Count > 0) Then
                    dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt3)
                    dbDataAdapt3.InsertCommand = dbCmdBuilder.GetInsertCommand()
                    dbDataAdapt3.Update(dbData, MemName)
                    dbCmdBuilder.Dispose()
                    dbCmdBuilder = Nothing
                End If

                '*************************
                '* FREE RESOURCES
                '*************************
                dbGroups.Clear()
                dbDataAdapt3.Dispose()
                dbDataAdapt2.Dispose()
                dbCmd.Dispose()
                dbDataAdapt3 = Nothing
                dbDataAdapt2 = Nothing
                dbCmd = Nothing
            End If

            '*************************
            '* FINALIZE
            '*************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            ' False when any member string failed to parse, even though every other row was saved.
            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportGroupMemListOLD
    '* Abstract: This method copies the GROUPMEMLIST table from one version of a data
    '*           base to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportGroupMemListOLD(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Expands each pre-bitmap GROUPMEMLIST row, whose GroupData is a packed member string,
        ' into one row per non-zero data map with DataIndex and DataMap, keeping MacNum, ItemMac
        ' and GroupID. Rows of dropped devices are skipped by MacNum. A string that fails to parse
        ' loses that row's members and makes the result False, but the other rows are still saved.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim DataMap As Int32
        Dim i As Integer
        Dim Result As Boolean
        Dim NumRows As Int32
        Dim MemName As String
        Dim ChanMap As String
        Dim GroupMem As dbGroupMember
        Dim bResult As Boolean
        Dim NumMaps As Int32
        Dim ListName As String
        Dim sCmd As String

        Try
            Result = True

            '*** INITIALIZE CONVERSION ***
            ListName = "GroupMemListOld"
            MemName = "GroupMemListNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM GROUPMEMLIST ORDER BY MacNum, ItemMac, GroupID"

            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, ListName)
            dbDataAdapt.Fill(dbData, ListName)
            NumRows = dbData.Tables(ListName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                ' The target adapter runs the same SELECT on the new file, whose GROUPMEMLIST has
                ' the expanded layout; only its schema is loaded.
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, MemName)

                '*****************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB  ***
                '*****************************************
                For Each dbRowOld In dbData.Tables(ListName).Rows

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        ChanMap = CStr(dbRowOld("GroupData"))
                        GroupMem = New dbGroupMember()
                        bResult = GroupMem.SetMemberData(ChanMap)

                        If (Not (bResult)) Then
                            'ERROR WITH WITH DATA, ROW IS LOST
                            Result = False
                        Else
                            'OK data - propogate rows
                            NumMaps = GroupMem.NumDataMaps
                            If (NumMaps > 0) Then
                                For i = 0 To (NumMaps - 1)
                                    DataMap = GroupMem.GetRawDataMap(i)
                                    ' Zero maps are skipped, so a member string with no members
                                    ' produces no rows.
                                    If (DataMap > 0) Then
                                        dbRowNew = dbData.Tables(MemName).NewRow()
                                        dbRowNew("MacNum") = dbRowOld("MacNum")
                                        dbRowNew("ItemMac") = dbRowOld("ItemMac")
                                        dbRowNew("GroupID") = dbRowOld("GroupID")
                                        dbRowNew("DataIndex") = i
                                        dbRowNew("DataMap") = DataMap
                                        dbData.Tables(MemName).Rows.Add(dbRowNew)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next

                '*************************
                '* SAVE DATA IN NEW FILE
                '*************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, MemName)

                '*************************
                '* FREE RESOURCES
                '*************************
                dbCmdBuilder.Dispose()
                dbDataAdapt2.Dispose()
                dbCmdBuilder = Nothing
                dbDataAdapt2 = Nothing
            End If

            '*************************
            '* FINALIZE
            '*************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            ' False if any member string failed to parse; the rows that did parse are already in
            ' the new file.
            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name    : ImportHybridInputs
    '* Abstract: This method copies  the HybridInputs table from one version of a database
    '*           to another
    '* Inputs  : OldDBVersion : The version number of the input table
    '*         : DropMacs : Set of MAC addresses of any device that was dropped
    '* Return  : True is successful, False if failed
    '***********************************************************************************
    Private Function ImportHybridInputs(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies hybrid input rows ordered by MacNum and InputNum, skipping dropped devices. Below
        ' VERS_HYBRID_INPUTS_EXT the GroupID and RelayNum columns are set to an empty string and
        ' 0.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "InputsOld"
            NewName = "InputsNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM HYBRIDINPUTS ORDER BY MacNum, InputNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '***************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB***
                '***************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("InputNum") = dbRowOld("InputNum")
                        dbRowNew("InputFunction") = dbRowOld("InputFunction")
                        ' GroupID and RelayNum arrive together, so they are gated by the same
                        ' version.
                        If (OldDBVersion >= VERS_HYBRID_INPUTS_EXT) Then
                            dbRowNew("GroupID") = dbRowOld("GroupID")
                            dbRowNew("RelayNum") = dbRowOld("RelayNum")
                        Else
                            dbRowNew("GroupID") = ""
                            dbRowNew("RelayNum") = 0
                        End If
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name    : ImportHybridProps
    '* Abstract: This method copies  the HybridProps table from one version of a database
    '*           to another
    '* Inputs  : OldDBVersion : The version number of the input table
    '*         : DropMacs : Set of MAC addresses of any device that was dropped
    '* Return  : True is successful, False if failed
    '***********************************************************************************
    Private Function ImportHybridProps(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies one HYBRIDPROPS row per device, skipping dropped devices. The base columns are
        ' copied as they are; MicVOX, DirectCtrlSense and SilencePeriod take fixed fallbacks below
        ' VERS_HYBRID_EXTRA.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "HybridPropsOld"
            NewName = "HybridPropsNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM HYBRIDPROPS ORDER BY MacNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '***************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB***
                '***************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("AccessDialCode") = dbRowOld("AccessDialCode")
                        dbRowNew("DetectCardFaults") = dbRowOld("DetectCardFaults")
                        dbRowNew("CrossPointsReset") = dbRowOld("CrossPointsReset")
                        dbRowNew("ConfirmationTone") = dbRowOld("ConfirmationTone")
                        dbRowNew("OWPreAnnounce") = dbRowOld("OWPreAnnounce")
                        dbRowNew("SwitchFailNotify") = dbRowOld("SwitchFailNotify")
                        dbRowNew("RingbackTimeout") = dbRowOld("RingbackTimeout")
                        dbRowNew("QueueTimeout") = dbRowOld("QueueTimeout")
                        dbRowNew("DigitalCorrect") = dbRowOld("DigitalCorrect")
                        dbRowNew("DigitalInterval") = dbRowOld("DigitalInterval")
                        dbRowNew("NTPCorrect") = dbRowOld("NTPCorrect")
                        dbRowNew("NTPHour") = dbRowOld("NTPHour")
                        dbRowNew("NTPMinutes") = dbRowOld("NTPMinutes")
                        dbRowNew("AutoNumType") = dbRowOld("AutoNumType")
                        dbRowNew("FirstAutoCode") = dbRowOld("FirstAutoCode")
                        dbRowNew("AllowCodeConflicts") = dbRowOld("AllowCodeConflicts")
                        ' Example: a version 72 snapshot gets MicVOX False, DirectCtrlSense 1200
                        ' and SilencePeriod 100; version 73 copies all three.
                        If (OldDBVersion >= VERS_HYBRID_EXTRA) Then
                            dbRowNew("MicVOX") = dbRowOld("MicVOX")
                            dbRowNew("DirectCtrlSense") = dbRowOld("DirectCtrlSense")
                            dbRowNew("SilencePeriod") = dbRowOld("SilencePeriod")
                        Else
                            dbRowNew("MicVOX") = False
                            dbRowNew("DirectCtrlSense") = 1200
                            dbRowNew("SilencePeriod") = 100
                        End If

                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportIgnoreList
    '* Abstract: This method copies the IGNORELIST table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportIgnoreList(ByVal OldDBVersion As Int32) As Boolean
        ' Copies the ignore list by MacNum, passing each box name through FixStringForTool. Below
        ' VERS_IGNORE_LIST nothing is read and True is returned, leaving the default database's
        ' list. No DropMacs filter applies.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim Result As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            Result = False
            If (OldDBVersion < VERS_IGNORE_LIST) Then
                'Assume ignore list is fine where it's at.
                Result = True
            Else
                '*** INITIALIZE CONVERSION ***
                OldName = "IgnoreListOld"
                NewName = "IgnoreListNew"

                '**************************************************
                '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
                '**************************************************
                sCmd = "SELECT * FROM IGNORELIST ORDER BY MacNum"
                dbData = New DataSet()
                dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
                dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
                dbDataAdapt.Fill(dbData, OldName)
                NumRows = dbData.Tables(OldName).Rows.Count

                '*** COPY DATA IF NOT EMPTY ***
                If (NumRows > 0) Then
                    dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                    dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                    '*****************************************
                    '*** IMPORT THE DATA FROM OLD TO NEW DB***
                    '*****************************************
                    For i = 0 To (NumRows - 1)
                        dbRowOld = dbData.Tables(OldName).Rows(i)
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        ' A null BoxName cannot be converted by CStr, so such a row makes the
                        ' whole import fail.
                        dbRowNew("BoxName") = FixStringForTool(CStr(dbRowOld("BoxName")))
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    Next

                    '****************************************
                    '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                    '****************************************
                    dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                    dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                    dbDataAdapt2.Update(dbData, NewName)
                    dbCmdBuilder.Dispose()
                    dbCmdBuilder = Nothing

                    '**************************
                    '* FINALIZE
                    '**************************
                    dbDataAdapt2.Dispose()
                    dbDataAdapt2 = Nothing
                End If

                '**************************
                '* FINALIZE (2nd part)
                '**************************
                dbDataAdapt.Dispose()
                dbData.Dispose()
                dbDataAdapt = Nothing
                dbData = Nothing
                ' Result becomes True only after the copy completes; any exception before this
                ' returns False.
                Result = True
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportInputs
    '* Abstract: This method copies the INPUTS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportInputs(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies input rows ordered by MacNum and InputNum, skipping dropped devices, with three
        ' groups of fallbacks. Destination and syslog text are filled below VERS_INPUT_SUPER, the
        ' configuration fields below VERS_INPUT_CONFIG, and access, supervision and auto-link
        ' below VERS_SERIAL_FIELDS. Example: a version 55 snapshot keeps the first two groups and
        ' gets fallbacks for the third.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "InputsOld"
            NewName = "InputsNew"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM INPUTS ORDER BY MacNum, InputNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '***************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB***
                '***************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("InputNum") = dbRowOld("InputNum")
                        dbRowNew("channel") = dbRowOld("channel")
                        dbRowNew("type") = dbRowOld("type")
                        dbRowNew("function") = dbRowOld("function")

                        If (OldDBVersion >= VERS_INPUT_SUPER) Then
                            dbRowNew("DestCode") = dbRowOld("DestCode")
                            dbRowNew("SyslogMsg") = dbRowOld("SyslogMsg")
                        Else
                            dbRowNew("DestCode") = ""
                            dbRowNew("SyslogMsg") = ""
                        End If

                        If (OldDBVersion >= VERS_INPUT_CONFIG) Then
                            dbRowNew("ValAuto") = dbRowOld("ValAuto")
                            dbRowNew("ValSec") = dbRowOld("ValSec")
                            dbRowNew("SIPAuto") = dbRowOld("SIPAuto")
                            dbRowNew("SIPSec") = dbRowOld("SIPSec")
                            dbRowNew("Led") = dbRowOld("Led")
                            dbRowNew("ToolFlag") = dbRowOld("ToolFlag")
                        Else
                            dbRowNew("ValAuto") = ""
                            dbRowNew("ValSec") = ""
                            dbRowNew("SIPAuto") = ""
                            dbRowNew("SIPSec") = ""
                            dbRowNew("Led") = 0
                            ' ToolFlag gets the same Unknown input configuration value that
                            ' ImportBoxes writes to InputConfig for old snapshots.
                            dbRowNew("ToolFlag") = DeviceEnums.InputConfigs.Unknown
                        End If

                        If (OldDBVersion >= VERS_SERIAL_FIELDS) Then
                            dbRowNew("AccessLevel") = dbRowOld("AccessLevel")
                            dbRowNew("Supervised") = dbRowOld("Supervised")
                            dbRowNew("AutoLink") = dbRowOld("AutoLink")
                        Else
                            dbRowNew("AccessLevel") = 0
                            dbRowNew("Supervised") = False
                            dbRowNew("AutoLink") = False
                        End If

                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportInputs848
    '* Abstract: This method copies the INPUTS848 table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportInputs848(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies the I/O input rows, skipping dropped devices. ResendInterval falls back to 30
        ' below VERS_RESEND_INT and ResendCheck to 0 below VERS_RESEND_CHECK.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "Inputs848Old"
            NewName = "Inputs848New"

            '**************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB  ***
            '**************************************************
            sCmd = "SELECT * FROM INPUTS848 ORDER BY MacNum, InputNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '***************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB***
                '***************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("InputNum") = dbRowOld("InputNum")
                        dbRowNew("Description") = dbRowOld("Description")
                        dbRowNew("Priority") = dbRowOld("Priority")
                        dbRowNew("SendState") = dbRowOld("SendState")
                        dbRowNew("GroupHandshake") = dbRowOld("GroupHandshake")
                        dbRowNew("DestCode") = dbRowOld("DestCode")
                        dbRowNew("DestRelay") = dbRowOld("DestRelay")
                        dbRowNew("DestGroup") = dbRowOld("DestGroup")

                        '*****************************************
                        '*** LOAD RESEND INT IF 1.1 OR HIGHER ***
                        '*****************************************
                        If (OldDBVersion >= VERS_RESEND_INT) Then
                            ' Example: version 8 copies the interval but sets ResendCheck to 0;
                            ' version 9 copies both.
                            dbRowNew("ResendInterval") = dbRowOld("ResendInterval")
                        Else
                            dbRowNew("ResendInterval") = 30
                        End If

                        '***************************************
                        '*** LOAD RESEND CHECK IF 1.2 OR HIGHER ***
                        '***************************************
                        If (OldDBVersion >= VERS_RESEND_CHECK) Then
                            dbRowNew("ResendCheck") = dbRowOld("ResendCheck")
                        Else
                            dbRowNew("ResendCheck") = 0
                        End If

                        '******************************
                        '*** COPY ROW TO NEW ARRAY  ***
                        '******************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportNetOptions
    '* Abstract: This method copies the NETOPTIONS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportNetOptions(ByVal OldDBVersion As Int32) As Boolean
        ' Merges the first NETOPTIONS row of the source into the single row of the new database.
        ' If the new table already has a row it is updated in place, and columns missing from the
        ' source version keep the default database's values. Only when the new table is empty is a
        ' row created, and then those columns get fixed fallbacks. An empty source writes nothing.
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim sCmd As String
        ' Stays False unless the target table is empty. It decides both whether fallbacks are
        ' written and whether the row is inserted or updated.
        Dim bNewRow As Boolean
        Dim OldName As String
        Dim NewName As String

        Try
            Dim NumRows As Int32
            Dim iVal As Integer

            '*** INITIALIZE CONVERSION ***
            OldName = "NetOptionsOld"
            NewName = "NetOptionsNew"

            '*********************************************************
            '*** COPY THE DATA FROM OLD TO NEW                     ***
            '*** NOTE: Assume there is at least something in the   ***
            '*** table. This Insure it's never dropped             ***
            '*********************************************************
            sCmd = "SELECT * FROM NETOPTIONS"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)

            '********************************************************************
            '* See if there are any records, or if there are none, then add one *
            '*          Should always return at least one row                   *
            '********************************************************************
            NumRows = dbData.Tables(OldName).Rows.Count
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)
                ' Unlike the row-copy imports, the target rows are loaded too, because this table
                ' is updated rather than appended to.
                dbDataAdapt2.Fill(dbData, NewName)

                ' Only the first source row is used; any extra rows are ignored.
                dbRowOld = dbData.Tables(OldName).Rows(0)
                If (dbData.Tables(NewName).Rows.Count = 0) Then
                    'CREATE BLANK ROW THAT WILL BE REPLACED WITH OLD DATA
                    bNewRow = True
                    dbRowNew = dbData.Tables(NewName).NewRow()
                Else
                    'READ FROM ALREADY EXISTING NEW ROW
                    dbRowNew = dbData.Tables(NewName).Rows(0)
                End If

                ' The four base fields are copied for every version, so they always overwrite the
                ' default row's values.
                dbRowNew("NetworkPort") = dbRowOld("NetworkPort")
                dbRowNew("ControlAddress") = dbRowOld("ControlAddress")
                dbRowNew("TTL") = dbRowOld("TTL")
                dbRowNew("MulticastScan") = dbRowOld("MulticastScan")

                '************************************************
                '* vvv Version 1.1 and higher vvv
                '************************************************
                If (OldDBVersion >= VERS_MAX_THREADS) Then
                    iVal = CType(dbRowOld("MaxThreads"), Integer)
                    ' MaxThreads from the source is passed through dbNetOption.FixMaxThreads
                    ' before it is stored.
                    iVal = dbNetOption.FixMaxThreads(iVal)
                    dbRowNew("MaxThreads") = iVal
                ElseIf (bNewRow) Then
                    ' The fallback is written only for a freshly created row; an existing default
                    ' row keeps its own value. The same rule applies to each ElseIf below.
                    dbRowNew("MaxThreads") = 20
                End If

                If (OldDBVersion >= VERS_FTP_MODE) Then
                    dbRowNew("FTPMode") = dbRowOld("FTPMode")
                ElseIf (bNewRow) Then
                    dbRowNew("FTPMode") = 0 'PASSIVE
                End If

                '************************************************
                '* vvv Version 1.10 and higher vvv
                '************************************************
                If (OldDBVersion >= VERS_SEC_SETUPPORT) Then
                    dbRowNew("SecNetworkPort") = dbRowOld("SecNetworkPort")
                    dbRowNew("IncSecPort") = dbRowOld("IncSecPort")
                ElseIf (bNewRow) Then
                    dbRowNew("SecNetworkPort") = 4120
                    dbRowNew("IncSecPort") = False
                End If

                '****************************************************
                '* vvv Version 1.12 and higher puts debug ports in vvv
                '****************************************************
                If (OldDBVersion >= VERS_DEBUG_PORTS) Then
                    dbRowNew("debugport") = dbRowOld("debugport")
                    dbRowNew("debugmcast") = dbRowOld("debugmcast")
                ElseIf (bNewRow) Then
                    dbRowNew("debugport") = 4121
                    dbRowNew("debugmcast") = "239.1.1.5"
                End If

                '************************************************************
                '* vvv Version 4.10.184 and higher puts TalkBack ports in vvv
                '************************************************************
                If (OldDBVersion >= VERS_ROUTER) Then
                    dbRowNew("RouterPort") = dbRowOld("RouterPort")
                    dbRowNew("IncRouterPort") = dbRowOld("IncRouterPort")
                ElseIf (bNewRow) Then
                    dbRowNew("RouterPort") = 4197
                    dbRowNew("IncRouterPort") = False
                End If

                '************************************************************
                '* vvv Version 4.10.189 and higher puts FTP Connect minutes vvv
                '************************************************************
                If (OldDBVersion >= VERS_FTP_CONNECT_SECS) Then
                    dbRowNew("FTPConnectSeconds") = dbRowOld("FTPConnectSeconds")
                ElseIf (bNewRow) Then
                    dbRowNew("FTPConnectSeconds") = 0
                End If

                '************************************************************
                '* vvv Version 4.10.189 and higher puts SSH Connect minutes vvv
                '************************************************************
                If (OldDBVersion >= VERS_SSH_CONNECT_SECS) Then
                    dbRowNew("SSHConnectSeconds") = dbRowOld("SSHConnectSeconds")
                ElseIf (bNewRow) Then
                    dbRowNew("SSHConnectSeconds") = 0
                End If

                ' A new row must be added to the table to be inserted; an existing row is already
                ' tracked as modified.
                If (bNewRow) Then
                    dbData.Tables(NewName).Rows.Add(dbRowNew)
                End If

                '**************************************
                '* SAVE DATA IN DATAFILE  
                '**************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                ' Both commands are built because Update sends an INSERT for an added row and an
                ' UPDATE for a changed one. The UPDATE needs the table's key columns in the SELECT
                ' result.
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.UpdateCommand = dbCmdBuilder.GetUpdateCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportNetwork
    '* Abstract: This method copies the NETWORK table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportNetwork(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies per-device network rows ordered by MacNum, skipping dropped devices, and fills
        ' ports, servers and flags that older snapshots lack. Setup port and address fall back to
        ' the v2 control values, and TOS bits are converted or defaulted depending on the version.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim TempTOSBits As Int32
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "NetworkOld"
            NewName = "NetworkNew"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM NETWORK ORDER BY MacNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*********************************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB                ***
                '*********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("OrigDHCP") = dbRowOld("OrigDHCP")
                        dbRowNew("FileDHCP") = dbRowOld("FileDHCP")
                        dbRowNew("EditDHCP") = dbRowOld("EditDHCP")
                        dbRowNew("FileIP") = dbRowOld("FileIP")
                        dbRowNew("EditIP") = dbRowOld("EditIP")
                        dbRowNew("netmask") = dbRowOld("netmask")
                        dbRowNew("gateway") = dbRowOld("gateway")
                        dbRowNew("syslogd") = dbRowOld("syslogd")
                        dbRowNew("syslogdip") = dbRowOld("syslogdip")
                        dbRowNew("v1ctlport") = dbRowOld("v1ctlport")
                        dbRowNew("v1mcast") = dbRowOld("v1mcast")
                        dbRowNew("v2ctlport") = dbRowOld("v2ctlport")
                        dbRowNew("v2ctlmcast") = dbRowOld("v2ctlmcast")
                        dbRowNew("v2audioport") = dbRowOld("v2audioport")
                        dbRowNew("v2audiomcast") = dbRowOld("v2audiomcast")

                        '************************************************
                        '* vvv Version 1.2 and higher vvv
                        '************************************************
                        If (OldDBVersion >= VERS_SETUP_PORT_ADDR) Then
                            dbRowNew("setupport") = dbRowOld("setupport")
                            dbRowNew("setupmcast") = dbRowOld("setupmcast")
                        Else
                            ' Below VERS_SETUP_PORT_ADDR the setup port and multicast address come
                            ' from the same row's v2 control port and address rather than a
                            ' constant.
                            dbRowNew("setupport") = dbRowOld("v2ctlport")
                            dbRowNew("setupmcast") = dbRowOld("v2ctlmcast")
                        End If

                        '************************************************
                        '* vvv Version 1.10 and higher vvv
                        '************************************************
                        If (OldDBVersion >= VERS_SEC_SETUPPORT) Then
                            dbRowNew("secsetupport") = dbRowOld("secsetupport")
                        Else
                            ' The secondary setup port falls back to 4120, the same value
                            ' ImportNetOptions uses for a new row's SecNetworkPort.
                            dbRowNew("secsetupport") = 4120
                        End If

                        '****************************************************
                        '* vvv Version 1.3 and higher puts DNS servers in   vvv
                        '****************************************************
                        If (OldDBVersion >= VERS_DNS_SERVERS) Then
                            dbRowNew("DNS1") = dbRowOld("DNS1")
                            dbRowNew("DNS2") = dbRowOld("DNS2")
                        Else
                            dbRowNew("DNS1") = ""
                            dbRowNew("DNS2") = ""
                        End If

                        '****************************************************
                        '* vvv Version 1.3 and higher puts Time Server in   vvv
                        '****************************************************
                        If (OldDBVersion >= VERS_TIME_SERVER) Then
                            dbRowNew("TimeServer") = dbRowOld("TimeServer")
                        Else
                            dbRowNew("TimeServer") = ""
                        End If

                        '**********************************************************
                        '* vvv Version 1.3 and higher puts Beacon Enabled flag vvv
                        '**********************************************************
                        If (OldDBVersion >= VERS_BEACON) Then
                            ' Beacon defaults to True below VERS_BEACON.
                            dbRowNew("Beacon") = dbRowOld("Beacon")
                        Else
                            dbRowNew("Beacon") = True
                        End If

                        '************************************************************
                        '* vvv Version 1.10 and higher puts TOS Bits in always vvv
                        '************************************************************
                        If (OldDBVersion >= VERS_TOS_BITS) Then
                            ' TOS bits are kept as read from VERS_DSCP_TRANSLATE on, passed
                            ' through TranslateDSCP for versions from VERS_TOS_BITS up to that,
                            ' and set to 184 before that. Example: version 60 stores TranslateDSCP
                            ' of the old value, version 80 stores it unchanged, and version 9
                            ' stores 184.
                            TempTOSBits = CType(dbRowOld("TOSBits"), Int32)
                            If (OldDBVersion >= VERS_DSCP_TRANSLATE) Then
                                dbRowNew("TOSBits") = TempTOSBits
                            Else
                                dbRowNew("TOSBits") = VoipDeviceInfo.DeviceInfo.TranslateDSCP(TempTOSBits)
                            End If
                        Else
                            dbRowNew("TOSBits") = 184 '(Default value)
                        End If

                        '**************************************************************************
                        '* vvv Version 1.12d and higher puts STUN Server in                   vvv
                        '**************************************************************************
                        If (OldDBVersion >= VERS_STUN_SERVER) Then
                            dbRowNew("StunServer") = dbRowOld("StunServer")
                        Else
                            dbRowNew("StunServer") = ""
                        End If

                        '************************************************************
                        '* vvv Version 1.12 and higher puts debug ports in vvv
                        '************************************************************
                        If (OldDBVersion >= VERS_DEBUG_PORTS) Then
                            ' Debug ports and address use the same fallbacks as the tool-wide
                            ' settings in ImportNetOptions, plus a secondary port.
                            dbRowNew("debugport") = dbRowOld("debugport")
                            dbRowNew("debugsecport") = dbRowOld("debugsecport")
                            dbRowNew("debugmcast") = dbRowOld("debugmcast")
                        Else
                            dbRowNew("debugport") = 4121
                            dbRowNew("debugsecport") = 4122
                            dbRowNew("debugmcast") = "239.1.1.5"
                        End If

                        '************************************************************
                        '* vvv Version 4.10.184 and higher puts TalkBack ports in vvv
                        '************************************************************
                        If (OldDBVersion >= VERS_ROUTER) Then
                            dbRowNew("RouterPort") = dbRowOld("RouterPort")
                        Else
                            dbRowNew("RouterPort") = 4197
                        End If

                        '****************************************
                        '*** COPY ROW TO NEW ARRAY            ***
                        '****************************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportProperties
    '* Abstract: This method copies the PROPERTIES table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportProperties(ByVal OldDBVersion As Int32, _
                                      ByVal DropMacs As HashSet(Of String)) _
                                      As Boolean
        ' Copies per-device PROPERTIES rows ordered by MacNum, skipping dropped devices.
        ' LoadSnapshot calls it only from VERS_BOX_PROPS on, because ImportBoxes builds these rows
        ' for older snapshots. Later columns take fixed fallbacks below their version gate.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "PropertiesOld"
            NewName = "PropertiesNew"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM PROPERTIES ORDER BY MacNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*********************************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB                ***
                '*********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("LogLevel") = dbRowOld("LogLevel")
                        dbRowNew("BoxTimeZone") = dbRowOld("BoxTimeZone")
                        dbRowNew("TimeOffset") = dbRowOld("TimeOffset")

                        dbRowNew("UseDST") = dbRowOld("UseDST")
                        dbRowNew("PreDelay") = dbRowOld("PreDelay")
                        dbRowNew("PostDelay") = dbRowOld("PostDelay")

                        ' The door, hold, threshold and transmit delay columns, and SIPTrunk
                        ' below, are read from version 11 on. Below it they get the same defaults
                        ' ImportBoxes writes into the rows it builds.
                        If (OldDBVersion >= 11) Then
                            dbRowNew("DoorTime") = dbRowOld("DoorTime")
                            dbRowNew("HoldTime") = dbRowOld("HoldTime")
                            dbRowNew("Threshold") = dbRowOld("Threshold")
                            dbRowNew("XmtDelay") = dbRowOld("XmtDelay")
                        Else
                            '****************************************
                            '*** ADD VOIP defaults
                            '****************************************
                            dbRowNew("DoorTime") = 5
                            dbRowNew("HoldTime") = 10
                            dbRowNew("Threshold") = 1500
                            dbRowNew("XmtDelay") = 10
                        End If

                        If (OldDBVersion >= 11) Then
                            dbRowNew("SIPTrunk") = dbRowOld("SIPTrunk")
                        Else
                            '****************************************
                            '*** ADD VOIP defaults
                            '****************************************
                            dbRowNew("SIPTrunk") = False
                        End If

                        ' 24-hour format, relay control and the two active flags each have their
                        ' own gate; the fallbacks are False, 0, True and True.
                        If (OldDBVersion >= VERS_FMT_24_HOUR) Then
                            dbRowNew("Fmt24Hour") = dbRowOld("Fmt24Hour")
                        Else
                            dbRowNew("Fmt24Hour") = False
                        End If

                        If (OldDBVersion >= VERS_RELAY_CTL) Then
                            dbRowNew("RelayCtl") = dbRowOld("RelayCtl")
                        Else
                            dbRowNew("RelayCtl") = 0 'MANUAL
                        End If

                        If (OldDBVersion >= VERS_SIP_ACTIVE) Then
                            dbRowNew("SIPActive") = dbRowOld("SIPActive")
                        Else
                            dbRowNew("SIPActive") = True
                        End If

                        If (OldDBVersion >= VERS_GMCAST_ACTIVE) Then
                            dbRowNew("GMCastActive") = dbRowOld("GMCastActive")
                        Else
                            dbRowNew("GMCastActive") = True
                        End If

                        '****************************************
                        '*** COPY ROW TO NEW ARRAY            ***
                        '****************************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportRelays
    '* Abstract: This method copies the RELAYS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportRelays(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies relay rows ordered by MacNum and RelayNum, skipping dropped devices. ClockType
        ' and FailThreshold are 0 below their versions.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "RelaysOld"
            NewName = "RelaysNew"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM RELAYS ORDER BY MacNum, RelayNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*********************************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB                ***
                '*********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("RelayNum") = dbRowOld("RelayNum")
                        dbRowNew("channel") = dbRowOld("channel")
                        dbRowNew("type") = dbRowOld("type")
                        dbRowNew("function") = dbRowOld("function")
                        If (OldDBVersion >= VERS_RELAY_CLOCK_TYPE) Then
                            dbRowNew("ClockType") = dbRowOld("ClockType")
                        Else
                            dbRowNew("ClockType") = 0
                        End If
                        ' Example: version 80 copies ClockType but sets FailThreshold to 0;
                        ' version 86 copies both.
                        If (OldDBVersion >= VERS_RELAY_FAIL_THRESHOLD) Then
                            dbRowNew("FailThreshold") = dbRowOld("FailThreshold")
                        Else
                            dbRowNew("FailThreshold") = 0
                        End If

                        '****************************************
                        '*** COPY ROW TO NEW ARRAY            ***
                        '****************************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportSecureSystem
    '* Abstract: This method copies the SECURESYSTEM table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportSecureSystem(ByVal OldDBVersion As Int32) As Boolean
        ' Merges the first SECURESYSTEM source row into the new database's single row the same way
        ' ImportNetOptions does: update if a row exists, insert if not, and write nothing when the
        ' source is empty. Every listed column is copied without version checks.
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim sCmd As String
        Dim bNewRow As Boolean
        Dim OldName As String
        Dim NewName As String

        Try
            Dim NumRows As Int32

            '*** INITIALIZE CONVERSION ***
            OldName = "SecureSystemOld"
            NewName = "SecureSystemNew"

            '*********************************************************
            '*** COPY THE DATA FROM OLD TO NEW                     ***
            '*** NOTE: Assume there is at least something in the   ***
            '*** table. This insures it's never dropped            ***
            '*********************************************************
            sCmd = "SELECT * FROM SECURESYSTEM"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)

            '********************************************************************
            '* See if there are any records, or if there are none, then add one *
            '*          Should always return at least one row                   *
            '********************************************************************
            NumRows = dbData.Tables(OldName).Rows.Count
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)
                dbDataAdapt2.Fill(dbData, NewName)

                ' Only the first source row is used, and the target's own row is overwritten
                ' rather than a second one added.
                dbRowOld = dbData.Tables(OldName).Rows(0)
                If (dbData.Tables(NewName).Rows.Count = 0) Then
                    'CREATE BLANK ROW THAT WILL BE REPLACED WITH OLD DATA
                    bNewRow = True
                    dbRowNew = dbData.Tables(NewName).NewRow()
                Else
                    'READ FROM ALREADY EXISTING NEW ROW
                    dbRowNew = dbData.Tables(NewName).Rows(0)
                End If

                dbRowNew("IDNumber") = dbRowOld("IDNumber")
                dbRowNew("UseSecurity") = dbRowOld("UseSecurity")
                dbRowNew("PinLength") = dbRowOld("PinLength")
                dbRowNew("PasswdLength") = dbRowOld("PasswdLength")
                dbRowNew("HideGlobal") = dbRowOld("HideGlobal")
                dbRowNew("DefUserType") = dbRowOld("DefUserType")
                dbRowNew("DefSourceUser") = dbRowOld("DefSourceUser")
                dbRowNew("DefSourceChannel") = dbRowOld("DefSourceChannel")
                dbRowNew("DefDestChannel") = dbRowOld("DefDestChannel")
                dbRowNew("DefDestGroup") = dbRowOld("DefDestGroup")
                dbRowNew("DefAllowOverride") = dbRowOld("DefAllowOverride")
                dbRowNew("DefRequireID") = dbRowOld("DefRequireID")
                dbRowNew("DefUserOverPort") = dbRowOld("DefUserOverPort")

                If (bNewRow) Then
                    dbData.Tables(NewName).Rows.Add(dbRowNew)
                End If

                '**************************************
                '* SAVE DATA IN DATAFILE  
                '**************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                ' An UPDATE is needed because the default database may already hold the row being
                ' overwritten.
                dbDataAdapt2.UpdateCommand = dbCmdBuilder.GetUpdateCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportSIPAudioGroups
    '* Abstract: This method copies the SIPAUDIOGROUPS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '*         DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportSIPAudioGroups(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies SIP audio group links for kept devices. ExtensionNum is set to 1 for snapshots
        ' below version 11, matching the single extension ImportSIPChannels creates for them.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "SIPOld"
            NewName = "SIPNew"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM SIPAUDIOGROUPS"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*********************************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB                ***
                '*********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("Channel") = dbRowOld("Channel")
                        dbRowNew("GroupID") = dbRowOld("GroupID")

                        '*******************************************************
                        '* vvv Version 1.1 adds SIP EXTENSIONS ENABLED vvv
                        '*******************************************************
                        If (OldDBVersion >= 11) Then
                            ' The version literal 11 here must stay in step with the NoExtension
                            ' test in ImportSIPChannels.
                            dbRowNew("ExtensionNum") = dbRowOld("ExtensionNum")
                        Else
                            dbRowNew("ExtensionNum") = 1
                        End If

                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportSIPChannels
    '* Abstract: This method copies the SIPCHANNELS and PROPERTIES tables from one
    '*           version of a database to another.  Most of the VIP data is migrated to
    '*           the SIPEXTENSIONS table (if correct version of database is being
    '*           upgraded)
    '* Inputs   OldDBVersion : The version number of the input table
    '*          DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportSIPChannels(ByVal OldDBVersion As Int32, ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies SIP channel rows ordered by MacNum and Channel, skipping dropped devices and
        ' filling later columns with fallbacks. For snapshots below version 11, which have no
        ' extension table, it also builds one SIPEXTENSIONS row per kept channel with ExtensionNum
        ' 1, moving the announce, play and override values out of the channel row.
        Dim dbRowNew As DataRow
        Dim dbRowExt As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter = Nothing
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter = Nothing
        Dim dbDataAdapt3 As OleDb.OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NoExtension As Boolean
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim ExtName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            NoExtension = False
            ' NoExtension decides whether dbDataAdapt3 is created and whether extension rows are
            ' built and saved; all three uses must stay in step.
            If (OldDBVersion < 11) Then
                'Indicates Extension Table needs to be created from VIP params
                NoExtension = True
            End If
            OldName = "SIPOld"
            NewName = "SIPNew"
            ExtName = "SIPEXTENSIONS"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM SIPCHANNELS ORDER BY MacNum, Channel"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                If (NoExtension) Then
                    ' The always-empty query gives the extension table its schema so rows can be
                    ' added and inserted.
                    sCmd = "SELECT * FROM SIPEXTENSIONS WHERE 1=2"
                    dbDataAdapt3 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                    dbDataAdapt3.FillSchema(dbData, SchemaType.Source, ExtName)
                End If

                '********************************************************
                '* vvv IMPORT THE DATA FROM OLD TO NEW DB vvv
                '********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        '***********************************
                        '* CREATE ROW FOR NEW SIPCHANNELS
                        '***********************************
                        dbRowNew = dbData.Tables(NewName).NewRow()
                        dbRowNew("MacNum") = dbRowOld("MacNum")
                        dbRowNew("Channel") = dbRowOld("Channel")
                        dbRowNew("PhoneNumber") = dbRowOld("PhoneNumber")
                        dbRowNew("UserName") = dbRowOld("UserName")
                        ' The secret is copied as stored, with no change to its format.
                        dbRowNew("Secret") = dbRowOld("Secret")
                        dbRowNew("CIDName") = dbRowOld("CIDName")
                        dbRowNew("CIDNumber") = dbRowOld("CIDNumber")
                        dbRowNew("ProxyAddress") = dbRowOld("ProxyAddress")
                        dbRowNew("RegisterProxy") = dbRowOld("RegisterProxy")
                        dbRowNew("ProxyPort") = dbRowOld("ProxyPort")
                        dbRowNew("SIPPort") = dbRowOld("SIPPort")
                        dbRowNew("RTPPort") = dbRowOld("RTPPort")

                        '********************************************************
                        '* vvv Version 1.2 adds AutoDestination vvv
                        '********************************************************
                        If (OldDBVersion >= VERS_SIP_AUTO_DEST) Then
                            ' Auto destinations are blank below their versions, so no call is
                            ' routed by a value the snapshot did not hold.
                            dbRowNew("AutoDestination") = dbRowOld("AutoDestination")
                        Else
                            dbRowNew("AutoDestination") = ""
                        End If

                        '********************************************************
                        '* vvv Version 1.9 adds SecAutoDestination vvv
                        '********************************************************
                        If (OldDBVersion >= VERS_SIP_SEC_AUTO_DEST) Then
                            dbRowNew("SecAutoDestination") = dbRowOld("SecAutoDestination")
                        Else
                            dbRowNew("SecAutoDestination") = ""
                        End If

                        '**********************************************************
                        '* vvv Version 1.1 adds VOX activate on silence vvv
                        '**********************************************************
                        If (OldDBVersion >= VERS_SIP_VOX_SILENCE) Then
                            dbRowNew("VOXSilence") = dbRowOld("VOXSilence")
                        Else
                            dbRowNew("VOXSilence") = False
                        End If

                        '********************************************************
                        '* vvv Version 1.1 adds Realm field vvv
                        '********************************************************
                        If (OldDBVersion >= VERS_SIP_REALM) Then
                            dbRowNew("Realm") = dbRowOld("Realm")
                        Else
                            dbRowNew("Realm") = ""
                        End If

                        '************************************************
                        '* vvv Version 1.1 adds OutboundProxy vvv
                        '************************************************
                        If (OldDBVersion >= VERS_SIP_OUTBOUND) Then
                            dbRowNew("OutboundProxy") = dbRowOld("OutboundProxy")
                            dbRowNew("OutboundPort") = dbRowOld("OutboundPort")
                        Else
                            dbRowNew("OutboundProxy") = ""
                            ' Below VERS_SIP_OUTBOUND the outbound proxy is blank and its port is
                            ' 5060.
                            dbRowNew("OutboundPort") = 5060
                        End If

                        '*****************************************************
                        '* vvv Version 4.10.171 adds SIP Address Description vvv
                        '*****************************************************
                        If (OldDBVersion >= VERS_SIP_ADDR) Then
                            dbRowNew("Description") = dbRowOld("Description")
                        Else
                            dbRowNew("Description") = ""
                        End If

                        '*****************************************************
                        '* vvv Version 4.10.184 adds codectype, CHUP timeouts vvv
                        '*****************************************************
                        If (OldDBVersion >= VERS_CHANNEL_TIMERS) Then
                            ' Channel timers arrive at VERS_CHANNEL_TIMERS and are 0 before.
                            ' ImportSIPExtensions reads these SIPCHANNELS values for older
                            ' snapshots.
                            dbRowNew("IdleTimeout") = dbRowOld("IdleTimeout")
                            dbRowNew("CallTimer") = dbRowOld("CallTimer")
                        Else
                            dbRowNew("IdleTimeout") = 0
                            dbRowNew("CallTimer") = 0
                        End If

                        '*****************************************************
                        '* vvv Version 4.10.185 Add DNS SRV use vvv
                        '*****************************************************
                        If (OldDBVersion >= VERS_SIP_SERVERS) Then
                            dbRowNew("DNSSrv") = dbRowOld("DNSSrv")
                        Else
                            dbRowNew("DNSSrv") = False
                        End If

                        '*****************************************************
                        '* vvv Version 4.10.188 Add SIP Relay Tone vvv
                        '*****************************************************
                        If (OldDBVersion >= VERS_SIP_RELAY_TONE) Then
                            dbRowNew("RelayTone") = dbRowOld("RelayTone")
                        Else
                            dbRowNew("RelayTone") = ""
                        End If

                        '************************************************
                        '*** COPY ROW TO NEW ARRAY                    ***
                        '************************************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)

                        '******************************************************
                        '* vvv CONVERT TABLES IF NO EXTENSIONS (1.0 or less) vvv
                        '******************************************************
                        If (NoExtension) Then
                            '************************************************
                            '*** VERSIONS 1.0 and below do not have
                            '*** any records in the SIPEXTENSIONS table
                            '*** SO CONVERT TO ONE ROW WITH THE 
                            '*** APPROPRIATE INFORMATION
                            '************************************************
                            dbRowExt = dbData.Tables(ExtName).NewRow()
                            dbRowExt("MacNum") = dbRowOld("MacNum")
                            dbRowExt("Channel") = dbRowOld("Channel")
                            dbRowExt("ExtensionNum") = 1
                            dbRowExt("ExtensionID") = ""
                            dbRowExt("Description") = ""
                            ' StorePlay, PlayCount, AnnounceAll and OverrideAll move from the
                            ' channel row to the extension. ExtensionID and Description start
                            ' empty and both timers at 0.
                            dbRowExt("StorePlay") = dbRowOld("StorePlay")
                            dbRowExt("PlayCount") = dbRowOld("PlayCount")
                            dbRowExt("AnnounceAll") = dbRowOld("AnnounceAll")
                            dbRowExt("OverrideAll") = dbRowOld("OverrideAll")
                            dbRowExt("IdleTimeout") = 0
                            dbRowExt("CallTimer") = 0

                            '******************************************************
                            '* vvv NightRing and PreAnnounce vvv
                            '******************************************************
                            If (OldDBVersion >= 9) Then
                                ' NightRing and PreAnnounce are read from the channel row from
                                ' version 9 on; below it they are False and True.
                                dbRowExt("NightRing") = dbRowOld("NightRing")
                                dbRowExt("PreAnnounce") = dbRowOld("PreAnnounce")
                            Else
                                dbRowExt("NightRing") = False
                                dbRowExt("PreAnnounce") = True
                            End If

                            dbData.Tables(ExtName).Rows.Add(dbRowExt)
                        End If
                    End If
                Next

                '***********************************************
                '*** SAVE SIPCHANNELS DATA ROWS IN NEW DATAFILE  ***
                '***********************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                ' Channel rows are saved before extension rows, and each adapter is disposed as
                ' soon as its table is written.
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing

                '********************************************
                '*** SAVE SIPEXT DATA ROWS IN NEW DATAFILE  ***
                '********************************************
                If (NoExtension) Then
                    dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt3)
                    dbDataAdapt3.InsertCommand = dbCmdBuilder.GetInsertCommand()
                    dbDataAdapt3.Update(dbData, ExtName)
                    dbCmdBuilder.Dispose()
                    dbCmdBuilder = Nothing
                    dbDataAdapt3.Dispose()
                    dbDataAdapt3 = Nothing
                End If
            End If

            '**************************
            '* FINALIZE CONVERSION
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportSIPExtensions
    '* Abstract: This method copies the SIPEXTENSIONS table from one version of a database
    '*           to another
    '* Inputs OldDBVersion : The version number of the input table
    '*        DropMacs : Set of MAC addresses of any device that was dropped
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportSIPExtensions(ByVal OldDBVersion As Int32, _
                                         ByVal DropMacs As HashSet(Of String)) As Boolean
        ' Copies SIPEXTENSIONS rows for kept devices. From VERS_SIP_EXT_TIMERS the idle and call
        ' timers come from the extension row itself. For older snapshots they are 0, except for
        ' Channel 9999, whose timers come from the matching SIPCHANNELS row that ImportSIPChannels
        ' has already written to the new database; that import must run first.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbRowChnl As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbDataAdapt3 As OleDb.OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim ChnlName As String
        Dim sCmd As String


        Try
            Dim sMacNum As String
            Dim nCall As Integer
            Dim Find(1) As Object
            Dim idleTimeout As Int32
            Dim callTimer As Int32

            '*** INITIALIZE CONVERSION ***
            OldName = "SIPExtOld"
            NewName = "SIPExtNew"
            ChnlName = "SIPCHANNELS"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM SIPEXTENSIONS"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*******************************************************************
                '* vvv IMPORT THE DATA FROM OLD TO NEW DB vvv
                '*******************************************************************
                '*** Older versions import timers from channel data
                If (OldDBVersion < VERS_SIP_EXT_TIMERS) Then
                    ' Only SIPCHANNELS rows with Channel 9999 are loaded, read from dbConnNew,
                    ' because they are the only rows looked up below.
                    sCmd = "SELECT * FROM SIPCHANNELS WHERE Channel=" & CStr(9999)
                    dbDataAdapt3 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                    dbDataAdapt3.FillSchema(dbData, SchemaType.Source, ChnlName)
                    dbDataAdapt3.Fill(dbData, ChnlName)
                End If

                For Each dbRowOld In dbData.Tables(OldName).Rows

                    '*************************************************
                    '*** CHECK IF ROW SHOULD BE DROPPED (RFS LSS) ***
                    '*************************************************
                    If (Not (DoDropRow(dbRowOld, DropMacs))) Then
                        '****************************
                        '* CREATE ROW FOR NEW SIPEXT
                        '****************************
                        dbRowNew = dbData.Tables(NewName).NewRow()

                        'LOAD PRIMARY KEY VALUES TO FIND ASSOC ROWS
                        sMacNum = CType(dbRowOld("MacNum"), String)
                        nCall = CType(dbRowOld("Channel"), Integer)

                        ' The MacNum and Channel read above are reused as the key for the timer
                        ' lookup.
                        dbRowNew("MacNum") = sMacNum
                        dbRowNew("Channel") = nCall
                        dbRowNew("ExtensionNum") = dbRowOld("ExtensionNum")
                        dbRowNew("ExtensionID") = dbRowOld("ExtensionID")
                        dbRowNew("StorePlay") = dbRowOld("StorePlay")
                        dbRowNew("PlayCount") = dbRowOld("PlayCount")
                        dbRowNew("AnnounceAll") = dbRowOld("AnnounceAll")
                        dbRowNew("OverrideAll") = dbRowOld("OverrideAll")
                        dbRowNew("NightRing") = dbRowOld("NightRing")
                        dbRowNew("PreAnnounce") = dbRowOld("PreAnnounce")

                        ' The description arrives at VERS_SIP_ADDR and is blank before it.
                        If (OldDBVersion >= VERS_SIP_ADDR) Then
                            dbRowNew("Description") = dbRowOld("Description")
                        Else
                            dbRowNew("Description") = ""
                        End If

                        'SET THE DEFAULTS
                        idleTimeout = 0
                        ' Timers start at 0, so any path that finds nothing still writes a defined
                        ' value.
                        callTimer = 0
                        If (OldDBVersion >= VERS_SIP_EXT_TIMERS) Then
                            'USE THE VALUES FROM THE EXTENTION ROW IF OK VERSION
                            idleTimeout = CType(dbRowOld("IdleTimeout"), Integer)
                            callTimer = CType(dbRowOld("CallTimer"), Integer)

                        ElseIf (nCall = 9999) Then
                            'OBTAIN THE TIMER VALUES FROM THE SIPCHANNELS VALUES
                            Find(0) = sMacNum
                            ' Rows.Find matches the array against the primary key that FillSchema
                            ' set on the SIPCHANNELS table, so MacNum then Channel must follow the
                            ' key's column order. If no row matches, both timers stay 0.
                            Find(1) = nCall
                            dbRowChnl = dbData.Tables(ChnlName).Rows.Find(Find)
                            If (dbRowChnl IsNot Nothing) Then
                                idleTimeout = CType(dbRowChnl("IdleTimeout"), Integer)
                                callTimer = CType(dbRowChnl("CallTimer"), Integer)
                            End If
                        End If

                        dbRowNew("IdleTimeout") = idleTimeout
                        dbRowNew("CallTimer") = callTimer

                        '****************************************
                        '*** COPY ROW TO NEW ARRAY            ***
                        '****************************************
                        dbData.Tables(NewName).Rows.Add(dbRowNew)
                    End If
                Next

                '**************************************
                '* SAVE DATA IN DATAFILE  
                '**************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)

                dbCmdBuilder.Dispose()
                dbDataAdapt2.Dispose()
                dbCmdBuilder = Nothing
                dbDataAdapt2 = Nothing

                ' dbDataAdapt3 exists only for snapshots below VERS_SIP_EXT_TIMERS, hence the
                ' Nothing test.
                If (dbDataAdapt3 IsNot Nothing) Then
                    dbDataAdapt3.Dispose()
                    dbDataAdapt3 = Nothing
                End If
            End If

            '***********************
            '* FINALIZE CONVERSION
            '***********************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    '***********************************************************************************
    '* Name: ImportSubnets
    '* Abstract: This method copies the SUBNETS table from one version of a database
    '*           to another
    '* Inputs: OldDBVersion : The version number of the input table
    '* Return: True is successful, False if failed
    '***********************************************************************************
    Private Function ImportSubnets(ByVal OldDBVersion As Int32) As Boolean
        ' Copies subnets in SeqNum order, passing each description through FixStringForTool.
        ' NetMask and Gateway are blank below VERS_SUBNET_VALS, and the DNS servers below
        ' VERS_DNS_SERVERS. No DropMacs filter applies, because no MacNum is read from these rows.
        Dim dbRowNew As DataRow
        Dim dbRowOld As DataRow
        Dim dbData As DataSet
        Dim dbDataAdapt As OleDb.OleDbDataAdapter
        Dim dbDataAdapt2 As OleDb.OleDbDataAdapter
        Dim dbCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Dim NumRows As Int32
        Dim OldName As String
        Dim NewName As String
        Dim sCmd As String

        Try
            '*** INITIALIZE CONVERSION ***
            OldName = "SubnetsOld"
            NewName = "SubnetsNew"

            '*************************************************************
            '*** COPY THE CONGIGURATION FROM OLD TO NEW DB             ***
            '*************************************************************
            sCmd = "SELECT * FROM SUBNETS ORDER BY SeqNum"
            dbData = New DataSet()
            dbDataAdapt = New OleDb.OleDbDataAdapter(sCmd, dbConnOld)
            dbDataAdapt.FillSchema(dbData, SchemaType.Source, OldName)
            dbDataAdapt.Fill(dbData, OldName)
            NumRows = dbData.Tables(OldName).Rows.Count

            '*** COPY DATA IF NOT EMPTY ***
            If (NumRows > 0) Then
                dbDataAdapt2 = New OleDb.OleDbDataAdapter(sCmd, dbConnNew)
                dbDataAdapt2.FillSchema(dbData, SchemaType.Source, NewName)

                '*********************************************************
                '*** IMPORT THE DATA FROM OLD TO NEW DB                ***
                '*********************************************************
                For i = 0 To (NumRows - 1)
                    dbRowOld = dbData.Tables(OldName).Rows(i)
                    dbRowNew = dbData.Tables(NewName).NewRow()
                    dbRowNew("Subnet") = dbRowOld("Subnet")
                    ' A null Description cannot be converted by CStr, so such a row makes the
                    ' subnet import fail.
                    dbRowNew("Description") = FixStringForTool(CStr(dbRowOld("Description")))
                    ' SeqNum is copied unchanged, so the order read here is kept in the new file.
                    dbRowNew("SeqNum") = dbRowOld("SeqNum")

                    '********************************************************
                    '* vvv Version 1.0 Upgrades add Mask and Gateway vvv
                    '********************************************************
                    If (OldDBVersion >= VERS_SUBNET_VALS) Then
                        dbRowNew("NetMask") = dbRowOld("NetMask")
                        dbRowNew("Gateway") = dbRowOld("Gateway")
                    Else
                        dbRowNew("NetMask") = ""
                        dbRowNew("Gateway") = ""
                    End If

                    '********************************************************
                    '* vvv Version 1.2 adds DNS servers vvv
                    '********************************************************
                    If (OldDBVersion >= VERS_DNS_SERVERS) Then
                        dbRowNew("DNS1") = dbRowOld("DNS1")
                        dbRowNew("DNS2") = dbRowOld("DNS2")
                    Else
                        dbRowNew("DNS1") = ""
                        dbRowNew("DNS2") = ""
                    End If

                    ' Each subnet row is added to the target table even when none of its optional
                    ' columns exist in the source, so no subnet is lost on upgrade.
                    dbData.Tables(NewName).Rows.Add(dbRowNew)
                Next

                '****************************************
                '*** SAVE DATA ROWS IN NEW DATAFILE  ***
                '****************************************
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapt2)
                dbDataAdapt2.InsertCommand = dbCmdBuilder.GetInsertCommand()
                dbDataAdapt2.Update(dbData, NewName)
                dbCmdBuilder.Dispose()
                dbCmdBuilder = Nothing

                '**************************
                '* FINALIZE
                '**************************
                dbDataAdapt2.Dispose()
                dbDataAdapt2 = Nothing
            End If

            '**************************
            '* FINALIZE (2nd part)
            '**************************
            dbDataAdapt.Dispose()
            dbData.Dispose()
            dbDataAdapt = Nothing
            dbData = Nothing

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

End Class
