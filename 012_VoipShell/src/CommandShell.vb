Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Runs the device's shell commands over SSH (secure) or Telnet. Each command logs in with the
''' first password of the settings the device accepts, runs, and reports in a ShellResult. With
''' KeepOpen the session stays open for the next command of the same shell.
''' </summary>
Public Class CommandShell
    Implements IDisposable

    'Device folders and files the commands use
    Private Const ZONE_DIR As String = "/usr/share/zoneinfo"
    Private Const ZONE_FILE As String = "/etc/timezone"
    Private Const LOCALTIME_FILE As String = "/etc/localtime"
    Private Const SECURITY_SCRIPT As String = "adjust_security"
    Private Const DEFAULT_RESET As String = "reboot"
    Private Const SHUTDOWN_COMMAND As String = "poweroff"
    'Wait before the reset of devices with extended delays
    Private Const EXT_DELAY_TIME As Integer = 5000

    Private ReadOnly m_NextGenPlatforms As List(Of String)
    Private m_LogFile As Nortavio.LogWriters.StaticLogWriter = Nothing
    Private m_Session As ShellSession = Nothing
    Private m_SessionAddr As String = ""
    Private m_PasswdUsed As String = ""

    Public Sub New()
        m_NextGenPlatforms = New List(Of String)
    End Sub

    ''' <summary>
    ''' NextGenPlatforms lists the platform tags whose file systems are flushed (sync) after every
    ''' change.
    ''' </summary>
    Public Sub New(ByVal NextGenPlatforms As List(Of String))
        m_NextGenPlatforms = If(NextGenPlatforms, New List(Of String))
    End Sub

    ''' <summary>
    ''' Writes the commands and their output to LogPath; Append keeps what the file holds.
    ''' </summary>
    Public Sub SetLogFile(ByVal LogPath As String, ByVal Append As Boolean)
        m_LogFile = New Nortavio.LogWriters.StaticLogWriter
        m_LogFile.LogFileName = If(LogPath, String.Empty)
        m_LogFile.AppendFile = Append
    End Sub

    ''' <summary>
    ''' True while a logged-in session is open.
    ''' </summary>
    Public ReadOnly Property ShellReady As Boolean
        Get
            Return m_Session IsNot Nothing AndAlso m_Session.IsOpen
        End Get
    End Property

#Region " Commands "

    ''' <summary>
    ''' Sets the password of the settings' user to NewPasswd with passwd. AskCurrent tells that
    ''' passwd asks for the current password first; it gets the one the login used.
    ''' </summary>
    Public Function ChangePassword(ByVal Settings As ShellSettings, ByVal NewPasswd As String, ByVal AskCurrent As Boolean) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If String.IsNullOrEmpty(NewPasswd) Then
            Result.ErrorMsg = "Invalid Password"
        ElseIf OpenShell(Settings, Result) Then
            Dim Answers As New List(Of KeyValuePair(Of Regex, String))
            If AskCurrent Then Answers.Add(New KeyValuePair(Of Regex, String)(New Regex("(?i)(old|current)[^\n]*password:\s*$"), m_PasswdUsed))
            Answers.Add(New KeyValuePair(Of Regex, String)(New Regex("(?i)(new|retype|again|re-enter)[^\n]*password:\s*$"), NewPasswd))
            Result.Success = Exec(Settings, Result, "passwd " & Quote(Settings.UserName), Settings.SecureTimeout, Output, Answers)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Copies the uploaded Files from TempDir to StorageDir, then resets the device if asked.
    ''' </summary>
    Public Function CopyUploadedDataFiles(ByVal Settings As ShellSettings, ByVal TempDir As String, ByVal StorageDir As String, ByVal Files As List(Of String), ByVal ResetDevice As Boolean) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If Files Is Nothing OrElse Files.Count = 0 Then
            Result.ErrorMsg = "No Files"
        ElseIf OpenShell(Settings, Result) Then
            Dim Copy As String = String.Join(" && ", Files.Select(Function(Name) String.Format("cp -f {0} {1}", Quote(JoinPath(TempDir, Name)), Quote(JoinPath(StorageDir, Name)))))
            Result.Success = Exec(Settings, Result, Copy, LongTimeout(Settings), Output)
            If Result.Success AndAlso Settings.ForceCleanup Then
                Exec(Settings, Result, "rm -f " & String.Join(" ", Files.Select(Function(Name) Quote(JoinPath(TempDir, Name)))), Settings.SecureTimeout, Output)
            End If
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
            If Result.Success AndAlso ResetDevice Then Result.Success = SendReset(Settings, Result)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Copies every file the upload left in TempDir to StorageDir, without a reset.
    ''' </summary>
    Public Function CopyUploadedDataFiles(ByVal Settings As ShellSettings, ByVal TempDir As String, ByVal StorageDir As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If OpenShell(Settings, Result) Then
            Dim Source As String = Quote(JoinPath(TempDir, "")) & "*"
            Result.Success = Exec(Settings, Result, String.Format("cp -f {0} {1}", Source, Quote(StorageDir)), LongTimeout(Settings), Output)
            If Result.Success AndAlso Settings.ForceCleanup Then
                Exec(Settings, Result, "rm -f " & Source, Settings.SecureTimeout, Output)
            End If
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Unpacks the uploaded archive TempDir/TarFile from the root folder; the archive holds the
    ''' device paths of its files.
    ''' </summary>
    Public Function ExtractDataTarFile(ByVal Settings As ShellSettings, ByVal TempDir As String, ByVal TarFile As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If OpenShell(Settings, Result) Then
            Dim TarPath As String = JoinPath(TempDir, TarFile)
            Result.Success = Exec(Settings, Result, TarCommand(Settings, TarPath), LongTimeout(Settings), Output)
            If Settings.ForceCleanup Then Exec(Settings, Result, "rm -f " & Quote(TarPath), Settings.SecureTimeout, Output)
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Reads the device's time zone name (e.g. America/Chicago) into Zone.
    ''' </summary>
    Public Function GetActiveTimeZone(ByVal Settings As ShellSettings, ByRef Zone As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        Zone = String.Empty
        If OpenShell(Settings, Result) AndAlso
            Exec(Settings, Result, String.Format("cat {0} 2>/dev/null || readlink {1}", ZONE_FILE, LOCALTIME_FILE), Settings.SecureTimeout, Output) Then
            Zone = Output.Trim
            Dim Marker As Integer = Zone.IndexOf("zoneinfo/")
            If Marker >= 0 Then Zone = Zone.Substring(Marker + "zoneinfo/".Length)
            Result.Success = Zone.Length > 0
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Lists the time zone names the device holds, sorted.
    ''' </summary>
    Public Function GetTimeZoneList(ByVal Settings As ShellSettings, ByRef ZoneList As List(Of String)) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        ZoneList = New List(Of String)
        If OpenShell(Settings, Result) AndAlso
            Exec(Settings, Result, String.Format("cd {0} && find . -type f", ZONE_DIR), LongTimeout(Settings), Output) Then
            Dim Valid As New Regex("\A[0-9A-Za-z/_+-]+\z")
            For Each Line As String In Output.Split(ControlChars.Lf)
                Dim Name As String = Line.Trim.TrimStart("."c, "/"c)
                If Valid.IsMatch(Name) AndAlso Not Name.StartsWith("posix/") AndAlso Not Name.StartsWith("right/") Then ZoneList.Add(Name)
            Next
            ZoneList.Sort(StringComparer.Ordinal)
            Result.Success = ZoneList.Count > 0
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Sets the device's time zone to Zone, one of the names GetTimeZoneList gives.
    ''' </summary>
    Public Function SetTimeZone(ByVal Settings As ShellSettings, ByVal Zone As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If String.IsNullOrWhiteSpace(Zone) Then
            Result.ErrorMsg = "Invalid Time Zone"
        ElseIf OpenShell(Settings, Result) Then
            Dim ZonePath As String = Quote(JoinPath(ZONE_DIR, Zone))
            Result.Success = Exec(Settings, Result, String.Format("[ -f {0} ] && ln -sf {0} {1} && echo {2} > {3}", ZonePath, LOCALTIME_FILE, Quote(Zone), ZONE_FILE), Settings.SecureTimeout, Output)
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Makes NewDir an empty folder for uploads; it must lie inside TempDir.
    ''' </summary>
    Public Function InitTempUploadDir(ByVal Settings As ShellSettings, ByVal TempDir As String, ByVal NewDir As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If String.IsNullOrWhiteSpace(TempDir) OrElse String.IsNullOrWhiteSpace(NewDir) OrElse Not NewDir.StartsWith(TempDir.TrimEnd("/"c) & "/") Then
            Result.ErrorMsg = "Invalid Upload Directory"
        ElseIf OpenShell(Settings, Result) Then
            Result.Success = Exec(Settings, Result, String.Format("rm -rf {0} && mkdir -p {0}", Quote(NewDir)), Settings.SecureTimeout, Output)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Programs the firmware uploaded as TempDir/RemoteFile: with UpgradeScript by running that
    ''' script with the file, otherwise by unpacking the archive from the root folder. Then the
    ''' device is reset. Changed tells that the programming started (the device may have changed
    ''' even if it failed); ResetSent that the reset went out.
    ''' </summary>
    Public Function ProgramFirmware(ByVal Settings As ShellSettings, ByVal TempDir As String, ByVal RemoteFile As String, ByVal UpgradeScript As String, ByVal ExtDelays As Boolean, ByRef Changed As Boolean, ByRef ResetSent As Boolean) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        Changed = False
        ResetSent = False
        If String.IsNullOrWhiteSpace(RemoteFile) Then
            Result.ErrorMsg = "No Firmware File"
        ElseIf OpenShell(Settings, Result) Then
            Dim FirmPath As String = JoinPath(TempDir, RemoteFile)
            Dim Program As String
            If String.IsNullOrWhiteSpace(UpgradeScript) Then
                Program = TarCommand(Settings, FirmPath)
            Else
                Program = UpgradeScript.Trim & " " & Quote(FirmPath)
            End If
            Changed = True
            Result.Success = Exec(Settings, Result, Program, LongTimeout(Settings), Output)
            If Settings.ForceCleanup Then Exec(Settings, Result, "rm -f " & Quote(FirmPath), Settings.SecureTimeout, Output)
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
            If Result.Success Then
                If ExtDelays Then Thread.Sleep(EXT_DELAY_TIME)
                ResetSent = SendReset(Settings, Result)
                Result.Success = ResetSent
            End If
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Runs the uploaded certificate request script ScriptPath, which writes the request to
    ''' RequestPath; succeeds when the request is there.
    ''' </summary>
    Public Function RunCSRGenScript(ByVal Settings As ShellSettings, ByVal ScriptPath As String, ByVal RequestPath As String) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If OpenShell(Settings, Result) Then
            Dim Folder As String = ScriptPath.Substring(0, Math.Max(ScriptPath.LastIndexOf("/"c), 0))
            If Folder.Length = 0 Then Folder = "/"
            Result.Success = Exec(Settings, Result, String.Format("cd {0} && sh {1} && [ -s {2} ]", Quote(Folder), Quote(ScriptPath), Quote(RequestPath)), LongTimeout(Settings), Output)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Runs the managed-file script: Script command DestFile [UploadPath/UploadFile]. The exit
    ''' status becomes mfParams.ResultCode.
    ''' </summary>
    Public Function RunManagedFileScript(ByVal Settings As ShellSettings, ByVal mfParams As ManagedFileParams) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If mfParams Is Nothing OrElse String.IsNullOrWhiteSpace(mfParams.Script) OrElse mfParams.CmdType = ManagedFileCmds.Undefined Then
            Result.ErrorMsg = "Invalid Script Parameters"
        ElseIf OpenShell(Settings, Result) Then
            Dim Script As String = String.Format("{0} {1} {2}", mfParams.Script.Trim, mfParams.CmdType.ToString.ToLowerInvariant, Quote(mfParams.DestFile))
            If mfParams.CmdType = ManagedFileCmds.UPLOAD Then Script &= " " & Quote(JoinPath(mfParams.UploadPath, mfParams.UploadFile))
            Dim Code As Integer = ExecCode(Settings, Result, Script, LongTimeout(Settings), Output, Nothing)
            If Code >= 0 Then mfParams.ResultCode = CType(Code, ManagedFileCodes)
            Result.Success = (Code = 0)
            If Result.Success Then Result.Success = SyncFiles(Settings, Result)
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Runs the security script (adjust_security lock|unlock) from the first folder of PathList
    ''' that holds it. SSHFound tells that the device was reached over SSH.
    ''' </summary>
    Public Function RunSecurityScript(ByVal Settings As ShellSettings, ByVal PathList As List(Of String), ByVal LockState As Boolean, ByRef SSHFound As Boolean) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        SSHFound = False
        If PathList Is Nothing OrElse PathList.Count = 0 Then
            Result.ErrorMsg = "Script Not Found"
        ElseIf OpenShell(Settings, Result) Then
            SSHFound = m_Session.IsSecure
            Dim Tests As String = String.Join(" ", PathList.Select(Function(Dir) Quote(JoinPath(Dir, SECURITY_SCRIPT))))
            Dim Find As String = String.Format("for s in {0}; do if [ -x ""$s"" ]; then echo ""$s""; break; fi; done", Tests)
            Dim Script As String = ""
            If Exec(Settings, Result, Find, Settings.SecureTimeout, Output) Then Script = Output.Trim
            If Script.Length > 0 Then
                Result.Success = Exec(Settings, Result, Quote(Script) & If(LockState, " lock", " unlock"), LongTimeout(Settings), Output)
            Else
                Result.ErrorMsg = "Script Not Found"
            End If
        End If
        Return Finish(Settings, Result)
    End Function

    ''' <summary>
    ''' Turns the device off.
    ''' </summary>
    Public Function ShutdownDevice(ByVal Settings As ShellSettings) As ShellResult
        Dim Result As New ShellResult
        Dim Output As String = ""
        If OpenShell(Settings, Result) AndAlso SyncFiles(Settings, Result) Then
            Result.Success = Exec(Settings, Result, Background(SHUTDOWN_COMMAND), Settings.SecureTimeout, Output)
        End If
        Return Finish(Settings, Result)
    End Function

#End Region

#Region " Session "

    ''' <summary>
    ''' Logs in over the protocol the security settings choose, trying each password in turn. When
    ''' the device does not answer, the other protocol is tried if the settings allow it and its
    ''' port answers; a secure device that may only be unsecured with the user's approval gets
    ''' RequestUnsecure instead.
    ''' </summary>
    Private Function OpenShell(ByVal Settings As ShellSettings, ByVal Result As ShellResult) As Boolean

        If ShellReady AndAlso m_SessionAddr = Settings.IPAddr Then
            Result.Connected = True
            Result.PasswdUsed = m_PasswdUsed
            Return True
        End If
        CloseShell()

        If Settings.PasswdList Is Nothing OrElse Settings.PasswdList.Count = 0 Then
            Result.BadPasswd = True
            Result.ErrorMsg = "Invalid Password"
            Return False
        End If

        Dim Secure As Boolean = Settings.SecurityParams IsNot Nothing AndAlso Settings.SecurityParams.UseSecure
        Dim Connect As ConnectResults = ConnectResults.Undefined

        For Attempt As Integer = 1 To 2
            Connect = Login(Settings, Secure, Result)
            If Connect <> ConnectResults.TimeOut OrElse Attempt = 2 OrElse Settings.Token.IsCancellationRequested Then Exit For
            If Settings.SecurityParams Is Nothing Then Exit For

            Dim Tester As New TcpTest(Settings.LocalIP)
            If Secure AndAlso Settings.SecurityParams.CheckNormal Then
                If Settings.SecurityParams.AskToUnsecure Then
                    Result.RequestUnsecure = True
                    WriteLog("Secure connection failed.  An unsecure connection may be required.")
                    Exit For
                End If
                If Tester.Connect(Settings.IPAddr, Settings.TelnetPort, Settings.Token) <> Net.Sockets.SocketError.Success Then Exit For
                WriteLog("Secure connection failed.  Switching to an unsecure connection.")
                Secure = False
                Result.AutoUnsecured = True
            ElseIf Not Secure AndAlso Settings.SecurityParams.CheckSecure Then
                If Tester.Connect(Settings.IPAddr, Settings.SSHPort, Settings.Token) <> Net.Sockets.SocketError.Success Then Exit For
                WriteLog("Unsecure connection failed.  Switching to a secure connection.")
                Secure = True
                Result.AutoSecured = True
            Else
                Exit For
            End If
        Next

        Select Case Connect
            Case ConnectResults.Okay
                Return True
            Case ConnectResults.Failed
                Result.BadPasswd = True
                Result.ErrorMsg = "Invalid Password"
            Case Else
                If Not Result.HasMessage Then Result.ErrorMsg = "Connection Failed"
        End Select
        Return False

    End Function

    Private Function Login(ByVal Settings As ShellSettings, ByVal Secure As Boolean, ByVal Result As ShellResult) As ConnectResults

        Dim Tried As New List(Of String)
        Dim Connect As ConnectResults = ConnectResults.Failed
        WriteLog(String.Format("Connecting to {0} over {1}", Settings.IPAddr, If(Secure, "SSH", "Telnet")))

        For Each Passwd As String In Settings.PasswdList
            If String.IsNullOrEmpty(Passwd) OrElse Tried.Contains(Passwd) Then Continue For
            If Settings.Token.IsCancellationRequested Then Return ConnectResults.Undefined
            Tried.Add(Passwd)

            Dim Session As ShellSession = If(Secure, DirectCast(New SshSession, ShellSession), New TelnetSession)
            Connect = Session.Open(Settings, Passwd)
            If Connect = ConnectResults.Okay Then
                m_Session = Session
                m_SessionAddr = Settings.IPAddr
                m_PasswdUsed = Passwd
                Result.Connected = True
                Result.PasswdUsed = Passwd
                WriteLog("Login accepted")
                Return Connect
            End If
            WriteLog(If(Connect = ConnectResults.Failed, "Login refused", "No answer from the device"))
            If Connect <> ConnectResults.Failed Then Return Connect
        Next
        Return Connect

    End Function

    Private Function Exec(ByVal Settings As ShellSettings, ByVal Result As ShellResult, ByVal CommandStr As String, ByVal Timeout As Integer, ByRef Output As String, Optional ByVal Answers As IList(Of KeyValuePair(Of Regex, String)) = Nothing) As Boolean
        Return ExecCode(Settings, Result, CommandStr, Timeout, Output, Answers) = 0
    End Function

    ''' <summary>
    ''' Runs one command on the open session and returns its exit status (-1 when it did not
    ''' finish); a failure fills ErrorMsg if it is still empty.
    ''' </summary>
    Private Function ExecCode(ByVal Settings As ShellSettings, ByVal Result As ShellResult, ByVal CommandStr As String, ByVal Timeout As Integer, ByRef Output As String, ByVal Answers As IList(Of KeyValuePair(Of Regex, String))) As Integer
        Dim Code As Integer = -1
        Output = String.Empty
        WriteLog("> " & CommandStr)
        Try
            Code = m_Session.Run(CommandStr, Timeout, Settings.Token, Answers, Output)
        Catch ex As Exception
            WriteLog(ex.Message)
        End Try
        If Settings.AutoProcessing Then
            Output = Regex.Replace(Output, "\x1B\[[0-9;?]*[A-Za-z]", "")
            Output = String.Join(vbLf, Output.Split(ControlChars.Lf).Where(Function(Line) Line.Trim.Length > 0))
        End If
        If Output.Length > 0 Then WriteLog(Output.TrimEnd)
        WriteLog("Exit status " & Code)
        If Code <> 0 AndAlso Not Result.HasMessage Then
            Result.ErrorMsg = If(Code < 0, "Command Not Completed", "Command Failed (" & Code & ")")
        End If
        Return Code
    End Function

    Private Function SyncFiles(ByVal Settings As ShellSettings, ByVal Result As ShellResult) As Boolean
        Dim Output As String = ""
        If Not Settings.RequireSync AndAlso Not m_NextGenPlatforms.Contains(Settings.PlatformTag) Then Return True
        Return Exec(Settings, Result, "sync", LongTimeout(Settings), Output)
    End Function

    Private Function SendReset(ByVal Settings As ShellSettings, ByVal Result As ShellResult) As Boolean
        Dim Output As String = ""
        Dim Reset As String = If(String.IsNullOrWhiteSpace(Settings.ResetCommand), DEFAULT_RESET, Settings.ResetCommand.Trim)
        Return Exec(Settings, Result, Background(Reset), Settings.SecureTimeout, Output)
    End Function

    ''' <summary>
    ''' Result handed back: the session is closed unless the settings keep it open.
    ''' </summary>
    Private Function Finish(ByVal Settings As ShellSettings, ByVal Result As ShellResult) As ShellResult
        If Not Settings.KeepOpen Then CloseShell()
        Return Result
    End Function

    Private Sub CloseShell()
        If m_Session IsNot Nothing Then m_Session.Close()
        m_Session = Nothing
        m_SessionAddr = ""
        m_PasswdUsed = ""
    End Sub

#End Region

#Region " Helpers "

    Private Function LongTimeout(ByVal Settings As ShellSettings) As Integer
        Return Math.Max(Settings.UpdateTimeout, Settings.SecureTimeout)
    End Function

    ''' <summary>
    ''' Unpacks an archive from the root folder; gz archives are unzipped, ForceTarTime gives the
    ''' files the current time.
    ''' </summary>
    Private Shared Function TarCommand(ByVal Settings As ShellSettings, ByVal TarPath As String) As String
        Dim Flags As String = "-x"
        If TarPath.EndsWith(".gz", StringComparison.OrdinalIgnoreCase) OrElse TarPath.EndsWith(".tgz", StringComparison.OrdinalIgnoreCase) Then Flags &= "z"
        If Settings.ForceTarTime Then Flags &= "m"
        Return String.Format("tar {0}f {1} -C /", Flags, Quote(TarPath))
    End Function

    ''' <summary>
    ''' Runs a command that ends the session (reset, power off) after the reply went out.
    ''' </summary>
    Private Shared Function Background(ByVal CommandStr As String) As String
        Return String.Format("(sleep 2; {0}) </dev/null >/dev/null 2>&1 &", CommandStr)
    End Function

    Private Shared Function JoinPath(ByVal Folder As String, ByVal Name As String) As String
        If String.IsNullOrEmpty(Folder) OrElse Name.StartsWith("/") Then Return Name
        Return Folder.TrimEnd("/"c) & "/" & Name
    End Function

    Private Shared Function Quote(ByVal Value As String) As String
        Return SshTransfer.Quote(If(Value, String.Empty))
    End Function

    Private Sub WriteLog(ByVal Message As String)
        If m_LogFile IsNot Nothing Then m_LogFile.WriteMessage(Message)
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseShell()
    End Sub

End Class
