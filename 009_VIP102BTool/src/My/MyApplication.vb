Option Explicit On
Option Strict On

Imports Nortavio.LogWriters

Imports VoipDataAccess
Imports VoipDeviceInfo
Imports VoipShared

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            'this flag is only used for program shutdown troubleshooting
            'the program will close down too soon in VS if this it False
            'because Me.Shutdown is not subscribed to (this may change)
            Const use_splash As Boolean = True

            Dim bRun As Boolean
            Dim sFatalError As String
            Dim sMsg As String
            Dim sMsg2 As String
            Dim iVersion As Integer
            Dim bToolWasActive As Boolean

            Dim bDBVerStored As Boolean
            Dim bWriteToolVer As Boolean
            Dim bFoundOK As Boolean
            Dim sMsgIcon As MessageBoxIcon
            Dim hmsDefaultPassActive As HashSet(Of String)
            Dim sVIPTrackLive As String
            Dim sVIPTrackBackup As String
            Dim sVIPTrackChg As String
            Dim iDBVersion As DBFileTypes
            Dim expResult As ExportLogResult
            Dim bDBConverted As Boolean
            Dim hmLoadItems As HashSet(Of DBConvert.DataFlags) = Nothing
            Dim sFTPLicenseKey As String
            Dim sFTPLicenseName As String
            Dim objFTPLicense As VoipShell.LicenseInfo

            Dim sFilePathConvertLog As String
            Dim fsConvertLog As FileStreamWithBackup
            Dim dtlConvertLog As DatedTextTraceListener
            Dim objProcLog As Process

            Dim DialogResult As System.Windows.Forms.DialogResult

            Try

                ' bRun gates every stage below. The first failure sets sFatalError and skips all
                ' later stages, so that message is the one shown at the end.
                bRun = True
                bWriteToolVer = False
                sFatalError = ""
                bToolWasActive = False
                sMsgIcon = MessageBoxIcon.Error

                ' These sets are created before any check that can fail, so they exist even when
                ' startup is cancelled.
                VOL_STATES = New clsVolStates
                ADD_SUPER_IPS = New HashSet(Of String)
                ADD_SUPER_CODES = New HashSet(Of String)
                UNLOCKED_MACS = New HashSet(Of String)

                'run only one copy of the application
                If bRun Then
                    ' bFoundOK receives createdNew, so it is False when another process already
                    ' holds this name. AppMutex is kept in a field so it stays alive for the whole
                    ' run.
                    AppMutex = New System.Threading.Mutex(False, "NortavioVIP102BToolMutex", bFoundOK)
                    If bFoundOK AndAlso Environment.OSVersion.Platform = PlatformID.Unix Then bFoundOK = LockInstanceFile()
                    If bFoundOK Then
                        'Keep Alive
                        GC.KeepAlive(AppMutex)
                    Else
                        sMsgIcon = MessageBoxIcon.Information
                        sFatalError = Me.Info.Title & " is already running."
                        bRun = False
                    End If
                End If

                'see if we need to display UI to the user
                'if the form and splash are not already existing then force their creation 
                If bRun Then
                    ' The form is created only after the single-instance check passes. In Finally
                    ' it is disposed on a cancelled start or shown on a good one.
                    MainForm = frmMaine.DefInstance
                End If
                If (bRun And use_splash) Then
                    SplashManager.ShowSplash()
                End If

                If bRun Then
                    SplashManager.UpdateStatus("Initializing settings...")
                    'load system settings
                    bFoundOK = InitSysOptions()

                    If Not bFoundOK Then
                        sFatalError = "Unable to initialize system settings.  The program cannot continue."
                        bRun = False
                    End If
                End If

                'set application paths
                If bRun AndAlso Not (VoipShared.InitApplicationPaths(True)) Then
                    sFatalError = "Unable to initialize application file paths.  The program cannot continue."
                    bRun = False
                End If

                'retrieve the database password
                If bRun AndAlso Not VoipShared.InitDBPassword() Then
                    sFatalError = "Unable to initialize data access settings.  The program cannot continue."
                    bRun = False
                End If

                'load the registry settings
                If bRun Then
                    modRegSettings.InitRegistryValues()
                End If

                'validate DB before it is used
                If bRun Then
                    SplashManager.UpdateStatus("Loading data access components...")
                    ' The host is disposed right after preloading. Only the providers it loads are
                    ' wanted here.
                    Using objTemp As New VoipDataAccess.AccessHost
                        objTemp.PreloadProviders()
                    End Using
                End If

                If bRun Then
                    Try
                        'setup logging
                        SplashManager.UpdateStatus("Initializing log file...")

                        sFilePathConvertLog = IO.Path.Combine(VoipShared.PATH_DATA, "VIP102Tool.log")

                        ' Append keeps earlier entries across runs, and FileShare.Read lets the
                        ' log be opened while the tool is running.
                        fsConvertLog = New FileStreamWithBackup(sFilePathConvertLog, 2000000L, 10, IO.FileMode.Append, IO.FileShare.Read)
                        dtlConvertLog = New DatedTextTraceListener(fsConvertLog)
                        dtlConvertLog.AddBlankLines = True
                        ' AutoFlush writes each entry straight to the file, so entries made before
                        ' a crash are kept.
                        Trace.AutoFlush = True
                        ' Clearing first removes the default listener, so trace output goes only
                        ' to this file.
                        Trace.Listeners.Clear()
                        Trace.Listeners.Add(dtlConvertLog)
                    Catch ex As Exception
                        'ignore log errors here
                        'any other real problem with file creation will be encountered later
                    End Try
                End If

                If bRun Then
                    SplashManager.UpdateStatus("Initializing device information...")
                    'Setup the device information and read in any user or file devices immediately so they
                    'are visible in the SiteBrowser immediately from the DevConds table.  The user and file devices
                    'will be updated from the new Devices table in frmSiteBrowser_Load
                    DEVINFO = New VoipDeviceInfo.DeviceInfo

                    bFoundOK = DEVINFO.InitDeviceInfo()
                    If Not bFoundOK Then
                        sFatalError = "Device information and settings could not be initialized."
                        bRun = False
                    End If
                End If

                If bRun Then
                    SplashManager.UpdateStatus("Validating system database...")

                    'validate the database before it is used
                    iDBVersion = DBFileTypes.None
                    ' The current file wins when both names exist. The legacy file is ignored when
                    ' SYSTEM_DB and OLD_SYSTEM_DB name the same file, because that file is really
                    ' the current one.
                    If IO.File.Exists(SYSTEM_DB) Then
                        iDBVersion = DBFileTypes.Current
                    ElseIf IO.File.Exists(OLD_SYSTEM_DB) Then
                        'check for legacy DB, but skip if default is still using an old DB name (such as during test builds)
                        If (StrComp(SYSTEM_DB, OLD_SYSTEM_DB, CompareMethod.Text) <> 0) Then
                            iDBVersion = DBFileTypes.Legacy
                        End If
                    End If

                    If iDBVersion = DBFileTypes.None Then
                        'none available - install default
                        bRun = CreateDefaultDatabase(sFatalError)
                    Else

                        ' A legacy file gets iVersion 0 with bDBVerStored True. That sends it down
                        ' the upgrade path below, which converts it through GetLocalToolLoadItems
                        ' or replaces it with the default.
                        If (iDBVersion = DBFileTypes.Legacy) Then
                            'just skip if possible legacy DB so current tool DB can be created from scratch
                            iVersion = 0
                            bToolWasActive = False
                            bDBVerStored = True
                        Else

                            'check the DB version
                            Using tmpDB As New VoipDataAccess.BaseAccess(VoipShared.SYSTEM_DB, VoipShared.DB_PASSWD, DEVINFO, False)
                                'ignore a connection failure here
                                'it will be reported later
                                If tmpDB.Connect Then
                                    ' A False result, or no connection at all, leaves bDBVerStored
                                    ' False. The user is then offered the default database.
                                    bDBVerStored = tmpDB.DBVersion_GetDBVersion(iVersion)
                                    ' The active flag is read only from databases at version 88 or
                                    ' later. Older ones keep bToolWasActive False.
                                    If bDBVerStored AndAlso iVersion >= 88 Then
                                        bToolWasActive = tmpDB.DBInfo_GetToolActive
                                    End If

                                    'clear out any existing version, or blank for old storage
                                    tmpDB.DBVersion_WriteToolVersion(String.Empty)
                                End If
                            End Using

                        End If

                        If Not bDBVerStored Then
                            'cannot read the DB
                            sMsg = "Unable to determine system database version.  The program installation or existing database may be corrupt.  " & _
                                   "Do you want to delete all tool settings, such as Network Definitions, and use the default values?"

                            DialogResult = SplashManager.ShowMessageBox( _
                                New MessageBoxParams(sMsg, "Use Defaults", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2))
                            If (DialogResult = Windows.Forms.DialogResult.Yes) Then
                                bRun = ReplaceSysDatabaseWithDefault(iDBVersion, sFatalError)
                            Else
                                'user does not want to use defaults 
                                bRun = False
                            End If

                        Else
                            ' DEFAULT_DB is needed whenever the stored version is not 271 or a
                            ' repair is due. Every such path may fall back to copying the default,
                            ' so its absence is fatal up front.
                            If (iVersion <> 271 Or bToolWasActive) AndAlso Not IO.File.Exists(DEFAULT_DB) Then
                                'validate the default DB
                                sFatalError = "MISSING FILE : " & DEFAULT_DB
                                bRun = False
                            End If

                            If bRun Then
                                ' A database newer than 271 cannot be downgraded. It can only be
                                ' replaced with the default, or startup stops.
                                If iVersion > 271 Then
                                    sMsg = "Saved settings from a previously installed newer version of the tool must be removed to continue.  Do you want to remove them now?"

                                    DialogResult = SplashManager.ShowMessageBox( _
                                        New MessageBoxParams(sMsg, "Remove Settings", MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
                                    If (DialogResult = Windows.Forms.DialogResult.Yes) Then
                                        bRun = ReplaceSysDatabaseWithDefault(iDBVersion, sFatalError)
                                    Else
                                        bRun = False
                                    End If

                                ElseIf iVersion < 271 Or bToolWasActive Then

                                    'inform user that current database is still active
                                    'by a prior instance of the tool and may be repaired
                                    If bToolWasActive Then
                                        Trace.WriteLine("Previous shutdown was unexpected.  Database repair will be attempted.")
                                    End If

                                    'an upgrade or possible repair is needed
                                    'get the list of items requiring an upgrade or repair
                                    hmLoadItems = GetLocalToolLoadItems()
                                    ' With nothing to load there is nothing to convert, so the
                                    ' file is replaced with the default without asking.
                                    If hmLoadItems.Count = 0 Then
                                        bRun = ReplaceSysDatabaseWithDefault(iDBVersion, sFatalError)
                                    Else

                                        ' A database already at 271 reaches here only because the
                                        ' last shutdown left it active, so this is a repair rather
                                        ' than an upgrade.
                                        If (iVersion < 271) Then
                                            SplashManager.UpdateStatus("Upgrading system database...")
                                        ElseIf bToolWasActive Then
                                            SplashManager.UpdateStatus("Repairing system database...")
                                        End If

                                        If ConvertSystemDatabase(iDBVersion, hmLoadItems) Then
                                            'upgrade/repair succeeded
                                            'indicate database was converted for reporting later
                                            bDBConverted = True
                                        Else
                                            'cannot upgrade
                                            sMsg = "A required upgrade of saved settings from a previous instance of the tool was attempted but failed.  " & _
                                                   "Do you want to use the default settings instead?"

                                            DialogResult = SplashManager.ShowMessageBox( _
                                                New MessageBoxParams(sMsg, "Use Defaults", MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
                                            If (DialogResult = Windows.Forms.DialogResult.Yes) Then
                                                bRun = ReplaceSysDatabaseWithDefault(iDBVersion, sFatalError)
                                            Else
                                                'user does not want to use defaults 
                                                bRun = False
                                            End If

                                        End If
                                    End If

                                End If
                            End If
                        End If

                    End If
                End If

                'setup the system database
                If bRun Then
                    ' This runs again on every path, including conversion and replacement. The
                    ' version is re-read from the file actually in place and must be exactly 271.
                    SplashManager.UpdateStatus("Initializing system database...")

                    'we have a valid database file to work with
                    'go ahead and establish the main connection
                    If Not IO.File.Exists(SYSTEM_DB) Then
                        sFatalError = "MISSING FILE : " & SYSTEM_DB
                        bRun = False
                    Else
                        dbAccess = New VoipDataAccess.BaseAccess(SYSTEM_DB, DB_PASSWD, DEVINFO, False)
                        dbAccess.SynchMode = VoipDataAccess.DataSupport.MiscSupport.SynchModes.Normal
                        dbAccess.JournalMode = VoipDataAccess.DataSupport.MiscSupport.JournalModes.Wal

                        If Not dbAccess.Connect Then
                            sFatalError = "Unable to connect to the system database.  Please ensure that the program was installed correctly."
                            bRun = False
                        ElseIf Not dbAccess.DBVersion_GetDBVersion(iVersion) Then
                            'this should only fail if there was a failure in an upgrade attempt started before
                            'can just make note of it for help in diagnostics
                            sFatalError = "Unable to determine system database version.  Please ensure that the program was installed correctly."
                            bRun = False
                        ElseIf iVersion <> 271 Then
                            'the correct version must be in use to proceed
                            sFatalError = "Incorrect version of the system database.  Please ensure that the program was installed correctly."
                            bRun = False
                        Else

                            'now set the flag for tool active
                            'this is done after all other DB validation so that tool detection can be performed by an installer without confusion
                            bWriteToolVer = dbAccess.DBInfo_SetToolActive(True)

                            If Not InitSystemDatabase() Then
                                sFatalError = "Fatal Error : The system database could not be initialized."
                                bRun = False
                            End If

                        End If
                    End If
                End If

                'setup PASS_TRACK and default passwords, if possible
                If bRun Then
                    SplashManager.UpdateStatus("Loading additional settings...")
                    hmsDefaultPassActive = DEVINFO.GetAllDefaultPasswords()

                    sVIPTrackLive = IO.Path.Combine(VoipShared.PATH_DATA, "VIP102Info.txt")
                    sVIPTrackBackup = IO.Path.Combine(VoipShared.PATH_DATA, "VIP102Info_Backup.txt")
                    sVIPTrackChg = IO.Path.Combine(VoipShared.PATH_DATA, "VIP102Info_Change.txt")

                    PASS_TRACK = New clsPassTrack(hmsDefaultPassActive)
                    PASS_TRACK.InitFromFiles(sVIPTrackLive, sVIPTrackBackup, sVIPTrackChg)
                End If

                'manage the network license for EDT FTP before a SiteBrowser can be created
                If bRun Then
                    'Single FTP connections may be created from different threads.
                    'So license for each thread is always used.
                    sFTPLicenseKey = "YOUR-FTP-LICENSE-KEY"
                    sFTPLicenseName = "YOUR-FTP-LICENSE-OWNER"

                    objFTPLicense = New VoipShell.LicenseInfo(sFTPLicenseName, sFTPLicenseKey)
                    VoipShell.EdtFileClient.SetFTPLicense(objFTPLicense) 'for Utility
                    VIP102BTool.Contacts.JobExporter.SetFTPLicense(objFTPLicense) 'for SiteBrowser

                End If

                'report any warnings or errors in a log file if the database was converted
                If bRun Then
                    If (bDBConverted) Then
                        SplashManager.UpdateStatus("Exporting conversion log...")

                        expResult = ExportConvertLogRecords(True, SYSTEM_DB)

                        If expResult.HasErrorsToShow Then
                            sMsg = "Errors or warnings may have occurred while upgrading the system database.  Do you want to view the conversion log?"

                            If (SplashManager.ShowMessageBox(New MessageBoxParams(sMsg, "View Conversion Log", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)) = Windows.Forms.DialogResult.Yes) Then

                                objProcLog = Nothing
                                Try
                                    If (IO.File.Exists(expResult.LogFile)) Then
                                        ' Opening the file path starts whatever program is
                                        ' associated with it. A missing file, an exception, or no
                                        ' Process object returned all show the error box in
                                        ' Finally.
                                        objProcLog = Process.Start(expResult.LogFile)
                                    End If
                                Catch ex As Exception
                                    Trace.WriteLine(ex.ToString)
                                Finally
                                    If (objProcLog Is Nothing) Then
                                        sMsg2 = "Failed to open the conversion log located at:" & vbNewLine & vbNewLine _
                                              & expResult.LogFile
                                        SplashManager.ShowMessageBox(New MessageBoxParams(sMsg2, "Log Error", MessageBoxButtons.OK, MessageBoxIcon.Error))
                                    End If
                                End Try

                            End If
                        End If
                    End If
                End If

                If bRun Then
                    'Return to the foreground.
                    SplashManager.ForceToTop()
                Else
                    ' Setting e.Cancel stops the application from running the main form. Finally
                    ' also uses it to decide between cleanup and showing the form.
                    e.Cancel = True

                    'there was a fatal error during startup that requires the program to exit
                    If sFatalError.Length = 0 Then
                        sMsgIcon = MessageBoxIcon.Error
                        sFatalError = "The program could not be initialized.  Please ensure that it is installed correctly."
                    End If
                    SplashManager.ShowMessageBox(New MessageBoxParams(sFatalError, Me.Info.Title, MessageBoxButtons.OK, sMsgIcon))
                End If

            Catch ex As Exception
                e.Cancel = True

                Trace.WriteLine(ex.ToString)
                sFatalError = "The program could not be initialized." & vbCrLf & vbCrLf & ex.Message
                SplashManager.ShowMessageBox(New MessageBoxParams(sFatalError, Me.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error))
            Finally
                ' Cleanup runs for both a cancelled start and a caught exception.
                If e.Cancel Then
                    'shutting down; the active flag is cleared only if it was set here
                    DestoryDataConnection(bWriteToolVer)

                    'make sure splash form is closed just in case
                    SplashManager.CloseSplash(True)
                End If

                Try
                    'note: The MainForm object is destroyed and recreated in frmMaine.OnMainFormClosed on successful end of program.
                    If (MainForm IsNot Nothing) Then
                        If (e.Cancel = True) Then
                            If Not MainForm.IsDisposed Then MainForm.Dispose()
                        Else
                            MainForm.Show()
                            MainForm.Activate()
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
            End Try

        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            Try
                ' A normal shutdown always clears the active flag. If this does not happen, the
                ' next start treats the database as needing repair.
                DestoryDataConnection(True)

                'shutdown the log file
                Trace.Flush()
                ' Close flushes and closes the file listener added at startup, so nothing is
                ' traced to the file after this.
                Trace.Close()
            Catch ex As Exception
                'ignore
            End Try
        End Sub

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Try
                ' e.ExitApplication is left as is, so the framework's default handling decides
                ' whether the program exits.
                Trace.WriteLine("UNHANDLED EXCEPTION : " & e.Exception.ToString)
            Catch ex As Exception
                'ignore...logging failure
            End Try
        End Sub

        Private m_InstanceLock As IO.FileStream

        ''' <summary>
        ''' Under Mono a named mutex is seen only inside its own process, so there the one-copy rule
        ''' is kept by a lock on a file in the temp folder, held for the whole run (the system drops
        ''' it when the process ends). False when another copy holds the lock.
        ''' </summary>
        Private Function LockInstanceFile() As Boolean
            m_InstanceLock = New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), "NortavioVIP102BToolMutex-" & Environment.UserName & ".lock"),
                                               IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            Try
                m_InstanceLock.Lock(0, 1)
                Return True
            Catch ex As IO.IOException
                m_InstanceLock.Dispose()
                Return False
            End Try
        End Function

        'only clear the active flag if the program database is being shut down for good
        Friend Sub DestoryDataConnection(ByVal ClearActive As Boolean)
            Try
                'shutdown the main data access connection
                'by default clear the activity flag indicating that it was properly shut down
                If (dbAccess IsNot Nothing) Then
                    dbAccess.Disconnect(ClearActive)
                    dbAccess.Dispose()
                    dbAccess = Nothing
                End If
            Catch ex As Exception
                'ignore
            End Try
        End Sub

        Private Function ConvertSystemDatabase(ByVal FileType As VoipShared.DBFileTypes, ByVal LoadItems As HashSet(Of DBConvert.DataFlags)) As Boolean
            Dim sErrMsg As String = ""
            Dim bRunOK As Boolean = False
            Dim sTmpFile As String = ""
            Dim sInputFile As String
            Dim prvDBtype As VoipDataAccess.DataCommon.DataProviders
            Dim clsCancel As System.Threading.CancellationTokenSource = Nothing

            Try
                ' GetTempFileName creates an empty file. It is removed in Finally whether or not
                ' the conversion worked.
                sTmpFile = IO.Path.GetTempFileName

                clsCancel = New System.Threading.CancellationTokenSource

                If (FileType = DBFileTypes.Legacy) Then
                    sInputFile = OLD_SYSTEM_DB
                    prvDBtype = VoipDataAccess.DataCommon.DataProviders.MSAccess
                Else
                    sInputFile = SYSTEM_DB
                    prvDBtype = VoipDataAccess.DataCommon.DataProviders.SQLite
                End If

                If Not IO.File.Exists(sInputFile) Then
                    'DB file to convert is not available
                    'this should always exist given possible DB types (legacy or current) specified
                    sErrMsg = "MISSING FILE : " & sInputFile
                Else

                    Dim converter As New DBConvert(DEVINFO, False)

                    ' The cancel control is shown only when a legacy (Access) file is converted,
                    ' and it is hidden again as soon as ConvertDB returns.
                    If (prvDBtype = VoipDataAccess.DataCommon.DataProviders.MSAccess) Then
                        SplashManager.ShowCancel(clsCancel)
                    End If

                    Dim bConverted As Boolean = converter.ConvertDB(sInputFile, prvDBtype, sTmpFile, DEFAULT_DB, DB_PASSWD, LoadItems, clsCancel.Token, sErrMsg)
                    SplashManager.HideCancel()

                    If bConverted Then
                        'database upgraded OK
                        'replace the original database with the upgraded version
                        If Nortavio.Common.FileControl.CopyFile(sTmpFile, SYSTEM_DB) Then
                            'overwrite original succeeded
                            bRunOK = True

                            'move the legacy file aside once it has been converted
                            If (FileType = DBFileTypes.Legacy) Then
                                Nortavio.Common.FileControl.MoveFile(sInputFile, OLD_CONVERT_DB)
                            End If
                        Else
                            ' A message set by the converter is kept in preference to this generic
                            ' one.
                            If sErrMsg.Length = 0 Then
                                sErrMsg = "Unable to replace system database"
                            End If
                        End If
                    End If

                End If

            Catch ex As Exception
                ' An exception is logged only, and the result stays False. sErrMsg may still hold
                ' an earlier message, which Finally reports.
                Trace.WriteLine(ex.ToString)
            Finally
                Nortavio.Common.FileControl.RemoveFile(sTmpFile)

                SplashManager.HideCancel()

                If clsCancel IsNot Nothing Then
                    clsCancel.Dispose()
                    clsCancel = Nothing
                End If

                If Not bRunOK Then
                    If sErrMsg.Length = 0 Then
                        Trace.WriteLine("Database Upgrade Failed")
                    Else
                        Trace.WriteLine("Database Upgrade Failed : " & sErrMsg)
                    End If
                End If
            End Try

            Return bRunOK
        End Function

        ''' <summary>
        ''' Returns False with ErrorMsg set when the default file is missing, cannot be copied, or
        ''' an exception occurs. On success ErrorMsg is empty.
        ''' </summary>
        Private Function CreateDefaultDatabase(ByRef ErrorMsg As String) As Boolean
            Dim bRunOK As Boolean = False

            Try

                ErrorMsg = ""

                SplashManager.UpdateStatus("Creating system database...")

                'database file was not found
                'copy the default db file to the system location
                If Not IO.File.Exists(DEFAULT_DB) Then
                    'still can't validate a database
                    ErrorMsg = "MISSING FILE : " & DEFAULT_DB
                ElseIf Not Nortavio.Common.FileControl.CopyFile(DEFAULT_DB, SYSTEM_DB) Then
                    'still can't validate a database
                    ErrorMsg = "MISSING FILE : " & SYSTEM_DB
                Else
                    'default DB is in place
                    bRunOK = True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                ErrorMsg = "Database Creation Failed : " & ex.Message
            End Try

            Return bRunOK
        End Function

        ''' <summary>
        ''' Runs inside one transaction on dbAccess, which must already be connected. A failed
        ''' synchronize still lets the cleanup steps run, but the result is False.
        ''' </summary>
        Private Function InitSystemDatabase() As Boolean
            Dim bRunOK As Boolean
            Dim sTrans As String = ""

            Try
                bRunOK = True

                If Not dbAccess.Transaction_Begin(sTrans) Then
                    bRunOK = False
                Else
                    If Not dbAccess.DevConds_Synchronize() Then
                        bRunOK = False
                    End If

                    'cleanup a prior instance of the tool
                    ClearLocalToolData()
                    dbAccess.Boxes_DeleteAll(True)
                    dbAccess.Boxes_ClearAllVerified()
                    dbAccess.Boxes_ClearAllAskedUnsecure()
                    dbAccess.Boxes_ClearAllUpdateAndReplaced()
                    ' This replaces the blank tool version written during validation.
                    dbAccess.DBVersion_WriteToolVersion(modVIPTool.WhoAmIVers.ToString)

                End If

            Catch ex As Exception
                bRunOK = False
                Trace.WriteLine(ex.ToString)
            Finally
                ' The commit runs in Finally on every path. A failed commit also makes the result
                ' False.
                If Not dbAccess.Transaction_Commit(sTrans) Then
                    bRunOK = False
                End If
            End Try

            Return bRunOK
        End Function

        ''' <summary>
        ''' Returns False with a message in ErrorMsg on every failure path, because of the fallback
        ''' text in Finally.
        ''' </summary>
        Private Function ReplaceSysDatabaseWithDefault(ByVal FileType As VoipShared.DBFileTypes, ByRef ErrorMsg As String) As Boolean
            Dim bRunOK As Boolean = False
            Dim bCanReplace As Boolean = False

            Try

                ErrorMsg = ""

                'remove any possible legacy version
                If (FileType = DBFileTypes.Legacy) Then
                    bCanReplace = True
                    Nortavio.Common.FileControl.MoveFile(OLD_SYSTEM_DB, OLD_CONVERT_DB)
                ElseIf Nortavio.Common.FileControl.RemoveFile(SYSTEM_DB) Then
                    bCanReplace = True
                End If

                If bCanReplace Then
                    bRunOK = CreateDefaultDatabase(ErrorMsg)
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                ErrorMsg = "Database Replacement Failed : " & ex.Message
            Finally
                If Not bRunOK And ErrorMsg.Length = 0 Then
                    ErrorMsg = "Unable to remove saved settings.  The program cannot continue."
                End If
            End Try

            Return bRunOK
        End Function

    End Class

End Namespace
