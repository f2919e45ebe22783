Imports System.IO
Imports System.Threading
Imports Nortavio.Common
Imports VoipDeviceInfo

Partial Public Class DBConvert
    Implements IDisposable
    Implements IProgressEvent

#Region "Private (Database Conversion) Routines"

    ''' <summary>
    ''' Converts SrcFile into a current-format database at DstFile. All work happens on two
    ''' temporary files. The source is copied first and opened only through that copy. The
    ''' output is built in a copy of DefaultFile, and DstFile is written only after every
    ''' selected step and the finalization have succeeded. An empty LoadItems selects every kind
    ''' of data. Returns True only when DstFile was written. Otherwise ErrorMsg usually explains
    ''' why, and a cancellation with no other error is reported as aborted. Progress is raised
    ''' for each step that actually runs.
    ''' </summary>
    Public Function ConvertDB(ByVal SrcFile As String, ByVal SrcProvider As DataCommon.DataProviders, ByVal DstFile As String, ByVal DefaultFile As String,
                               ByVal DBPasswd As String, ByVal LoadItems As HashSet(Of DataFlags), ByVal Token As CancellationToken, ByRef ErrorMsg As String) As Boolean

        ' Result is set to True in one place only, right after the destination copy succeeds.
        ' Every Return hands back its value as it stands, so each failure, cancellation or early
        ' exit yields False.
        Dim Result As Boolean
        ' Version comes from the first DBVERSION row of the source copy. It stays 0 when that row
        ' is never read, but every later use sits behind a check that ErrorMsg is empty and no
        ' cancellation was requested, so a 0 here is never acted on.
        Dim Version As Integer
        ' Cnt keeps its default of 0 when the box count is skipped or throws, and the logging step
        ' then treats the source as holding no boxes.
        Dim Cnt As Integer
        ' SqlCmd is reused for each of the three queries in this method: the source version row,
        ' the template version and the box count.
        Dim SqlCmd As String
        Dim LogTxt As String
        ' Both temporary names start empty, and the Finally block deletes a file only when its
        ' name is non-empty. An exit before a temporary file is requested therefore deletes
        ' nothing.
        Dim TemporaryOldFile As String = ""
        Dim TemporaryNewFile As String = ""
        Dim DBTag As String = ""
        ' ToolVers is used only in the rejection messages, the conversion log and as an argument
        ' to FinalizeConvert. It starts empty, so an early failure leaves it empty for those uses.
        Dim ToolVers As String = ""
        Dim DR As DataRow
        ' AllOK is assigned once, just before the audio group step, and is read only there.
        Dim AllOK As Boolean
        ' SkipBoxIDs is replaced by a new empty set before any step can use it, so this initial
        ' Nothing is never passed to an import.
        Dim SkipBoxIDs As HashSet(Of String) = Nothing

        ' All nine selection flags start False. Each one is assigned in the If/Else below, which
        ' fixes the selection before any connection or file work begins.
        Dim LoadJobInfo As Boolean = False
        Dim LoadDevices As Boolean = False
        Dim LoadScope As Boolean = False
        Dim LoadSecurity As Boolean = False
        Dim LoadSubnets As Boolean = False
        Dim LoadNetOptions As Boolean = False
        Dim LoadIgnore As Boolean = False
        Dim LoadEncryptCache As Boolean = False
        Dim LoadCSR As Boolean = False

        Try
            ' Result is reset explicitly, so the only way it becomes True is the successful
            ' destination copy near the end.
            Result = False
            ' ErrorMsg is ByRef, so whatever the caller passed in is discarded. Every step guard
            ' reads ErrorMsg.Length, which needs a non-null string. This empty string lets those
            ' guards pass until the first step fails.
            ErrorMsg = ""

            ' Progress counters restart from zero on each call, so a reused instance does not
            ' continue from the previous conversion's values.
            m_LoadStep = 0
            ' Both progress fields are shared with RaiseProgress and the import methods through
            ' the instance, which is why they are reset here rather than held in locals.
            m_LoadProgress = 0
            ' A fresh set for each call keeps box IDs from a previous conversion out of this one.
            ' The same object is then handed by reference to every import that takes SkipBoxIDs,
            ' so all of them see one shared set.
            SkipBoxIDs = New HashSet(Of String)
            ' This first progress event is raised before any validation, so a caller receives it
            ' even when the run fails on the next check.
            RaiseProgress("Preparing to convert database...")

            ' An empty LoadItems selects every kind of data. A null LoadItems throws here and
            ' ends in the outer Catch with ErrorMsg left empty.
            If LoadItems.Count = 0 Then
                ' With nothing selected, all nine flags are turned on. That includes security,
                ' which still needs AllowSecurity as well before any security step runs.
                LoadJobInfo = True
                LoadDevices = True
                LoadScope = True
                LoadSecurity = True
                LoadSubnets = True
                LoadNetOptions = True
                LoadIgnore = True
                LoadEncryptCache = True
                LoadCSR = True
            Else
                ' Each flag comes from a Contains test against one DataFlags value. A set holding
                ' only Devices and Subnets enables those two flags and leaves the other seven
                ' False. Any value outside these nine has no effect here.
                LoadJobInfo = LoadItems.Contains(DataFlags.JobInfo)
                LoadDevices = LoadItems.Contains(DataFlags.Devices)
                LoadScope = LoadItems.Contains(DataFlags.ScopeDefs)
                LoadSecurity = LoadItems.Contains(DataFlags.Security)
                LoadSubnets = LoadItems.Contains(DataFlags.Subnets)
                LoadNetOptions = LoadItems.Contains(DataFlags.NetOptions)
                LoadIgnore = LoadItems.Contains(DataFlags.IgnoreList)
                LoadEncryptCache = LoadItems.Contains(DataFlags.EncryptCache)
                LoadCSR = LoadItems.Contains(DataFlags.CSRInfo)
            End If

            ' CLOSE ALL CONNECTIONS
            If Not CloseConnections() Then
                ' A False return from CloseConnections ends the run before any file is checked or
                ' copied.
                ErrorMsg = "Unable to initialize data connections"
                ' The jump goes straight to the Return at CloseAndExit. The Finally block still
                ' runs, and since no temporary name has been set yet, nothing is deleted.
                GoTo CloseAndExit
            End If

            ' SrcFile is checked before anything is copied, so a missing source produces a message
            ' that names the path rather than a generic copy failure.
            If Not File.Exists(SrcFile) Then
                ErrorMsg = "MISSING FILE : " + SrcFile
                GoTo CloseAndExit
            End If

            ' The template is checked together with the source because the output is built
            ' from a copy of it.
            If Not File.Exists(DefaultFile) Then
                ' A missing template is reported with its own path, in the same MISSING FILE form
                ' as a missing source.
                ErrorMsg = "MISSING FILE : " + DefaultFile
                GoTo CloseAndExit
            End If

            ' The two path strings are compared without regard to case. They are not resolved
            ' to full paths first.
            If (StrComp(SrcFile, DstFile, CompareMethod.Text) = 0) Then
                ' For example, "C:\Data\Site.db" and "c:\data\SITE.DB" are refused as equal.
                ' "Site.db" and "C:\Data\Site.db" differ as strings and pass this check even when
                ' they name the same file.
                ErrorMsg = "Source and Destination files must be different"
                GoTo CloseAndExit
            End If

            ' Refused up front so the run does not reach the final copy only to fail writing
            ' over a directory.
            If Directory.Exists(DstFile) Then
                ' Only the directory case is refused here. An existing file at DstFile is accepted
                ' and is overwritten only by the final copy.
                ErrorMsg = "Destination file matches an existing directory name"
                GoTo CloseAndExit
            End If

            ' MAKE A TEMPORARY COPY OF THE DATABASE FILES
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' Analysis starts only when every earlier check passed and no cancellation is
                ' pending. From this point every block repeats that same two-part guard.
                RaiseProgress("Analyzing source file...")
                ' Path.GetTempFileName creates a uniquely named empty file in the user's temp
                ' folder, which the copy then fills. The source connection is opened on this
                ' copy, never on SrcFile.
                TemporaryOldFile = Path.GetTempFileName
                ' A False return from FileControl.CopyFile sets ErrorMsg. That makes every later
                ' guard in this method skip its step, including the connection to the copy.
                If Not FileControl.CopyFile(SrcFile, TemporaryOldFile) Then
                    ErrorMsg = "Unable to create temporary copy of the source file"
                End If
            End If

            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' Only the attribute of the copy is cleared, so SrcFile keeps its own
                ' attributes.
                If Not FileControl.ClearReadOnly(TemporaryOldFile) Then
                    ' This message is used whenever ClearReadOnly reports a failure on the
                    ' temporary copy.
                    ErrorMsg = "The source file is read-only"
                End If
            End If

            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' The source host is a field, like m_HostNew, so any member of the partial class
                ' can reach it without an argument. That includes the import methods and
                ' CloseConnections. It is opened on the temporary copy with the caller's provider
                ' and password.
                m_HostOld = New AccessHost(TemporaryOldFile, DBPasswd, SrcProvider, True)
                ' The source copy gets the same in-memory journal mode that the output file gets
                ' below.
                m_HostOld.JournalMode = DataSupport.MiscSupport.JournalModes.Memory
                ' A failed connect leaves m_HostOld assigned but unconnected. The version read
                ' below is then skipped because ErrorMsg is already set.
                If Not m_HostOld.Connect() Then
                    ErrorMsg = "Unable to connect to the source file"
                End If

                If ErrorMsg.Length = 0 Then
                    ' OBTAIN THE CURRENT DB VERSION INFORMATION
                    SqlCmd = "SELECT * FROM DBVERSION"
                    ' Only the first row of DBVERSION is read, and an empty table rejects the
                    ' file. DBVersion and DBTag must be non-null here. ToolVers may be null
                    ' and then becomes an empty string, so the Len checks below work.
                    Using DT As DataTable = m_HostOld.FillDataTable("DBVERSION", SqlCmd)
                        ' A DBVERSION table with no rows sets the message here, and the tag and
                        ' version checks that follow are skipped.
                        If DT.Rows.Count = 0 Then
                            ErrorMsg = "Unable to retrieve source file version information"
                        Else
                            DR = DT.Rows(0)
                            ' CInt accepts any value the provider returns that Visual Basic can
                            ' convert to Integer, including numeric text. A value it cannot
                            ' convert throws and leaves the method through the outer Catch.
                            Version = CInt(DR("DBVersion"))
                            DBTag = CStr(DR("DBTag"))
                            ' IsNull tests for DBNull, which is how a DataRow holds a database
                            ' null. CStr cannot convert DBNull, so this test has to come before
                            ' the conversion.
                            If DR.IsNull("ToolVers") Then
                                ToolVers = ""
                            Else
                                ToolVers = CStr(DR("ToolVers"))
                            End If
                        End If
                    End Using
                End If

                If ErrorMsg.Length = 0 Then
                    ' A file whose tag differs is refused before any version checks, whatever
                    ' version number it reports.
                    If DBTag <> VALID_DB_TAG Then
                        ' Any tag that differs from VALID_DB_TAG rejects the file here, and both
                        ' version checks below are skipped.
                        ErrorMsg = "The file is not valid for this tool or is corrupt"
                    End If
                End If

                If ErrorMsg.Length = 0 Then
                    ' A source equal to VERS_BOXES_ORIG_TYPE, the version the template must
                    ' have, is still converted; only newer files are refused. When ToolVers is
                    ' known it is appended as " - (<ToolVers>)".
                    If Version > VERS_BOXES_ORIG_TYPE Then
                        ' Example: a source reporting VERS_BOXES_ORIG_TYPE + 1 with ToolVers "Q"
                        ' gets "The file was created with a newer version of the tool - (Q)". With
                        ' an empty ToolVers the suffix is left off.
                        ErrorMsg = "The file was created with a newer version of the tool"
                        If Len(ToolVers) > 0 Then
                            ErrorMsg += " - (" + ToolVers + ")"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 Then
                    ' The accepted version range depends on the provider. MSAccess files are
                    ' refused when their version lies strictly between VERS_SECURE_MAP_SPLIT
                    ' and 100. SQLite files must be at least 100, so 99 is refused and 100
                    ' passes. Any other provider gets no range check here.
                    If SrcProvider = DataCommon.DataProviders.MSAccess Then
                        ' Combined with the newer-version check above, an MSAccess source is
                        ' accepted only at VERS_SECURE_MAP_SPLIT or below, or from 100 up to
                        ' VERS_BOXES_ORIG_TYPE.
                        If Version > VERS_SECURE_MAP_SPLIT And Version < 100 Then
                            ErrorMsg = "The file was created with an unrecognized tool"
                            If Len(ToolVers) > 0 Then
                                ErrorMsg += " - (" + ToolVers + ")"
                            End If
                        End If
                    ElseIf SrcProvider = DataCommon.DataProviders.SQLite Then
                        ' Combined with the newer-version check above, a SQLite source is accepted
                        ' only from 100 up to VERS_BOXES_ORIG_TYPE. A source at 99 gets this
                        ' message, plus the ToolVers suffix when one is known.
                        If Version < 100 Then
                            ErrorMsg = "The file was created with an unrecognized tool"
                            If Len(ToolVers) > 0 Then
                                ErrorMsg += " - (" + ToolVers + ")"
                            End If
                        End If
                    End If
                End If
            End If

            ' MAKE A RAM-DISK TEMPORARY COPY FOR THE NEW DATABASE
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' The template is prepared only after the source has passed every tag and version
                ' check, so a rejected source never causes a second temporary file.
                RaiseProgress("Initializing data file...")
                ' The output gets its own temporary name, separate from the source copy. Both can
                ' be open at once, and the Finally block removes each one separately.
                TemporaryNewFile = Path.GetTempFileName
                ' DefaultFile is only read by this copy. All later writes go to TemporaryNewFile,
                ' so the template stays unchanged for the next conversion.
                If Not FileControl.CopyFile(DefaultFile, TemporaryNewFile) Then
                    ErrorMsg = "Unable to create temporary data file"
                End If
            End If

            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' The output is always SQLite, whatever provider the source used.
                m_HostNew = New AccessHost(TemporaryNewFile, DBPasswd, DataCommon.DataProviders.SQLite, True)
                ' With the SQLite memory journal mode the rollback journal is kept in RAM, so
                ' no journal file is created next to the temporary file. Losing it on a crash
                ' only affects the temporary copy.
                m_HostNew.JournalMode = DataSupport.MiscSupport.JournalModes.Memory
                ' A failed connect to the template copy stops the run before the template version
                ' check.
                If Not m_HostNew.Connect() Then
                    ErrorMsg = "Unable to connect to the temporary data file"
                End If

                If ErrorMsg.Length = 0 Then
                    ' MAKE SURE WE HAVE THE RIGHT DEFAULT FILE
                    SqlCmd = "SELECT DBVersion FROM DBVERSION"
                    ' The log below records the result as version VERS_BOXES_ORIG_TYPE, so a
                    ' template of any other version is refused before anything is copied into
                    ' it.
                    If (m_HostNew.ExecuteIntQuery(SqlCmd) <> VERS_BOXES_ORIG_TYPE) Then
                        ' The template is checked through the output connection. A template that
                        ' opens but reports another version is refused before any log entry or
                        ' imported data is written into it.
                        ErrorMsg = "Incorrect version of the default database"
                    End If
                End If
            End If

            ' The box count is attempted only after both files are open and checked.
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' Counting boxes is best effort. An exception is swallowed and Cnt stays 0.
                ' Cnt is used only to decide whether the last known tool version is logged.
                Try
                    ' GET THE BOX COUNT
                    SqlCmd = "SELECT COUNT(*) FROM BOXES"
                    ' The count comes from the source copy through m_HostOld, not from the
                    ' template.
                    Cnt = m_HostOld.ExecuteIntQuery(SqlCmd)
                Catch ex As Exception
                End Try
            End If

            ' The log entries are handed to m_HostNew, which was opened on the temporary output.
            ' They reach DstFile only together with the converted data, when the final copy
            ' succeeds.
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' The slash and colons are escaped so they stay literal instead of becoming
                ' the current culture's date and time separators. The text always has the
                ' shape MM/dd/yyyy HH:mm:ss in local time.
                LogTxt = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", DateTime.Now)
                ' The timestamp becomes a prefix, giving "<timestamp> - Database Conversion" as
                ' the first log line.
                LogTxt = String.Format("{0} - Database Conversion", LogTxt)
                m_HostNew.DBLog_Add(DataCommon.LogMsgTypes.Info, LogTxt)
                ' The source path is logged as the caller passed it, not as the path of the
                ' temporary copy that was actually opened.
                LogTxt = String.Format("Source File : {0}", SrcFile)
                m_HostNew.DBLog_Add(DataCommon.LogMsgTypes.Info, LogTxt)
                ' For a source at version 8 this reads "Converting Database Version 8 to Version "
                ' followed by the value of VERS_BOXES_ORIG_TYPE.
                LogTxt = String.Format("Converting Database Version {0} to Version {1}", Version, VERS_BOXES_ORIG_TYPE)
                m_HostNew.DBLog_Add(DataCommon.LogMsgTypes.Info, LogTxt)
                ' Title and Version are read from the running application's assembly information,
                ' so the log names the program doing the conversion.
                LogTxt = String.Format("Conversion by {0} Version {1}", My.Application.Info.Title, My.Application.Info.Version)
                m_HostNew.DBLog_Add(DataCommon.LogMsgTypes.Info, LogTxt)
                ' ToolVers is logged only when the source count found at least one box. A
                ' failed count is treated as no boxes.
                If Cnt > 0 AndAlso Not String.IsNullOrWhiteSpace(ToolVers) Then
                    ' IsNullOrWhiteSpace also skips a ToolVers made only of spaces, although the
                    ' Len tests in the rejection messages above would still have appended one.
                    LogTxt = String.Format("Last Known Tool Version : {0}", ToolVers)
                    m_HostNew.DBLog_Add(DataCommon.LogMsgTypes.Info, LogTxt)
                End If
            End If

            ' From here on, every step runs only while ErrorMsg is still empty and no
            ' cancellation has been requested. The first failure therefore skips every later
            ' step. A cancellation request is only noticed between steps, never inside one.
            ' Many steps also depend on the source Version, so data that a given version does
            ' not hold is simply not imported.
            If LoadNetOptions Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' Network settings are the first import. Like the security steps at the end,
                    ' they take only Version and no SkipBoxIDs.
                    RaiseProgress("Loading Tool Network Settings...")
                    ' A False return from ImportNetOptions sets ErrorMsg, and with it every later
                    ' step in this method is skipped.
                    If Not ImportNetOptions(Version) Then
                        ErrorMsg = "Import of Tool Network Settings failed"
                    End If
                End If
            End If

            If LoadSubnets Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Subnets...")
                    ' Subnets are imported before the address table chosen just below, within the
                    ' same LoadSubnets selection.
                    If Not ImportSubnets(Version) Then
                        ErrorMsg = "Import of Subnets failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' Sources from VERS_SUBNET_REDESIGN on hold IPRANGES. Older sources hold
                    ' IPPOOL, which is copied under its own name.
                    If Version >= VERS_SUBNET_REDESIGN Then
                        RaiseProgress("Loading IP Address Ranges...")
                        ' IPRANGES is copied with the single-argument ImportTableData, so no skip
                        ' set is involved.
                        If Not ImportTableData("IPRANGES") Then
                            ErrorMsg = "Import of IP Address Ranges failed"
                        End If
                    Else
                        RaiseProgress("Loading IP Address Pool...")
                        ' IPPOOL also uses the single-argument copy. Only the table read and the
                        ' progress and error text differ from the IPRANGES branch.
                        If Not ImportTableData("IPPOOL") Then
                            ErrorMsg = "Import of IP Address Pool failed"
                        End If
                    End If
                End If
            End If

            If LoadIgnore Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' The ignore list has a fixed gate at version 3. A source below it skips the
                    ' list with no progress message and no error, and the run goes on.
                    If Version >= 3 Then
                        RaiseProgress("Loading Ignore List...")
                        If Not ImportTableData("IGNORELIST") Then
                            ErrorMsg = "Import of Ignore List failed"
                        End If
                    End If
                End If
            End If

            If LoadJobInfo Then
                ' Here the version test wraps the guards instead of sitting inside them. The
                ' result is the same, because each of the three job steps still checks ErrorMsg
                ' and the token first.
                If Version >= VERS_JOB_INFO Then
                    If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                        RaiseProgress("Loading Job Information...")
                        ' The three job tables run in this order, and a failure in any one skips
                        ' the steps after it.
                        If Not ImportTableData("JOBINFO") Then
                            ErrorMsg = "Import of Job Information failed"
                        End If
                    End If

                    If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                        RaiseProgress("Loading Job Notes...")
                        If Not ImportTableData("JOBNOTES") Then
                            ErrorMsg = "Import of Job Notes failed"
                        End If
                    End If

                    If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                        RaiseProgress("Loading Job Contacts...")
                        If Not ImportTableData("JOBCONTACTS") Then
                            ErrorMsg = "Import of Job Contacts failed"
                        End If
                    End If
                End If
            End If

            If LoadCSR Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_CSR_INFO Then
                        RaiseProgress("Loading CSR Settings...")
                        ' CSR settings are a single plain table copy, gated by VERS_CSR_INFO and
                        ' run without the skip set.
                        If Not ImportTableData("CSRINFO") Then
                            ErrorMsg = "Import of CSR Settings failed"
                        End If
                    End If
                End If
            End If

            If LoadEncryptCache Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_ENCRYPT_COMMS Then
                        RaiseProgress("Loading Encryption Cache...")
                        ' ENCRYPTCACHE is copied without SkipBoxIDs. ENCRYPTCOMMS in the device
                        ' block, under the same version gate, does receive the set.
                        If Not ImportTableData("ENCRYPTCACHE") Then
                            ErrorMsg = "Import of Encryption Cache failed"
                        End If
                    End If
                End If
            End If

            ' ImportBoxes runs before every other device step, and the same SkipBoxIDs set is
            ' then handed to the later per-device imports. Any new step that takes SkipBoxIDs
            ' has to stay after this call so it sees the set only once ImportBoxes has been
            ' given it.
            If LoadDevices Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Boxes...")
                    ' ImportBoxes is the first device step, so the shared set it receives is still
                    ' the empty one created at the start of the call.
                    If Not ImportBoxes(Version, SkipBoxIDs) Then
                        ErrorMsg = "Import of Boxes failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' Device features and feature definitions share a fixed gate at version 130. A
                    ' source at 129 skips both without any message.
                    If Version >= 130 Then
                        RaiseProgress("Loading Device Features...")
                        If Not ImportFeatures(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Device Features failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 130 Then
                        RaiseProgress("Loading Feature Definitions...")
                        ' Feature definitions use the ImportTableData form that also takes True
                        ' and SkipBoxIDs, unlike the plain single-argument copies such as JOBINFO.
                        If Not ImportTableData("FEATUREDEFS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Feature Definitions failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_ENCRYPT_COMMS Then
                        RaiseProgress("Loading Encryption Settings...")
                        ' Encryption settings are the last device step before the scope and audio
                        ' group block, which runs for scope-only selections too.
                        If Not ImportTableData("ENCRYPTCOMMS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Encryption Settings failed"
                        End If
                    End If
                End If
            End If

            ' Scope items and audio groups load when either devices or scope definitions were
            ' requested. With only LoadScope selected, ImportBoxes never ran, so SkipBoxIDs is
            ' still the empty set created at the start.
            If (LoadDevices Or LoadScope) Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SCOPE_VALUES Then
                        RaiseProgress("Loading Scope Definitions...")
                        ' Scope items use the same three-argument copy, with whatever the shared
                        ' set holds at this point.
                        If Not ImportTableData("SCOPEITEMS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Scope Definitions failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Audio Groups...")
                    ' AllOK is True exactly when devices are not being loaded. For sources
                    ' older than VERS_GROUPS_REDESIGN, a scope-only conversion therefore
                    ' imports no audio groups at all. ImportGroupsOLD runs only alongside the
                    ' devices.
                    AllOK = (Not LoadDevices)
                    ' Example: with only LoadScope selected and a source at VERS_GROUPS_REDESIGN
                    ' or later, the call is ImportGroupsNEW(Version, empty set, True). With
                    ' LoadDevices selected it gets the set as ImportBoxes left it, and False.
                    If Version >= VERS_GROUPS_REDESIGN Then
                        If Not ImportGroupsNEW(Version, SkipBoxIDs, AllOK) Then
                            ErrorMsg = "Import of Audio Groups failed"
                        End If
                    Else
                        ' Not AllOK is True exactly when LoadDevices is selected.
                        If Not AllOK Then
                            ' IT IS POSSIBLE THAT WE DON'T HAVE SCOPE DEFS TO MAKE BOTH
                            ' OLD AND NEW ENTRIES
                            If Not ImportGroupsOLD(Version, SkipBoxIDs) Then
                                ' Both audio group branches use the same error message, so the
                                ' message does not show which import failed.
                                ErrorMsg = "Import of Audio Groups failed"
                            End If
                        End If
                    End If
                End If
            End If

            If LoadDevices Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' From here on, steps run only when LoadDevices is selected, and they come
                    ' after scope items and audio groups.
                    If Version >= VERS_FILE_STORE Then
                        RaiseProgress("Loading File Store...")
                        If Not ImportTableData("FILESTORE", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of File Store failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SERIAL_CARDS Then
                        RaiseProgress("Loading Serial Cards...")
                        ' Serial cards are a plain three-argument copy, gated by
                        ' VERS_SERIAL_CARDS.
                        If Not ImportTableData("SERIALCARDS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Serial Cards failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_HYBRID_PROPS Then
                        RaiseProgress("Loading Hybrid Properties...")
                        ' Hybrid properties use a dedicated import that receives Version as well
                        ' as the shared set.
                        If Not ImportHybridProps(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Hybrid Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 83 Then
                        RaiseProgress("Loading Admin Properties...")
                        ' Admin properties use a fixed gate at version 83.
                        If Not ImportAdminProps(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Admin Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading Box Properties...")
                        ' Among the fixed numeric gates in this block, a source at version 7
                        ' passes those at 6 and skips those at 8 and above. It still gets network
                        ' data, channels, inputs, relays and the version-6 control group and I/O
                        ' steps.
                        If Not ImportProperties(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Box Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Device Network Data...")
                    ' Device network data, channels, inputs and relays have no version gate. They
                    ' run for every accepted source whenever devices are selected.
                    If Not ImportNetwork(Version, SkipBoxIDs) Then
                        ErrorMsg = "Import of Device Network Data failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Channels...")
                    If Not ImportChannels(Version, SkipBoxIDs) Then
                        ErrorMsg = "Import of Channels failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 144 Then
                        RaiseProgress("Loading Input Channels...")
                        ' Input channels need version 144. The inputs step right after it has no
                        ' gate and runs for every source.
                        If Not ImportInputChannels(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Input Channels failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Inputs...")
                    If Not ImportInputs(Version, SkipBoxIDs) Then
                        ErrorMsg = "Import of Inputs failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_GROUP_SELECT Then
                        RaiseProgress("Loading Input Group Selection...")
                        ' Input group selection comes right after the inputs and is gated by
                        ' VERS_GROUP_SELECT.
                        If Not ImportGroupSelect(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Input Group Selection failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 74 Then
                        RaiseProgress("Loading Hybrid Inputs...")
                        ' Hybrid inputs use a fixed gate at version 74.
                        If Not ImportHybridInputs(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Hybrid Inputs failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 102 Then
                        RaiseProgress("Loading Hunt Groups...")
                        ' Hunt groups need version 102 and use the three-argument copy.
                        If Not ImportTableData("HUNTGROUPS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Hunt Groups failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Relays...")
                    If Not ImportRelays(Version, SkipBoxIDs) Then
                        ErrorMsg = "Import of Relays failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading Relay Supervision...")
                        ' Relay supervision follows the ungated relay import and needs version 8.
                        If Not ImportTableData("RELAYSUPERVISE", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Relay Supervision failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 84 Then
                        RaiseProgress("Loading Flashers...")
                        ' Flashers need version 84. The flasher groups that follow have their own
                        ' constant gate.
                        If Not ImportFlashers(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Flashers failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_FLASH_GROUPS Then
                        RaiseProgress("Loading Flasher Groups...")
                        If Not ImportTableData("FLASHGROUPS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Flasher Groups failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_LED_CTRL Then
                        RaiseProgress("Loading Device LEDS...")
                        ' Device LED settings are gated by VERS_LED_CTRL and copied with the
                        ' shared set.
                        If Not ImportTableData("LEDCTRL", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Device LEDS failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 11 Then
                        RaiseProgress("Loading Group Member List...")
                        ' From VERS_GROUP_BITMAPS on, the member list is copied as stored.
                        ' Sources from version 11 up to that point go through
                        ' ImportGroupMemListOLD instead.
                        If Version >= VERS_GROUP_BITMAPS Then
                            If Not ImportTableData("GROUPMEMLIST", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Group Member List failed"
                            End If
                        Else
                            If Not ImportGroupMemListOLD(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of Group Member List failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Phone Book...")
                    ' From VERS_STATIC_CACHE_MERGE on, the phone book is copied without
                    ' SkipBoxIDs. Older sources go through ImportStaticCacheOLD, which does
                    ' receive the set.
                    If Version >= VERS_STATIC_CACHE_MERGE Then
                        ' STATICCACHE is copied with the single-argument ImportTableData.
                        If Not ImportTableData("STATICCACHE") Then
                            ErrorMsg = "Import of Phone Book failed"
                        End If
                    Else
                        If Not ImportStaticCacheOLD(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import and conversion of Phone Book failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Code Translation Entries...")
                    ' Code translation, CID ringing and comments have no version gate, and each
                    ' receives the shared set.
                    If Not ImportTableData("CODETRANS", True, SkipBoxIDs) Then
                        ErrorMsg = "Import of Code Translation Entries failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading CID Ringing Entries...")
                    If Not ImportTableData("CIDRINGING", True, SkipBoxIDs) Then
                        ErrorMsg = "Import of CID Ringing Entries failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    RaiseProgress("Loading Comments...")
                    If Not ImportTableData("COMMENTS", True, SkipBoxIDs) Then
                        ErrorMsg = "Import of Comments failed"
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Control Groups...")
                        ' RELAYGROUP is copied without the skip set, while its entries below
                        ' receive it.
                        If Not ImportTableData("RELAYGROUP") Then
                            ErrorMsg = "Import of Control Groups failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Control Group Conflicts...")
                        ' The control group steps share a fixed gate at version 6. The conflicts
                        ' step copies RELAYGROUPENTRY with the shared set.
                        If Not ImportTableData("RELAYGROUPENTRY", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Control Group Conflicts failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Control Group Members...")
                        'Not a table. Is a join with the Channels table and other relay tables
                        If Not ImportRelayGroupMems(Version) Then
                            ErrorMsg = "Import of Control Group Members failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading I/O Inputs...")
                        ' The I/O inputs and I/O relays steps use dedicated imports with the
                        ' shared set, both from version 6.
                        If Not ImportInputs848(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of I/O Inputs failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading I/O Relays...")
                        If Not ImportRelays848(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of I/O Relays failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Syslog Settings...")
                        ' Syslog, advanced network and broadcast subnet settings are
                        ' three-argument copies that share the version-6 gate.
                        If Not ImportTableData("SYSLOG", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Syslog Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Advanced Network Settings...")
                        If Not ImportTableData("ADVNETWORK", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Advanced Network Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 6 Then
                        RaiseProgress("Loading Subnet Broadcast Addresses...")
                        If Not ImportTableData("BROADSUBNETS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Subnet Broadcast Addresses failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading SIP Identities...")
                        ' SIP identities need version 8 and use a dedicated import.
                        If Not ImportSIPChannels(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Identities failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 11 Then
                        RaiseProgress("Loading SIP Extensions...")
                        If Not ImportSIPExtensions(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Extensions failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading SIP Extension Audio Groups...")
                        ' SIP audio groups need version 8, while SIP extensions above need 11. A
                        ' source at version 8, 9 or 10 therefore gets identities and audio groups
                        ' but no extensions.
                        If Not ImportSIPAudioGroups(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Extension Audio Groups failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 46 Then
                        RaiseProgress("Loading SIP Backup Servers...")
                        ' SIP backup servers need version 46.
                        If Not ImportSIPServers(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Backup Servers failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SIP_CONTROL Then
                        RaiseProgress("Loading SIP Control settings...")
                        If Not ImportTableData("SIPCONTROL", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Control settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading Audio Group DTMF strings...")
                        ' Audio group DTMF strings use a dedicated import from version 8.
                        If Not ImportGroupDTMF(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Audio Group DTMF strings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading Volume Offsets...")
                        If Not ImportTableData("VOLUMEOFFSETS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Volume Offsets failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 122 Then
                        RaiseProgress("Loading Miscellaneous Dial Codes...")
                        ' Miscellaneous dial codes need version 122.
                        If Not ImportTableData("CODEMISC", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Miscellaneous Dial Codes failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Code List...")
                            ' ImportCodeList runs for every source from version 8, whether or not
                            ' the separate entries step below applies.
                            If Not ImportCodeList(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of Code List failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            ' Separate code list entries are imported only from sources older
                            ' than VERS_CODE_LIST_MERGE.
                            If Version < VERS_CODE_LIST_MERGE Then
                                RaiseProgress("Loading Code List Entries...")
                                If Not ImportCodeListEntry(Version, SkipBoxIDs) Then
                                    ErrorMsg = "Import of Code List Entries failed"
                                End If
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 8 Then
                        RaiseProgress("Loading Time Zones...")
                        ' Time zones are a three-argument copy from version 8.
                        If Not ImportTableData("TIMEZONES", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Time Zones failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 11 Then
                        RaiseProgress("Loading Full Box List...")
                        ' The full box list uses a dedicated import from version 11.
                        If Not ImportBoxList(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Full Box List failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 11 Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Nortel Entries...")
                            ' This group of three tables shares the version-11 gate and runs in a
                            ' fixed order. A failure in the first skips the other two.
                            If Not ImportTableData("NORTEL", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Nortel Entries failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Nortel Mappings...")
                            If Not ImportTableData("NORTELMAPS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Nortel Mappings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Nortel Properties...")
                            If Not ImportTableData("NORTELPROPS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Nortel Properties failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SIP_ADDR Then
                        RaiseProgress("Loading SIP Address List...")
                        ' The SIP address list is gated by VERS_SIP_ADDR and copied with the
                        ' shared set.
                        If Not ImportTableData("SIPADDRESSLIST", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Address List failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_FAILOVER Then
                        RaiseProgress("Loading Failover Settings...")
                        If Not ImportTableData("FAILOVER", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Failover Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_ROUTER Then
                        RaiseProgress("Loading Router Inputs...")
                        ' Router inputs and outputs are separate steps under the same VERS_ROUTER
                        ' gate, with inputs first.
                        If Not ImportTableData("ROUTERINPUTS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Router Inputs failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_ROUTER Then
                        RaiseProgress("Loading Router Outputs...")
                        If Not ImportTableData("ROUTEROUTPUTS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Router Outputs failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 101 Then
                        RaiseProgress("Loading Virtual Relay Dial Codes...")
                        ' Virtual relay dial codes are copied before the virtual relays
                        ' themselves. Both need version 101.
                        If Not ImportTableData("VIRTCODES", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Virtual Relay Dial Codes failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 101 Then
                        RaiseProgress("Loading Virtual Relays...")
                        If Not ImportTableData("VIRTRELAYS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Virtual Relays failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 103 Then
                        RaiseProgress("Loading Day / Night Timings...")
                        ' Day and night timings need version 103.
                        If Not ImportTableData("DAYNIGHTTIMES", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Day / Night Timings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_VIDEO Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Video Version...")
                            ' The video group holds five tables under one gate. Each is checked
                            ' separately, so a failure in one skips the rest of the group.
                            If Not ImportTableData("VIDEOVERSION", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Video Version failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Video Parameters...")
                            If Not ImportTableData("VIDEOPARAMS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Video Parameters failed"
                            End If
                        End If
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Video Definitions...")
                            If Not ImportTableData("VIDEODEFS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Video Definitions failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Video Settings...")
                            If Not ImportTableData("VIDEOMAIN", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Video Settings failed"
                            End If
                        End If
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Video Configuration...")
                            If Not ImportTableData("VIDEOCONFIG", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Video Configuration failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 110 Then
                        RaiseProgress("Loading Serial Properties...")
                        ' Serial properties and strobe settings share a fixed gate at version 110
                        ' and each use a dedicated import.
                        If Not ImportSerialProps(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Serial Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 110 Then
                        RaiseProgress("Loading Strobe Settings...")
                        If Not ImportStrobe(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Strobe Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_POLYCOM Then
                        RaiseProgress("Loading Polycom Properties...")
                        ' This property table is a plain three-argument copy under its own
                        ' constant gate.
                        If Not ImportTableData("POLYCOM", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Polycom Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_CISTERA Then
                        RaiseProgress("Loading Cistera Properties...")
                        ' These properties use a dedicated import rather than a table copy, gated
                        ' by their own constant.
                        If Not ImportCistera(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Cistera Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 112 Then
                        RaiseProgress("Loading Clock Settings...")
                        ' Clock settings need version 112.
                        If Not ImportClockInfo(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Clock Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_VERSION_INFO Then
                        RaiseProgress("Loading Version Info...")
                        ' Version information uses a dedicated import gated by VERS_VERSION_INFO.
                        If Not ImportVersionInfo(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Version Info failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_INFORMACAST Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading InformaCast Settings...")
                            ' This group of three steps shares one version gate. The settings come
                            ' first through a dedicated import, then two tables through
                            ' ImportTableData.
                            If Not ImportICMain(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of InformaCast Settings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading InformaCast Servers...")
                            If Not ImportTableData("ICSERVERS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of InformaCast Servers failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading InformaCast Data...")
                            If Not ImportTableData("ICDATA", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of InformaCast Data failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SYNAPPS Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            ' "Revolution" is only display text for progress and error
                            ' messages. The tables read are SYNAPPSMAIN and SYNAPPSSERVERS.
                            RaiseProgress(String.Format("Loading {0} Settings...", "Revolution"))
                            If Not ImportTableData("SYNAPPSMAIN", True, SkipBoxIDs) Then
                                ErrorMsg = String.Format("Import of {0} Settings failed", "Revolution")
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress(String.Format("Loading {0} Servers...", "Revolution"))
                            ' The second step reuses the same display text, so both its progress
                            ' and its error messages name the group by it.
                            If Not ImportTableData("SYNAPPSSERVERS", True, SkipBoxIDs) Then
                                ErrorMsg = String.Format("Import of {0} Servers failed", "Revolution")
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 133 Then
                        RaiseProgress("Loading Signs...")
                        ' Signs need version 133 and use a dedicated import.
                        If Not ImportSigns(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Signs failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 208 Then
                        RaiseProgress("Loading Sign Brightness Levels...")
                        ' Steps run in the order listed, not in version order. Sign brightness at
                        ' 208 comes before countdown at 203, so a source at 205 gets countdown
                        ' settings but not brightness.
                        If Not ImportTableData("SIGNBRIGHTNESS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Sign Brightness Levels failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 203 Then
                        RaiseProgress("Loading Countdown Settings...")
                        If Not ImportTableData("COUNTDOWN", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Countdown Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_RCA_PROPS Then
                        RaiseProgress("Loading RCA Properties...")
                        If Not ImportTableData("RCAPROPS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of RCA Properties failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SNMP Then
                        RaiseProgress("Loading SNMP Settings...")
                        ' SNMP settings are a plain three-argument copy gated by VERS_SNMP.
                        If Not ImportTableData("SNMP", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of SNMP Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_THREAT_LEVELS Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Threat Level Indicator Settings...")
                            ' Threat level settings use a dedicated import. Their groups table
                            ' follows under the same gate.
                            If Not ImportThreatLevels(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of Threat Level Indicator Settings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Threat Level Groups...")
                            If Not ImportTableData("THREATGROUPS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Threat Level Groups failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_MQTT Then
                        RaiseProgress("Loading MQTT Settings...")
                        ' MQTT settings are a plain copy gated by VERS_MQTT.
                        If Not ImportTableData("MQTT", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of MQTT Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 206 Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Hardware Settings...")
                            ' Hardware and UPI settings share a gate at version 206, with hardware
                            ' first.
                            If Not ImportHWSettings(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of Hardware Settings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading UPI Settings...")
                            If Not ImportUPIProps(Version, SkipBoxIDs) Then
                                ErrorMsg = "Import of UPI Settings failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 211 Then
                        RaiseProgress("Loading Web Interface Settings...")
                        ' Web interface settings need version 211.
                        If Not ImportWebInterface(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Web Interface Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 212 Then
                        RaiseProgress("Loading Clock Gateway Settings...")
                        ' Clock gateway and time server settings both need version 212, with the
                        ' gateway import first.
                        If Not ImportClockGateway(Version, SkipBoxIDs) Then
                            ErrorMsg = "Import of Clock Gateway Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 212 Then
                        RaiseProgress("Loading Time Server Settings...")
                        If Not ImportTableData("TIMESERVERS", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Time Server Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_EMAIL Then
                        RaiseProgress("Loading Email Settings...")
                        ' Email and VLAN settings are plain copies, each under its own constant
                        ' gate.
                        If Not ImportTableData("EMAIL", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Email Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_VLAN Then
                        RaiseProgress("Loading VLAN Settings...")
                        If Not ImportTableData("VLAN", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of VLAN Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_DEVICE_SUPERVISION Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Device Supervision Settings...")
                            ' Device supervision settings are copied before the supervision items,
                            ' under one shared gate.
                            If Not ImportTableData("DEVSUPERPROPS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Device Supervision Settings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Device Supervision Items...")
                            If Not ImportTableData("DEVSUPERITEMS", True, SkipBoxIDs) Then
                                ErrorMsg = "Import of Device Supervision Items failed"
                            End If
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 223 Then
                        RaiseProgress("Loading Managed Files...")
                        ' Managed files need version 223.
                        If Not ImportTableData("MANAGEDFILES", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Web Managed Files failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 231 Then
                        RaiseProgress("Loading VM Info...")
                        ' VM info and WiFi settings share a gate at version 231.
                        If Not ImportTableData("VMINFO", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of VM Info failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 231 Then
                        RaiseProgress("Loading WiFi Settings...")
                        If Not ImportTableData("WIFI", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of WiFi Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= 234 Then
                        RaiseProgress("Loading IGMP Settings...")
                        ' IGMP settings need version 234.
                        If Not ImportTableData("IGMP", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of IGMP Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_RELAY_SCHEDULE Then
                        RaiseProgress("Loading Relay Schedules...")
                        ' Relay schedules and the lockdown list each have their own constant gate
                        ' and receive the shared set.
                        If Not ImportTableData("RELAYSCHEDULE", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Relay Schedules failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_LOCKDOWN_LIST Then
                        RaiseProgress("Loading Lockdown List...")
                        If Not ImportTableData("LOCKDOWN", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of Lockdown List failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_VPH_CONTROL Then
                        RaiseProgress("Loading VoIP Phone Settings...")
                        ' VoIP phone and SIP forwarding settings are plain three-argument copies
                        ' under separate gates.
                        If Not ImportTableData("VOIPPHONE", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of VoIP Phone Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_SIP_INTERCOM Then
                        RaiseProgress("Loading SIP Forwarding Settings...")
                        If Not ImportTableData("SIPINTERCOM", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of SIP Forwarding Settings failed"
                        End If
                    End If
                End If

                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    If Version >= VERS_EXT_SUPER_LIST Then
                        RaiseProgress("Loading External Supervision List...")
                        ' The external supervision list is the last device step. Only the security
                        ' steps follow.
                        If Not ImportTableData("EXTSUPERLIST", True, SkipBoxIDs) Then
                            ErrorMsg = "Import of External Supervision List failed"
                        End If
                    End If
                End If
            End If 'LoadDevices

            ' Security data needs both the LoadSecurity selection and AllowSecurity. With
            ' AllowSecurity False it is skipped without any message, even when requested.
            ' These steps take only Version and no SkipBoxIDs, and they run after all device
            ' data.
            If LoadSecurity And AllowSecurity Then
                If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                    ' SECURITY ENTRIES
                    If Version >= VERS_SECURE Then
                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security System Settings...")
                            ' The security steps run in a fixed order, mixing dedicated imports
                            ' and plain table copies. The first failure skips the rest.
                            If Not ImportSecureSystem(Version) Then
                                ErrorMsg = "Import of Security System Settings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security IDs...")
                            ' Security IDs, users, ports and groups are single-argument copies,
                            ' with no skip set.
                            If Not ImportTableData("SECUREIDS") Then
                                ErrorMsg = "Import of Security IDs failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Boxes...")
                            ' Security boxes, channels, channel mappings and group mappings each
                            ' use a dedicated import that receives only Version.
                            If Not ImportSecureBoxes(Version) Then
                                ErrorMsg = "Import of Security Boxes failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Users...")
                            If Not ImportTableData("SECUREUSERS") Then
                                ErrorMsg = "Import of Security Users failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Ports...")
                            If Not ImportTableData("SECUREPORTS") Then
                                ErrorMsg = "Import of Security Ports failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Channels...")
                            If Not ImportSecureChannels(Version) Then
                                ErrorMsg = "Import of Security Channels failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Channel Mappings...")
                            If Not ImportSecureChannelMaps(Version) Then
                                ErrorMsg = "Import of Security Channel Mappings failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Groups...")
                            If Not ImportTableData("SECUREGROUPS") Then
                                ErrorMsg = "Import of Security Groups failed"
                            End If
                        End If

                        If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                            RaiseProgress("Loading Security Group Mappings...")
                            If Not ImportSecureGroupMaps(Version) Then
                                ErrorMsg = "Import of Security Group Mappings failed"
                            End If
                        End If
                    End If
                End If
            End If

            ' CLOSE
            CloseConnections()

            ' CREATE A BACKUP
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' The progress step is set to a fixed value before finalizing, independent of
                ' how many import steps ran or were skipped by version or selection.
                m_LoadStep = 121
                ' Finalizing is reached only when every selected step that applied has succeeded
                ' and no cancellation has been seen.
                RaiseProgress("Finalizing data...")
                ' FinalizeConvert works on the temporary output file after the connections
                ' above were closed. It may fill ErrorMsg itself. On success ErrorMsg is
                ' cleared so the checks below pass. On failure its message is kept, and the
                ' generic message is used only when it left ErrorMsg empty.
                If FinalizeConvert(TemporaryNewFile, DBPasswd, Version, ToolVers, ErrorMsg) Then
                    ' Clearing ErrorMsg here also discards any text FinalizeConvert may have left
                    ' in it while still reporting success.
                    ErrorMsg = ""
                Else
                    If ErrorMsg.Length = 0 Then
                        ' A failure keeps any message FinalizeConvert set. The generic text
                        ' appears only when it set none.
                        ErrorMsg = "Unable to properly finalize data"
                    End If
                End If
            End If

            ' Example: if FinalizeConvert succeeds but cancellation is requested while it runs,
            ' ErrorMsg is empty yet this test fails. Nothing is copied, and the Else branch
            ' reports the run as aborted.
            If ErrorMsg.Length = 0 And (Not Token.IsCancellationRequested) Then
                ' This is the only place DstFile is written. Any earlier error or cancellation
                ' leaves an existing destination file as it was.
                If FileControl.CopyFile(TemporaryNewFile, DstFile) Then
                    ' The completion progress is raised only after DstFile has been written.
                    RaiseProgress("File Conversion Complete")
                    ' Result becomes True only after the destination copy succeeded and the
                    ' completion message was raised.
                    Result = True
                Else
                    ' When this copy fails, the finished temporary output is still deleted in the
                    ' Finally block, so the converted data is not kept anywhere.
                    ErrorMsg = "Unable to overwrite destination database"
                End If
            Else
                ' Cancellation is reported only when no step failed first. A message set by an
                ' earlier failure is kept instead.
                If ErrorMsg.Length = 0 AndAlso Token.IsCancellationRequested Then
                    ' When a step has already failed, the cancellation is not mentioned and the
                    ' step's own message stands.
                    ErrorMsg = "Database conversion was aborted"
                End If
            End If

' Early validation failures jump here with Result still False. The Finally block still runs after
' this Return, so on every exit path the connections are closed and any temporary file is removed.
CloseAndExit:
            ' The normal path and every GoTo end at this Return.
            Return Result

        Catch ex As Exception
            ' Any unexpected exception ends up here. That includes a null LoadItems, and a
            ' null DBVersion or DBTag value that CInt or CStr cannot convert. Only the trace
            ' gets the details, and ErrorMsg may still be empty. Callers must treat the False
            ' return as the failure signal, not a non-empty ErrorMsg.
            Trace.WriteLine(ex.ToString)
            ' No statement after Result = True can throw, so the value returned from here is
            ' always False.
            Return Result

        Finally
            ' Each cleanup has its own Try, so a failure while closing connections or deleting
            ' one file still lets the other temporary file be removed. CloseConnections also
            ' ran before finalizing, so a normal run calls it twice.
            Try
                ' A failure in this second close is only traced and cannot replace the value
                ' already being returned.
                CloseConnections()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Try
                ' An empty name means that temporary file was never requested.
                ' Path.GetTempFileName creates an empty file when it returns the name, so a
                ' copy that failed afterwards still leaves a file to delete here.
                If Len(TemporaryNewFile) > 0 Then
                    ' The output copy is removed even after a successful run, because DstFile now
                    ' holds its own copy.
                    FileControl.RemoveFile(TemporaryNewFile)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Try
                ' Only the copy is removed. SrcFile is only read, by the initial copy, and is
                ' never changed or deleted by this method.
                If Len(TemporaryOldFile) > 0 Then
                    FileControl.RemoveFile(TemporaryOldFile)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Try

    End Function

#End Region

End Class
