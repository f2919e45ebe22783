Imports System
Imports System.IO
Imports System.Text
Imports System.Threading
Imports ICSharpCode.SharpZipLib
Imports EnterpriseDT.Net
Imports EnterpriseDT.Net.Ftp
Imports Nortavio.Common

Namespace Contacts

    ''' <summary>
    ''' Packs a job folder into a password-protected zip and sends that file to a server over a
    ''' secure file-transfer client, reading the connection details from an encrypted settings file;
    ''' the stop signal, progress tracker and log writer are all optional, and each helper does
    ''' nothing when its object is null.
    ''' </summary>
    Friend Class JobExporter

        'Public Declarations
        Public Shared Sub SetFTPLicense(FTPLicense As VoipShell.LicenseInfo)
            ' A null license leaves the previously stored owner and key in place; the shared
            ' values are applied to every connection created later by InitializeFTP.
            If Not FTPLicense Is Nothing Then
                m_LicenseOwner = FTPLicense.LicenseOwner
                m_LicenseKey = FTPLicense.LicenseKey
            End If
        End Sub

        ''' <summary>
        ''' Any failure (null or empty name, a name that is empty after cleaning, a name already
        ''' present in the temp folder, or a create error) yields an empty string, so callers must
        ''' test the result's length rather than catch exceptions.
        ''' </summary>
        Public Shared Function GetExportFileName(JobName As String, UtcTimeStamp As DateTime) As String
            'This function will create a unique, thread-safe, temporary file name using the supplied job name. 
            'The file name will also be cleaned up to reflect the restrictions found in JobExchangeItem.
            'NOTE: The return file name is just the file name, it is not the file path

            Try
                'Cleanup the job name
                Dim CleanInvalidChar As Char
                Dim ZipFileName As String = ""
                If Not JobName Is Nothing Then
                    If JobName.Length > 0 Then
                        'Remove invalid file name characters
                        Dim CombinedName As String = JobName
                        'Now remove any invalid file name characters
                        For Each CleanInvalidChar In Path.GetInvalidFileNameChars()
                            ' Each invalid character is removed, not replaced, so a job named
                            ' "A?B" becomes "AB" before the space handling.
                            If CombinedName.Contains(CleanInvalidChar) Then
                                CombinedName = CombinedName.Replace(CleanInvalidChar, "")
                            End If
                        Next
                        CombinedName = removeSpace(CombinedName)
                        If CombinedName.Length > 0 Then
                            'Generate the temp file name
                            Dim TempFileName As String
                            Dim TempFilePath As String
                            '   Add the current time stamp
                            TempFileName = ContactSupport.GetUtcTimeString(UtcTimeStamp)
                            '   Remove the restricted characters from the UTC name. 
                            TempFileName = TempFileName.Replace(":", "_")
                            ' Colons and hyphens from the timestamp text become underscores, so a
                            ' part such as "12:30" turns into "12_30".
                            TempFileName = TempFileName.Replace("-", "_")
                            '   Add a little randomness in case two copies of the 102B tool open
                            '   up on the same machine.
                            Dim RandomNumber As Integer
                            ' Next with these bounds gives a six-digit value from 100000 to
                            ' 999998; seeding with the tick count means two calls in the same tick
                            ' get the same number, which is why the name is also tested on disk
                            ' below.
                            RandomNumber = New System.Random(System.Environment.TickCount).Next(100000, 999999)
                            '   Build the full temp file name.
                            TempFileName = TempFileName & "_" & RandomNumber & "_" & CombinedName & ".zip"
                            ' Any spaces still left anywhere in the assembled name, timestamp part
                            ' included, become underscores.
                            TempFileName = TempFileName.Replace(" ", "_")
                            'Now try to create the temp file
                            TempFilePath = Path.Combine(Path.GetTempPath, TempFileName)
                            ' An existing file of the same name makes the method return an empty
                            ' string instead of trying another random number.
                            If Not File.Exists(TempFilePath) Then
                                Try
                                    Dim TheTempFile As StreamWriter
                                    ' The file is created only to prove the name is usable in the
                                    ' temp folder; the Finally block deletes it, so only the name
                                    ' is returned and the caller builds its own path.
                                    TheTempFile = File.CreateText(TempFilePath)
                                    'Close and dispose of the temp file
                                    TheTempFile.Close()
                                    TheTempFile.Dispose()
                                    'At least for now, delete the temp file.
                                    'That is, we just wanted to test the file name
                                    'and see if we could actually create it.
                                    'check to see if the file now exists.
                                    If File.Exists(TempFilePath) = True Then
                                        ZipFileName = TempFileName
                                    End If

                                Catch ex As Exception
                                    'Exception creating the file
                                Finally
                                    'Be sure to delete the temp file
                                    FileControl.RemoveFile(TempFilePath)
                                End Try
                            End If 'if temp file of that name does not already exist
                        End If 'if name is valid
                    End If 'if JobName length is valid
                End If 'if Jobname is not nothing
                'Return what's been determined
                Return ZipFileName
            Catch ex As Exception
                ' Only errors outside the inner create attempt reach here; those inside it are
                ' swallowed and leave the name empty.
                Trace.WriteLine(ex.ToString)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Counts files recursively, e.g. a folder with 2 files and one subfolder holding 3 files
        ''' gives 5; a null or empty path gives 0.
        ''' </summary>
        Public Shared Function GetFolderFileCount(FolderPath As String) As Long
            Try
                Dim FileCount As Long = 0

                If Not FolderPath Is Nothing Then
                    If FolderPath.Length > 0 Then
                        'Count The Folder files
                        FileCount = Directory.GetFiles(FolderPath).Length
                        'Count the sub folder files
                        Dim FolderList As String()
                        Dim FolderIndex As Integer
                        Dim SubFileCount As Long
                        FolderList = Directory.GetDirectories(FolderPath)
                        For FolderIndex = 0 To FolderList.Length - 1
                            ' Each recursive call catches its own errors and returns 0, so an
                            ' unreadable subfolder adds nothing while the rest of the tree is
                            ' still counted.
                            SubFileCount = GetFolderFileCount(FolderList(FolderIndex))
                            FileCount = FileCount + SubFileCount
                        Next
                    End If
                End If
                'return the count
                Return FileCount

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Return 0
        End Function


        'Public constructors
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The parameterless constructor leaves all three collaborators null, which the private
        ''' helpers treat as "no stop, no progress, no log"; this one supplies them up front.
        ''' </summary>
        Public Sub New(Signal As clsStopSignal, Tracker As ProgressTracker, Logger As Nortavio.LogWriters.StaticLogWriter)
            m_StopSignal = Signal
            m_ItemTracker = Tracker
            m_LogWriter = Logger
        End Sub

        'Public Properties
        Public Property StopSignal As clsStopSignal
            Get
                Return m_StopSignal
            End Get
            Set(value As clsStopSignal)
                m_StopSignal = value
            End Set
        End Property

        ''' <summary>
        ''' Progress is reported per zipped file by CompressFolder and as a byte count during
        ''' upload, so the same tracker sees two different units.
        ''' </summary>
        Public Property ItemTracker() As ProgressTracker
            Get
                Return m_ItemTracker
            End Get
            Set(value As ProgressTracker)
                m_ItemTracker = value
            End Set
        End Property

        Public Property LogWriter() As Nortavio.LogWriters.StaticLogWriter
            Get
                Return m_LogWriter
            End Get
            Set(value As Nortavio.LogWriters.StaticLogWriter)
                m_LogWriter = value
            End Set
        End Property


        'Private methods
        Private Sub IncrementProgress()
            ' Errors from the tracker are traced and ignored so progress reporting can never abort
            ' a zip or an upload.
            Try
                If Not m_ItemTracker Is Nothing Then
                    m_ItemTracker.Increment()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Used only by the upload byte-count handler, which passes the count the transfer event
        ''' reports.
        ''' </summary>
        Private Sub SetProgress(DoneCount As Long)
            Try
                If Not m_ItemTracker Is Nothing Then
                    m_ItemTracker.SetDoneCount(DoneCount)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Reports False when no stop signal is set or when reading it throws, so work continues in
        ''' both cases.
        ''' </summary>
        Private Function IsStopped() As Boolean
            Dim StopFlag As Boolean = False

            Try
                If Not m_StopSignal Is Nothing Then
                    StopFlag = m_StopSignal.Stopped
                End If

                Return StopFlag
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Return StopFlag
        End Function

        ''' <summary>
        ''' Writes only when a log writer exists and has a non-empty file name; the Boolean is the
        ''' writer's own result and callers here ignore it.
        ''' </summary>
        Private Function WriteToLog(msgStr As String) As Boolean
            'Write the message string to the log file
            Dim Results As Boolean = False

            Try
                If Not m_LogWriter Is Nothing Then
                    If m_LogWriter.LogFileName.Length > 0 Then
                        Results = m_LogWriter.WriteMessage(msgStr)
                    End If
                End If

                Return Results

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Return Results
        End Function

        'Public methods

        Public Function ReadUploadSettings(FileName As String) As JobUploadSettings
            'If the file is a valid upload settings file, read and generate the
            'job upload settings object. Otherwise, null is returned.
            Dim Settings As JobUploadSettings = Nothing

            ' Returns Nothing for a null, empty or missing file name, for a failed decrypt or
            ' empty text, and for any exception.
            Try
                If Not FileName Is Nothing Then
                    If FileName.Length > 0 Then
                        If File.Exists(FileName) Then
                            'Read the file contents
                            Dim SrcText As String = ""
                            Dim Crypto As clsCryptoFile = New clsCryptoFile
                            ' DecryptFromFile fills SrcText through its ByRef argument and reports
                            ' success; the plain text is expected to hold key=value lines.
                            If Crypto.DecryptFromFile(FileName, SrcText) Then
                                If SrcText.Length > 0 Then
                                    'Attempt to extract each of the needed values
                                    Settings = New JobUploadSettings
                                    Settings.FileTag = GetItemValue(SrcText, "filetag")
                                    ' A missing key yields an empty string, and CInt of an empty
                                    ' or non-numeric string throws, so any bad numeric field makes
                                    ' the whole read return Nothing; missing text fields simply
                                    ' become empty strings.
                                    Settings.FileRev = CInt(GetItemValue(SrcText, "filerev"))
                                    Settings.ServerAddress = GetItemValue(SrcText, "serveraddress")
                                    Settings.ServerPort = CInt(GetItemValue(SrcText, "serverport"))
                                    Settings.UserName = GetItemValue(SrcText, "username")
                                    Settings.Password = GetItemValue(SrcText, "password")
                                    Settings.WorkingDir = GetItemValue(SrcText, "workingdir")
                                    Settings.Protocol = CInt(GetItemValue(SrcText, "protocol"))
                                    Settings.ConnectMode = CInt(GetItemValue(SrcText, "connectmode"))
                                    Settings.ConnectTimeout = CInt(GetItemValue(SrcText, "connecttimeout"))
                                End If 'If SrcText.Length > 0 Then
                            End If
                        End If 'If File.Exists(FileName) Then
                    End If 'If FileName.Length > 0 Then
                End If 'If Not FileName Is Nothing Then

                Return Settings

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Wraps the three-argument overload and discards the found flag, so a missing key and a
        ''' key with an empty value both come back as an empty string.
        ''' </summary>
        Private Function GetItemValue(FileText As String, KeyName As String) As String
            'Loop through the text and look for the keyname match
            Try
                'Use the multiline version
                Dim FoundKey As Boolean
                Return GetItemValue(FileText, KeyName, FoundKey)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            'Not found, return empty string
            Return ""
        End Function

        ''' <summary>
        ''' FoundItem tells a missing key apart from a present key with an empty value; it is set
        ''' False first so every exit leaves it defined.
        ''' </summary>
        Private Function GetItemValue(FileText As String, KeyName As String, ByRef FoundItem As Boolean) As String
            'Allow for muli-line, multi-items in the source FileText
            Try
                FoundItem = False
                ' The pattern anchors the key at the start of any line (Multiline), ignores case,
                ' takes everything up to the line break as the value and needs a line feed after
                ' it; the first matching line wins.
                Dim oRegex As System.Text.RegularExpressions.Regex
                'Build the regular expression that matches the row where the keyname is on the line
                oRegex = New System.Text.RegularExpressions.Regex("^" & KeyName & "=(?<datavalue>[^\r\n]*)\r*\n", RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                'See if we have a match
                Dim oMatch As System.Text.RegularExpressions.Match

                oMatch = oRegex.Match(FileText)
                If oMatch.Success Then
                    FoundItem = True
                    ' The captured value is trimmed, so "ServerPort= 2222 " followed by a line
                    ' break yields "2222".
                    Return Trim(oMatch.Groups("datavalue").Value)
                End If

                'Key not found
                Return ""

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            'Not found, return empty string
            Return ""
        End Function

        ''' <summary>
        ''' Returns True only when every file in the folder tree was written; a stop request or any
        ''' error returns False and leaves whatever was already written in the file.
        ''' </summary>
        Public Function BuildZipFile(FolderPath As String, FileName As String, Password As String) As Boolean
            Dim Results As Boolean = False
            Dim SuccessFlag As Boolean = False
            Dim FS As FileStream = Nothing
            Dim OS As Zip.ZipOutputStream = Nothing

            Try
                Results = False
                SuccessFlag = False

                'Setup the zip file
                If FolderPath.Length > 0 And FileName.Length > 0 Then
                    ' File.Create overwrites an existing file of the same name.
                    FS = File.Create(FileName)
                    OS = New Zip.ZipOutputStream(FS)
                    ' With IsStreamOwner set, closing the zip stream also closes FS, so the
                    ' Finally block's later FS.Close runs on an already closed stream.
                    OS.IsStreamOwner = True
                    OS.Password = Password
                    ' SharpZipLib levels run from 0 (store) to 9 (best); the constant sets a
                    ' moderate level.
                    OS.SetLevel(ZIP_COMPRESSION_LEVEL)

                    Dim FolderOffset As Integer
                    ' The offset skips the folder path plus its separator, e.g. "C:\Jobs\A" (9
                    ' chars) gives 10, so "C:\Jobs\A\x.txt" becomes entry "x.txt"; a path already
                    ' ending in "\" adds nothing.
                    FolderOffset = FolderPath.Length + If(FolderPath.EndsWith("\"), 0, 1)
                    If CompressFolder(FolderPath, OS, FolderOffset) Then
                        SuccessFlag = True
                    End If

                    'Close the stream
                    OS.Close()
                    OS.Dispose()
                    OS = Nothing
                    ' OS is set to Nothing above, so the Finally block only cleans up when an
                    ' exception interrupted the normal close.
                    Results = SuccessFlag

                End If

                Return Results
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                Try
                    ' Cleanup runs on both the success and error paths; close errors are ignored
                    ' so the result already chosen stands.
                    If Not OS Is Nothing Then
                        OS.Close()
                        OS.Dispose()
                        OS = Nothing
                    End If

                    If Not FS Is Nothing Then
                        FS.Close()
                        FS.Dispose()
                        FS = Nothing
                    End If
                Catch ex As Exception

                End Try
            End Try

            Return Results
        End Function

        ''' <summary>
        ''' Writes this folder's files first and then recurses into each subfolder, depth first; all
        ''' calls share one zip stream and one folder offset, so entry names keep their path
        ''' relative to the top folder.
        ''' </summary>
        Private Function CompressFolder(FolderPath As String, zipStream As Zip.ZipOutputStream, folderOffset As Integer) As Boolean
            Try
                Dim SuccessFlag As Boolean = True
                'Do the folder files first
                Dim ItemPath As String
                Dim FilePathList As String()
                FilePathList = Directory.GetFiles(FolderPath)
                ' One 4096-byte buffer is reused for every file in this folder; each recursive
                ' call allocates its own.
                Dim CopyBuffer As Byte() = New Byte(4095) {}
                For Each ItemPath In FilePathList
                    'Check for the stop signal
                    If IsStopped() Then
                        SuccessFlag = False
                        Exit For
                    End If

                    Dim FileInfo As FileInfo
                    FileInfo = New FileInfo(ItemPath)

                    'Get the zip entry name from the input path
                    Dim ZipEntryName As String
                    ' Substring needs every file path to start with the top folder path given to
                    ' BuildZipFile, which holds because GetFiles and GetDirectories return paths
                    ' built on it.
                    ZipEntryName = ItemPath.Substring(folderOffset)
                    'Convert the name to match the zip spec)
                    ZipEntryName = Zip.ZipEntry.CleanName(ZipEntryName)

                    Dim NewEntry As Zip.ZipEntry
                    NewEntry = New Zip.ZipEntry(ZipEntryName)
                    NewEntry.DateTime = FileInfo.LastWriteTime

                    ' Zip64 is switched off before each entry, so the archive uses the standard
                    ' headers.
                    zipStream.UseZip64 = Zip.UseZip64.Off  'Disables Zip64 support.

                    ' The size is set before PutNextEntry so the entry header carries the real
                    ' length.
                    NewEntry.Size = FileInfo.Length
                    'Write the new Item file to the zip file
                    zipStream.PutNextEntry(NewEntry)
                    ' Zip the file in buffered chunks
                    Using streamReader As FileStream = File.OpenRead(ItemPath)
                        Core.StreamUtils.Copy(streamReader, zipStream, CopyBuffer)
                    End Using
                    ' Closing the entry finishes it before the next one starts; progress then
                    ' advances once per file, the same set of files that GetFolderFileCount
                    ' counts.
                    zipStream.CloseEntry()

                    'Increment the progress tracker
                    IncrementProgress()
                Next 'For Each file in the folder

                'Now call this routine for each sub folder
                If SuccessFlag = True Then
                    Dim SubFolderPath As String
                    Dim FolderList As String()
                    ' Subfolders are visited only when every file above succeeded; one failing
                    ' subfolder stops the rest.
                    FolderList = Directory.GetDirectories(FolderPath)
                    For Each SubFolderPath In FolderList
                        'Check for the stop signal
                        If IsStopped() Then
                            SuccessFlag = False
                            Exit For
                        End If
                        'Call this function for this folder
                        If CompressFolder(SubFolderPath, zipStream, folderOffset) = False Then
                            SuccessFlag = False
                            Exit For
                        End If
                    Next
                End If

                Return SuccessFlag

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            ' Any exception, such as a locked or vanished file, fails this level, and the callers
            ' up the recursion stop as well.
            Return False
        End Function

        ''' <summary>
        ''' Steps run in a fixed order (reset transfer state, create client, configure, connect,
        ''' change directory, send), with a stop check between steps; the client always goes away in
        ''' Finally.
        ''' </summary>
        Public Function UploadJobFile(FileName As String, RemoteName As String, Settings As JobUploadSettings) As Boolean
            Dim Success As Boolean = False
            Dim DidConnect As Boolean = False

            Try
                Success = False

                ' Clears the byte count and completion event left by a previous upload on this
                ' instance before a new client is created.
                PrepareForTransfer()
                m_FTP = New SecureFTPConnection

                ' The local file's folder becomes the client's local directory, with a fallback in
                ' InitializeFTP when it does not exist.
                If InitializeFTP(Settings, Path.GetDirectoryName(FileName)) Then
                    If Not IsStopped() Then
                        DidConnect = ConnectFTP(Settings.ConnectTimeout)
                        ' Connecting uses the timeout from the settings file; once connected, the
                        ' command timeout drops to the fixed default for the directory change.
                        If DidConnect Then
                            'Set the timeout to the operation default
                            SetFtpTimeout(DEF_COMMAND_TIMEOUT)

                            If Not IsStopped() AndAlso ChangeFTPDirectory(Settings.WorkingDir) Then
                                If Not IsStopped() Then
                                    Success = SendFileFTP(FileName, RemoteName)
                                End If
                            End If
                        End If
                    End If
                End If

                Return Success

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                ' Passing DidConnect lets DestroyFTP close politely after a connection and
                ' abruptly when none was made.
                DestroyFTP(DidConnect)
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' A null or empty working directory counts as success with no server command, so uploads
        ''' then land in the login directory.
        ''' </summary>
        Private Function ChangeFTPDirectory(WorkingDir As String) As Boolean
            Dim Success As Boolean = False

            Try
                Success = False

                ' The Finally block logs a failure for every path that leaves Success False,
                ' exceptions included.
                If WorkingDir Is Nothing Then
                    Success = True
                ElseIf WorkingDir.Length = 0 Then
                    Success = True
                ElseIf m_FTP.ChangeWorkingDirectory(WorkingDir) Then
                    Success = True
                    WriteToLog("Change to working directory successful")
                End If

                Return Success

            Catch ex As Exception
                WriteToLog(ex.Message)
            Finally
                If Not Success Then
                    WriteToLog("Change to working directory failed")
                End If
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Close errors are swallowed because this runs during error and cancel handling where the
        ''' connection may already be broken.
        ''' </summary>
        Private Sub CloseFTP(abruptClose As Boolean)
            Try
                If Not m_FTP Is Nothing Then
                    m_FTP.Close(abruptClose)
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Starts an asynchronous connect and waits on it together with the stop signal, so a
        ''' cancel request ends the wait at once instead of after the full timeout.
        ''' </summary>
        Private Function ConnectFTP(Timeout As Integer) As Boolean
            Dim Success As Boolean = False
            Dim ConnectAR As IAsyncResult
            Dim HandleList(1) As WaitHandle

            Try
                Success = False
                If Not m_FTP Is Nothing Then
                    SetFtpTimeout(Timeout)
                    Dim ConnectAttempTimeoutMs As Integer
                    ' The wait is a second longer than the client's own timeout so the client
                    ' normally fails first, e.g. 30000 ms in the settings gives a 31000 ms wait.
                    ConnectAttempTimeoutMs = Timeout + TIMEOUT_BUFFER
                    WriteToLog("Connecting to upload server...")
                    ConnectAR = m_FTP.BeginConnect(Nothing, Nothing)
                    ' Index 0 is the connect completion; index 1 is the stop signal, or a
                    ' never-signalled event when there is no stop signal, so WaitAny always gets
                    ' two handles.
                    HandleList(0) = ConnectAR.AsyncWaitHandle

                    If StopSignal Is Nothing Then
                        'create a non-signaled handle
                        HandleList(1) = New ManualResetEvent(False)
                    Else
                        HandleList(1) = StopSignal.Signal
                    End If

                    Dim WaitResult As Integer
                    ' WaitAny returns the index of the handle that fired, or
                    ' WaitHandle.WaitTimeout when neither fired in time.
                    WaitResult = WaitHandle.WaitAny(HandleList, ConnectAttempTimeoutMs)
                    If WaitResult = 0 Then
                        'Continue with ftp transfer
                        Try
                            ' EndConnect rethrows any connect error; that error is swallowed here
                            ' and shows up only as Success staying False, which closes the client
                            ' gently.
                            m_FTP.EndConnect(ConnectAR)
                            If m_FTP.IsConnected Then
                                Success = True
                            End If
                        Catch ex As Exception

                        Finally
                            If Not Success Then
                                CloseFTP(False)
                            End If
                        End Try
                    Else
                        ' Cancel and timeout are told apart only for the log message; both then
                        ' take the same abrupt close.
                        If WaitResult = 1 Then
                            'Cancel signal is signaled
                            WriteToLog("Connection to upload server canceled")
                        Else
                            WriteToLog("Connection to upload server timed out - (" & Timeout & " ms)")
                        End If

                        'Make sure we release access to the connect AR
                        Try
                            ' The abrupt close is done before EndConnect so the pending connect
                            ' finishes, and EndConnect then releases the async result; errors from
                            ' either are expected and ignored.
                            CloseFTP(True)
                            m_FTP.EndConnect(ConnectAR)
                        Catch ex As Exception

                        End Try
                    End If
                End If

                Return Success

            Catch ex As Exception
                WriteToLog(ex.Message)
                Trace.WriteLine(ex.ToString)
            Finally
                ' Only the locally created event is closed; the stop signal's handle belongs to
                ' its owner and is left open.
                If StopSignal Is Nothing AndAlso Not HandleList(1) Is Nothing Then
                    HandleList(1).Close()
                End If
                If Success Then
                    WriteToLog("Connection to upload server successful")
                Else
                    WriteToLog("Connection to upload server failed")
                End If
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Removes the handlers that InitializeFTP added before disposing, and clears m_FTP even if
        ''' disposal throws, so the next upload starts from a new client.
        ''' </summary>
        Private Sub DestroyFTP(DidConnect As Boolean)
            Try
                If Not m_FTP Is Nothing Then
                    CloseFTP(Not DidConnect)
                    RemoveHandler m_FTP.BytesTransferred, AddressOf BytesTransferredHandler
                    RemoveHandler m_FTP.Uploaded, AddressOf FTPFileTransferEventHandler
                    m_FTP.Dispose()
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                'Release the ftp object
                m_FTP = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Copies the settings onto the new client and attaches the progress and completion
        ''' handlers; returns False when the client or settings are null.
        ''' </summary>
        Private Function InitializeFTP(Settings As JobUploadSettings, LocalDirectory As String) As Boolean
            Dim Success As Boolean = False

            Try
                Success = False

                ' The license values are shared across instances and stay empty if SetFTPLicense
                ' was never called.
                If Not m_FTP Is Nothing And Not Settings Is Nothing Then
                    'Apply the license
                    m_FTP.LicenseOwner = m_LicenseOwner
                    m_FTP.LicenseKey = m_LicenseKey
                    m_FTP.AutoLogin = True
                    m_FTP.UseGuiThreadIfAvailable = False
                    m_FTP.ServerAddress = Settings.ServerAddress
                    m_FTP.UserName = Settings.UserName
                    m_FTP.Password = Settings.Password
                    m_FTP.TransferType = FTPTransferType.BINARY
                    m_FTP.ServerValidation = EnterpriseDT.Net.Ftp.SecureFTPServerValidationType.None
                    m_FTP.TransferNotifyInterval = NOTIFY_INTERVAL
                    ' Retries are off so the connect and upload waits in this class control how
                    ' long an attempt lasts.
                    m_FTP.RetryCount = 0   'Disable the retry counter
                    'Set the connection mode
                    Select Case Settings.ConnectMode
                        ' Only active or passive mode is accepted from the settings file; any
                        ' other number falls back to passive.
                        Case FTPConnectMode.ACTIVE, FTPConnectMode.PASV
                            m_FTP.ConnectMode = Settings.ConnectMode
                        Case Else
                            m_FTP.ConnectMode = FTPConnectMode.PASV
                    End Select
                    'Set the transfer protocol
                    Select Case Settings.Protocol
                        ' Only these three protocol values keep the port from the settings file;
                        ' any other value switches to SFTP on port 22 and ignores the configured
                        ' port.
                        Case FileTransferProtocol.FTP, FileTransferProtocol.SFTP, CType(6, FileTransferProtocol)
                            'Using a defined protocol
                            m_FTP.Protocol = Settings.Protocol
                            m_FTP.ServerPort = Settings.ServerPort
                        Case Else
                            'Use default scp
                            m_FTP.Protocol = FileTransferProtocol.SFTP
                            m_FTP.ServerPort = 22
                    End Select
                    'Set the local directory
                    If Directory.Exists(LocalDirectory) Then
                        m_FTP.LocalDirectory = LocalDirectory
                    Else
                        ' When the upload file's folder does not exist, the application's own
                        ' folder is used as the local directory.
                        m_FTP.LocalDirectory = My.Application.Info.DirectoryPath
                    End If
                    'Watch for progress notifications
                    AddHandler m_FTP.BytesTransferred, AddressOf BytesTransferredHandler
                    ' The byte counts feed the stall check in SendFileFTP, and the Uploaded event
                    ' supplies the result it checks; DestroyFTP removes both handlers.
                    AddHandler m_FTP.Uploaded, AddressOf FTPFileTransferEventHandler
                    'Done
                    Success = True
                End If

                Return Success

            Catch ex As Exception
                WriteToLog(ex.Message)
                Trace.WriteLine(ex.ToString)
            Finally
                If Not Success Then
                    WriteToLog("Unable to initialize client for file transfer")
                End If
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Starts an asynchronous upload and polls it with a stall check; success is decided by the
        ''' completion event's details, not by EndUploadFile returning without error.
        ''' </summary>
        Private Function SendFileFTP(FileName As String, RemoteName As String) As Boolean
            Dim Success As Boolean = False
            ' Saved so the command timeout in force before the upload is restored in Finally,
            ' whatever the outcome.
            Dim OriginalTimeout As Integer = m_FTP.Timeout
            Dim HandleList(1) As WaitHandle

            Try
                Success = False
                Dim LastTransferredCount As Long = 0
                Dim TransferredCount As Long
                Dim StopFlag As Boolean
                Dim UploadAR As IAsyncResult
                Dim UploadFile As Boolean

                ' The client timeout is zeroed for the transfer; the loop below decides when a
                ' stalled upload is abandoned.
                SetFtpTimeout(0)
                ' Clears the byte count and event result again so the checks after the loop see
                ' only this transfer.
                PrepareForTransfer()
                WriteToLog("Sending file to upload server...")
                UploadAR = m_FTP.BeginUploadFile(FileName, RemoteName, Nothing, Nothing)
                ' The same two-handle setup as ConnectFTP: completion at index 0, stop or a
                ' never-signalled event at index 1.
                HandleList(0) = UploadAR.AsyncWaitHandle

                If StopSignal Is Nothing Then
                    'create a non-signaled handle
                    HandleList(1) = New ManualResetEvent(False)
                Else
                    HandleList(1) = StopSignal.Signal
                End If

                UploadFile = False
                StopFlag = False
                While Not UploadFile And Not StopFlag
                    Dim WaitResult As Integer
                    ' Each wait lasts up to ten seconds; completion or a stop request ends it
                    ' early.
                    WaitResult = WaitHandle.WaitAny(HandleList, TRANSFER_CHECK_INTERVAL)
                    If WaitResult = WaitHandle.WaitTimeout Then
                        'Timeout occurred, check if the transfer is still going
                        TransferredCount = m_BytesTransfered
                        ' A stall means no growth since the last check, e.g. 65536 bytes at one
                        ' check and still 65536 ten seconds later; if no bytes at all are reported
                        ' in the first ten seconds, 0 <= 0 also counts as a stall.
                        If TransferredCount <= LastTransferredCount Then
                            'Timed out
                            StopFlag = True
                            WriteToLog("File upload has timed out - ( " & TransferredCount & " bytes transfered )")
                        End If
                        LastTransferredCount = TransferredCount
                    ElseIf WaitResult = 1 Then
                        'Cancel signal is signaled
                        StopFlag = True
                        WriteToLog("File upload has been canceled.")
                    Else
                        'Continue with ftp transfer
                        Try
                            ' The loop flag is set before EndUploadFile so the loop ends even if
                            ' EndUploadFile throws.
                            UploadFile = True
                            m_FTP.EndUploadFile(UploadAR)
                        Catch ex As Exception
                            WriteToLog(ex.Message)
                        End Try
                    End If

                    If StopFlag Then
                        Try
                            UploadFile = True
                            WriteToLog("Attempting to abort file transfer...")
                            ' After an abort, EndUploadFile is still called to finish the pending
                            ' operation; its expected error is only logged.
                            m_FTP.AbortAsynchronous(True)
                            m_FTP.EndUploadFile(UploadAR)
                        Catch ex As Exception
                            WriteToLog(ex.Message)
                        End Try
                    End If
                End While

                ' Give the eventing handler a chance to process
                Thread.Sleep(500)

                ' The half-second pause lets the Uploaded event, which may arrive on another
                ' thread, store its arguments; success then needs that event to report success for
                ' this exact local file and remote name, compared without regard to case.
                If Not m_TransferArgs Is Nothing Then
                    If m_TransferArgs.Succeeded Then
                        If StrComp(m_TransferArgs.LocalPath, FileName, CompareMethod.Text) = 0 Then
                            If StrComp(m_TransferArgs.RemoteFile, RemoteName, CompareMethod.Text) = 0 Then
                                Success = True
                                WriteToLog("File upload was completed - ( " & m_TransferArgs.BytesTransferred & " bytes transferred )")
                            End If
                        End If
                    End If
                End If

                Return Success

            Catch ex As Exception
                WriteToLog(ex.Message)
                Trace.WriteLine(ex.ToString)
            Finally
                If StopSignal Is Nothing AndAlso Not HandleList(1) Is Nothing Then
                    HandleList(1).Close()
                End If
                ' Restores the timeout saved on entry; SetFtpTimeout ignores negative values.
                SetFtpTimeout(OriginalTimeout)
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Raised by the client about every NOTIFY_INTERVAL bytes during a transfer; errors are
        ''' swallowed so a progress fault cannot break the upload.
        ''' </summary>
        Private Sub BytesTransferredHandler(sender As Object, e As BytesTransferredEventArgs)
            Try
                ' The stored count is what the stall check compares between waits, and the same
                ' value is passed to the tracker as its done count.
                m_BytesTransfered = e.ByteCount
                SetProgress(e.ByteCount)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Keeps only the most recent completion event; SendFileFTP reads it after the transfer
        ''' loop ends.
        ''' </summary>
        Private Sub FTPFileTransferEventHandler(sender As Object, e As FTPFileTransferEventArgs)
            Try
                m_TransferArgs = e
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Both values are read by SendFileFTP after the transfer, so stale values from an earlier
        ''' upload must be cleared first.
        ''' </summary>
        Private Sub PrepareForTransfer()
            m_BytesTransfered = 0
            m_TransferArgs = Nothing
        End Sub

        ''' <summary>
        ''' Negative values are ignored, so zero is the smallest timeout that can be set.
        ''' </summary>
        Private Sub SetFtpTimeout(Timeout As Integer)
            Try
                If Not m_FTP Is Nothing Then
                    If Timeout >= 0 Then
                        m_FTP.Timeout = Timeout
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        'Private declarations
        Private Const DEF_COMMAND_TIMEOUT As Integer = 10000
        ''' <summary>
        ''' DEF_COMMAND_TIMEOUT (10000) is the command timeout used after connecting; this level is
        ''' the zip compression level.
        ''' </summary>
        Private Const ZIP_COMPRESSION_LEVEL As Integer = 3
        ''' <summary>
        ''' Bytes between BytesTransferred events; larger values make the stall check see fewer,
        ''' bigger steps.
        ''' </summary>
        Private Const NOTIFY_INTERVAL As Long = 32768
        ''' <summary>
        ''' Milliseconds added to the client connect timeout to get the connect wait in ConnectFTP.
        ''' </summary>
        Private Const TIMEOUT_BUFFER As Integer = 1000
        ''' <summary>
        ''' Milliseconds between stall checks in SendFileFTP; an upload that sends nothing for this
        ''' long is aborted.
        ''' </summary>
        Private Const TRANSFER_CHECK_INTERVAL As Integer = 10000
        ''' <summary>
        ''' Shared by all instances and empty until SetFTPLicense supplies a non-null license.
        ''' </summary>
        Private Shared m_LicenseOwner As String = ""
        Private Shared m_LicenseKey As String = ""

        'Private class variables
        Private m_BytesTransfered As Long = 0
        ''' <summary>
        ''' Written by the Uploaded event handler and cleared by PrepareForTransfer; the byte count
        ''' field above is written by the progress handler on the client's event thread and read by
        ''' the stall loop.
        ''' </summary>
        Private m_TransferArgs As FTPFileTransferEventArgs = Nothing
        ''' <summary>
        ''' Created fresh in each UploadJobFile call and set back to Nothing by DestroyFTP, so it is
        ''' null outside an upload.
        ''' </summary>
        Private m_FTP As SecureFTPConnection = Nothing
        Private m_StopSignal As clsStopSignal = Nothing
        Private m_ItemTracker As ProgressTracker = Nothing
        Private m_LogWriter As Nortavio.LogWriters.StaticLogWriter = Nothing

    End Class

End Namespace
