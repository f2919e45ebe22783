Imports VoipShell
Imports VoipShell.ShellSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipSearch
Imports Nortavio.Common

''' <summary>
''' Runs one file-transfer command at a time against a single device. Initialize loads the device
''' settings. Each public command then connects, confirms the device from its factory file,
''' transfers files and closes. A command started while another is still active is refused with an
''' empty result.
''' </summary>
Friend Class clsBoxFTP : Inherits BaseLogWriter : Implements IDisposable


    'Log Names for Each Type of File Download Command
    Public Const GET_LOG As String = "scan.log"                                 'Update & Sync
    Public Const PUT_LOG As String = "update.log"                               'Update Only
    Public Const CSR_LOG As String = "csr_gen.log"                              'Generate CSR
    Public Const VERIFY_LOG As String = "verify.log"                            'Verify Only
    Public Const UPLOAD_LOG As String = "fileupload.log"                        'Firmware File Upload
    Public Const FIRMWARE_LOG As String = "firmware.log"                        'Firmware & Data Update
    Public Const DETECT_CARDS_LOG As String = "detectcards.log"                 'Detect Active Serial Cards
    Public Const CLEAR_DNS_LOG As String = "cleardns.log"                       'Clear All DNS and Restart
    Public Const RECOVERY_LOG As String = "recovery.log"                        'Get All Recovery Data
    Public Const SIP_STATUS_LOG As String = "sipstatus.log"                     'Get SIP Registration Status File
    Public Const MANAGED_DNLD_LOG As String = "cert_download.log"               'Download Managed Files
    Public Const MANAGED_MODIFY_LOG As String = "cert_modify.log"               'Modify Managed Files
    Public Const ADJUST_SECURITY_LOG As String = "adjust_security.log"          'Adjust Security Settings


    'Other Class Constants
    Private Const BINARY_UPLOAD_TIMEOUT As Integer = 60000            'Timeout for Binary File Upload
    ''' <summary>
    ''' 180000 ms is three minutes. ClearDNSFromNetwork raises the connect timeouts to at least this
    ''' value and never lowers them.
    ''' </summary>
    Private Const CLEAR_DNS_CONNECT_TIMEOUT As Integer = 180000       'Minimum connect timeout when clearing DNS settings

    'Timeout Parameters - Integer Units in Milliseconds
    'Set by Initialization method - Otherwise the values below will be used
    Private m_CommandTimeout As Integer = 5000            'Timeout for a command to the device
    Private m_NormConnectTimeout As Integer = 10000       'Connect timeout for non-secure connections
    Private m_SecureConnectTimeout As Integer = 60000     'Connect timeout for secure connections done com layer
    Private m_ServerConnectTimeout As Integer = 30000     'Connect timeout for secure connections done on server
    Private m_SSHConnectTimeout As Integer = 60000        'Timeout for SSH connections done on server

    'Client Objects for File Transfers - One of these is required for any actual communication
    Private m_ShellOps As ShellOptions = Nothing 'Legacy support
    Private m_TcpClient As TcpFileClient = Nothing 'TCP-Based Client 
    Private m_EdtClient As EdtFileClient = Nothing 'EdtNetPro Client
    Private m_ScpClient As ScpFileClient = Nothing 'Ssh.Net Client

    'Client Runtime Parameters
    Private Enum ClientStyles
        None
        EdtNet
        TcpBased
        ScpNet
    End Enum
    ''' <summary>
    ''' The dispatch methods below pick their client from this value; None means every call falls
    ''' through.
    ''' </summary>
    Private m_ClientStyle As ClientStyles = ClientStyles.None
    Private m_Protocol As ShellProtocols = ShellProtocols.None

    'State Variables
    Private m_Disposed As Boolean = False
    Private m_Initialized As Boolean = False
    Private m_CommandActive As Boolean = False

    'Persistent Initialization Values - Set by Initialize Method
    Private m_MacNum As String = ""                        'Factory Base unit MAC Num
    Private m_IPAddr As String = ""                        'IP Address of unit to service
    Private m_DevType As Integer = 0                       'VoipDeviceInfo DevTypes Constant
    Private m_CommSettings As DeviceEnums.COMM_SETTINGS    'Info From VoipDeviceInfo
    Private m_TempDir As String = ""                       'Temporary upload directory
    Private m_StorageDir As String = ""                    'Permanent storage directory
    Private m_VariableDir As String = ""                   'Volatile RAM directory
    Private m_EtcDir As String = ""                        'Directory for admin files
    Private m_InformaCastDir As String = ""                'Directory for InformaCast
    Private m_AltSSHPort As Integer = 0                    'Alt SSH batch valid for certain devices
    Private m_UseSFTP As Boolean = False                   'Use Secure File Transfer Protocol - Requires an SSH service to be running
    Private m_UseTcpFTP As Boolean = False                 'Use TCP based File Transfer Protocol
    Private m_SecureOnly As Boolean = False                'Device only supports secure communication
    Private m_EncryptPasswd As Boolean = False             'Passwd must be encrypted first when using secure options
    Private m_VersObj As Version = Nothing                 'Version object for target device
    ''' <summary>
    ''' Replaced in Initialize by the net options' port, and used only for the TCP file protocol.
    ''' </summary>
    Private m_SecNetworkPort As Integer = DEF_NET_SEC_SETUPPORT             'Alt TCP based FTP batch
    Private m_SecureParams As SecureParams = Nothing       'Secure Connection Settings and Specs
    Private m_UseActiveMode As Boolean = False             'Open data connections in active mode if True
    Private m_PasswdList As List(Of clsPasswdItem)         'List of valid passwords
    ''' <summary>
    ''' Until Initialize runs this is the default token, which never signals cancellation.
    ''' </summary>
    Private m_Token As Threading.CancellationToken = Nothing 'Token to signal that the operation should be canceled
    Private m_LocalIP As Net.IPAddress = Net.IPAddress.Any 'Optional local IP address to be used by sockets

    'Class Level Objects That Need to be created when declared
    Private m_Result As FTPResult = Nothing

    ''' <summary>
    ''' m_Result is created here, and InitRuntime creates it again if it is missing, so an exception
    ''' in this constructor is only traced.
    ''' </summary>
    Public Sub New(ByVal ShellOps As ShellOptions)

        MyBase.New()

        Try
            m_Result = New FTPResult

            'Get Default Version Object
            m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion

            If ShellOps Is Nothing Then
                ' Nothing falls back to GetVoipShellOptions. UseLegacyComm from these options
                ' decides whether SCP uses the EdtNet or the SSH.NET client.
                m_ShellOps = GetVoipShellOptions()
            Else
                'Conver to Legacy Object for Now
                m_ShellOps = ShellOps.Clone
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the device, security and network settings for the commands that follow. It returns
    ''' False, leaving m_Initialized False, while a command is running, when sParams is Nothing, or
    ''' on any exception such as a Nothing DevParams. Every public command refuses to run until this
    ''' returns True.
    ''' </summary>
    Public Function Initialize(ByVal DevParams As DeviceParams, ByVal sParams As SecureParams, ByVal NetOptions As dbNetOption, ByVal PassList As List(Of clsPasswdItem), ByVal CancelToken As Threading.CancellationToken, ByVal LocalAddr As Net.IPAddress) As Boolean

        Try
            Initialize = True

            If m_CommandActive Then
                Initialize = False
            Else
                ' Cleared first, so commands are refused if this call fails part way through.
                m_Initialized = False

                If Not InitRuntime() Then
                    Initialize = False
                End If

                If sParams Is Nothing Then
                    Initialize = False
                End If

                'Set the token
                m_Token = CancelToken

                'Save the password list
                If PassList Is Nothing Then
                    m_PasswdList = New List(Of clsPasswdItem)
                Else
                    ' The caller's list is kept by reference, not copied.
                    m_PasswdList = PassList
                End If

                'Save the local address
                If LocalAddr Is Nothing Then
                    m_LocalIP = Net.IPAddress.Any
                Else
                    m_LocalIP = LocalAddr
                End If

                If NetOptions Is Nothing Then
                    ' With no net options, InitDefaults supplies the values read below, including
                    ' SecNetworkPort and FTPMode.
                    NetOptions = New dbNetOption
                    InitDefaults(NetOptions)
                End If

                'Save Essential Unit Info
                m_MacNum = DevParams.MacNum
                m_IPAddr = DevParams.IPAddr
                m_DevType = DevParams.DevType

                If DevParams.VersObj Is Nothing Then
                    m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion
                Else
                    m_VersObj = DevParams.VersObj
                End If

                'Save Secure Params
                m_SecureParams = sParams.Clone

                'Save Communication Settings
                m_CommSettings = DEVINFO(m_DevType).CommSettings
                m_TempDir = m_CommSettings.TempDir
                m_StorageDir = m_CommSettings.StorageDir
                m_VariableDir = m_CommSettings.VariableDir
                m_EtcDir = m_CommSettings.EtcDir
                m_InformaCastDir = m_CommSettings.InformaCastDir
                m_SecureOnly = m_CommSettings.SecureOnly
                m_UseSFTP = m_CommSettings.SecureFTP
                m_UseTcpFTP = m_CommSettings.UseTcpFTP
                m_EncryptPasswd = m_CommSettings.EncryptPasswd
                m_AltSSHPort = m_CommSettings.AltSSHPort

                'Copy Secure Port
                m_SecNetworkPort = NetOptions.SecNetworkPort
                ' Only FTPMode 1 selects active mode; any other value leaves ActiveMode False.
                m_UseActiveMode = (NetOptions.FTPMode = 1)

                ' The TCP file protocol ignores the per-protocol seconds in the net options and
                ' uses 10000 ms for every timeout.
                If m_UseTcpFTP Then
                    m_Protocol = ShellProtocols.TcpFTP
                    m_ClientStyle = ClientStyles.TcpBased

                    CommandTimeout = 10000
                    NormConnectTimeout = 10000
                    SecureConnectTimeout = 10000
                    ServerConnectTimeout = 10000
                Else
                    'Timeout Params - Intelligent Defaults

                    CommandTimeout = 5000
                    NormConnectTimeout = 10000
                    SecureConnectTimeout = 60000
                    ServerConnectTimeout = 30000

                    'Overridden by settings in net option table in case they vary from the defaults

                    If NetOptions.FTPConnectSeconds > 0 Then NormConnectTimeout = (NetOptions.FTPConnectSeconds * 1000)
                    ' Seconds from the net options go through the property setters and are
                    ' clamped. Example: 25 becomes 25000 ms, and 400 becomes 300000 ms rather than
                    ' 400000.
                    If NetOptions.SCPConnectSeconds > 0 Then SecureConnectTimeout = (NetOptions.SCPConnectSeconds * 1000)
                    If NetOptions.SFTPConnectSeconds > 0 Then ServerConnectTimeout = (NetOptions.SFTPConnectSeconds * 1000)
                End If

                ' The SSH timeout for shell scripts bypasses the setters, so it is not clamped and
                ' applies to every transport, including TCP.
                If NetOptions.SSHConnectSeconds > 0 Then m_SSHConnectTimeout = (NetOptions.SSHConnectSeconds * 1000)

                If Initialize Then
                    'Ready to Get Given Command
                    m_Initialized = True
                End If

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Initialize = False
        End Try

    End Function

    ''' <summary>
    ''' Resets the shared result during Initialize and before each command; this returns False only
    ''' if the reset throws.
    ''' </summary>
    Private Function InitRuntime() As Boolean

        Try

            If m_Result Is Nothing Then
                m_Result = New FTPResult
            Else
                m_Result.Reset()
            End If

            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Private Sub DestroyAllClients()

        Try

            ' Each Destroy has its own handler, so a failure disposing one client does not stop
            ' the others.
            DestroyEdtClient()
            DestroyScpClient()
            DestroyTcpClient()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DestroyEdtClient()

        Try

            If m_EdtClient IsNot Nothing Then
                m_EdtClient.Dispose()
                m_EdtClient = Nothing
                ' The style is reset whenever any client is removed, even one that was not the
                ' active client.
                m_ClientStyle = ClientStyles.None
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DestroyScpClient()

        Try

            If m_ScpClient IsNot Nothing Then
                m_ScpClient.Dispose()
                m_ScpClient = Nothing
                m_ClientStyle = ClientStyles.None
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DestroyTcpClient()

        Try

            If m_TcpClient IsNot Nothing Then
                m_TcpClient.Dispose()
                m_TcpClient = Nothing
                m_ClientStyle = ClientStyles.None
            End If

        Catch ex As Exception

        End Try

    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        Try

            'To detect redundant calls
            If Not m_Disposed Then
                ' Set before the cleanup, so a repeated call does nothing even if the cleanup
                ' throws.
                m_Disposed = True

                'This is where we clean up any managed resources
                If disposing Then

                    'Destroy the client object if not already done
                    DestroyAllClients()

                    'Break reference to log object
                    If m_Log IsNot Nothing Then
                        m_Log = Nothing
                    End If

                End If

            End If 'not already disposed

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Try
            'Do not change this code.  Put any cleanup code in Dispose(ByVal disposing As Boolean) sub
            Dispose(True)
            GC.SuppressFinalize(Me)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Public ReadOnly Property DevType As Integer
        Get
            Return m_DevType
        End Get
    End Property

    Public ReadOnly Property IPAddr As String
        Get
            Return m_IPAddr
        End Get
    End Property

    Public ReadOnly Property MacNum As String
        Get
            Return m_MacNum
        End Get
    End Property

    Public ReadOnly Property TempDir As String
        Get
            Return m_TempDir
        End Get
    End Property

    'Timeout and Connection Parameters ------------------------------------------------

    Public Property CommandTimeout As Integer
        Get
            ' The setter clamps to 1000 through 300000 ms and maps 0 or less to 5000. Example: 500
            ' becomes 1000 and 400000 becomes 300000. The getter repeats the range check, so a
            ' field outside it reads as 5000.
            If m_CommandTimeout >= 1000 And m_CommandTimeout <= 300000 Then
                Return m_CommandTimeout
            Else
                Return 5000
            End If
        End Get
        Set(value As Integer)
            If value <= 0 Then
                m_CommandTimeout = 5000
            ElseIf value < 1000 Then
                m_CommandTimeout = 1000
            ElseIf value > 300000 Then
                m_CommandTimeout = 300000
            Else
                m_CommandTimeout = value
            End If
        End Set
    End Property

    Public Property NormConnectTimeout As Integer
        Get
            ' Same clamp as CommandTimeout, with 10000 as the default for 0 or less and for
            ' out-of-range fields.
            If m_NormConnectTimeout >= 1000 And m_NormConnectTimeout <= 300000 Then
                Return m_NormConnectTimeout
            Else
                Return 10000
            End If
        End Get
        Set(value As Integer)
            If value <= 0 Then
                m_NormConnectTimeout = 10000
            ElseIf value < 1000 Then
                m_NormConnectTimeout = 1000
            ElseIf value > 300000 Then
                m_NormConnectTimeout = 300000
            Else
                m_NormConnectTimeout = value
            End If
        End Set
    End Property

    Public Property SecureConnectTimeout As Integer
        Get
            ' Same clamp as CommandTimeout, with 60000 as the default.
            If m_SecureConnectTimeout >= 1000 And m_SecureConnectTimeout <= 300000 Then
                Return m_SecureConnectTimeout
            Else
                Return 60000 'One Minute
            End If
        End Get
        Set(value As Integer)
            If value <= 0 Then
                m_SecureConnectTimeout = 60000 'One Minute
            ElseIf value < 1000 Then
                m_SecureConnectTimeout = 1000
            ElseIf value > 300000 Then
                m_SecureConnectTimeout = 300000
            Else
                m_SecureConnectTimeout = value
            End If
        End Set
    End Property

    Public Property ServerConnectTimeout As Integer
        Get
            ' Same clamp as CommandTimeout, with 30000 as the default.
            If m_ServerConnectTimeout >= 1000 And m_ServerConnectTimeout <= 300000 Then
                Return m_ServerConnectTimeout
            Else
                Return 30000
            End If
        End Get
        Set(value As Integer)
            If value <= 0 Then
                m_ServerConnectTimeout = 30000
            ElseIf value < 1000 Then
                m_ServerConnectTimeout = 1000
            ElseIf value > 300000 Then
                m_ServerConnectTimeout = 300000
            Else
                m_ServerConnectTimeout = value
            End If
        End Set
    End Property

    '-------------------------------------------------------------------------------

    Private Function IsAlwaysSecure() As Boolean

        ' True for TCP-based, SFTP or secure-only devices. These get one connect pass, never a
        ' protocol switch, and never a generated inetd file.
        If m_UseTcpFTP Or m_UseSFTP Or m_SecureOnly Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Every public command starts here. This fails while another command is active or before
    ''' Initialize has succeeded, and otherwise resets m_Result. m_CommandActive then stays set
    ''' until CloseConnection runs with CommandDone True, which each command does in its Finally. A
    ''' refused command hands back a new, empty FTPResult instead of m_Result.
    ''' </summary>
    Private Function PrepareForCommand() As Boolean

        PrepareForCommand = False

        'Check that we are currently not in the process of another command and we have been initialized
        If Not m_CommandActive AndAlso m_Initialized AndAlso InitRuntime() Then
            m_CommandActive = True
            PrepareForCommand = True
        End If

    End Function

    ''' <summary>
    ''' Creates or truncates FilePath to zero bytes. Returns False for a blank path or on an I/O
    ''' error, which is logged.
    ''' </summary>
    Private Function CreateBlankTextFile(ByVal FilePath As String) As Boolean

        Try

            If Not String.IsNullOrWhiteSpace(FilePath) Then
                'Create Blank Text File
                Dim strmWriter As System.IO.StreamWriter = System.IO.File.CreateText(FilePath)
                strmWriter.Close()
                strmWriter.Dispose()

                Return True
            End If 'FilePath is not nothing

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Writes the SSH version reported by the SSH.NET client into the local version file. Other
    ''' clients report none; for them any local copy is deleted, and the result is whether that
    ''' delete worked. The Finally deletes the file whenever the result is False.
    ''' </summary>
    Private Function CreateSshVersionFile(ByVal LocalDir As String) As Boolean

        Dim WorkFileName As String = String.Empty
        Dim WorkFilePath As String = String.Empty
        Dim SshVersion As String = String.Empty

        Try

            If Not String.IsNullOrWhiteSpace(LocalDir) Then
                WorkFileName = DataFiles.GetFileName(VoipFiles.SSHVersion) '108
                WorkFilePath = System.IO.Path.Combine(LocalDir, WorkFileName)
                SshVersion = GetSshVersion()

                If String.IsNullOrWhiteSpace(SshVersion) Then
                    'Make sure the file is not present in the folder
                    Return Nortavio.Common.FileControl.RemoveFile(WorkFilePath)
                Else

                    Using strmWriter As System.IO.StreamWriter = System.IO.File.CreateText(WorkFilePath)
                        strmWriter.Write(SshVersion)
                        strmWriter.Flush()
                        strmWriter.Close()
                        Return True
                    End Using

                End If

            End If 'LocalDir defined

        Catch ex As Exception
            WriteException(ex)
        Finally

            'Make sure that the copied file does not exist if this function failed for any reason
            If Not CreateSshVersionFile AndAlso Not String.IsNullOrWhiteSpace(WorkFilePath) Then
                Nortavio.Common.FileControl.RemoveFile(WorkFilePath)
            End If

        End Try

    End Function

    Private Function GetAndCheckFactoryMac(ByVal LocalDir As String) As Boolean

        Try
            Dim FoundMac As String = String.Empty
            Return Me.GetAndCheckFactoryMac(LocalDir, FoundMac)

        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Downloads the factory file from the current remote directory and checks its MAC against
    ''' m_MacNum. FactoryPath is LocalDir followed by the name, so LocalDir must end in a separator.
    ''' On success WasVerified is set. On failure m_Result gets Invalid Mac when a different MAC was
    ''' read, or Mac Check Failed when no earlier message exists.
    ''' </summary>
    Private Function GetAndCheckFactoryMac(ByVal LocalDir As String, ByRef FoundMac As String) As Boolean

        Try
            GetAndCheckFactoryMac = False
            FoundMac = String.Empty

            Dim LogStr As String
            Dim MissingFactory As Boolean
            Dim FactoryFile As String = DataFiles.GetFileName(VoipFiles.FACTORY)
            Dim FactoryPath As String = LocalDir & FactoryFile

            ' The old local copy is removed first so a file left from an earlier run cannot pass
            ' the check. If it cannot be removed, the check fails.
            If Not FileControl.RemoveFile(FactoryPath) Then
                'Can't remove this file for some reason
                Exit Try
            End If

            'Get the factory file
            If Not PerformGetFile(FactoryPath, FactoryFile, MissingFactory) Then Exit Try

            'We have the file - Check that the MAC is valid in the Factory File
            Dim FileReader As New clsFileReader
            ' The branch below uses FoundMac to tell a different device (MACs compared ignoring
            ' case) from an unreadable file.
            If FileReader.CheckFactoryMac(m_MacNum, LocalDir, FoundMac) Then
                m_Result.WasVerified = True
                GetAndCheckFactoryMac = True

                If Not String.IsNullOrWhiteSpace(FoundMac) Then
                    LogStr = "Detected Mac Address = " & FoundMac
                    WriteToLog(LogStr)
                End If
            Else

                'Check for errors
                If Not String.IsNullOrWhiteSpace(FoundMac) AndAlso StrComp(UCase$(FoundMac), UCase$(m_MacNum)) <> 0 Then
                    'We had a mac != the unit we're connected to
                    m_Result.ErrorMsg = String.Format("Invalid Mac : {0}", FoundMac)
                    LogStr = "MAC Address from '" & FactoryFile & "' does not match.  Value retrieved = '" & FoundMac & "'"
                Else
                    'We were unable to read and verify the Factory MAC
                    LogStr = "Unable to read and verify the '" & FactoryFile & "' file from the device."
                End If

                WriteToLog(LogStr)
            End If 'factory mac not verified

        Catch ex As Exception
            WriteException(ex)
        Finally

            ' Runs even after an exception, so every failure leaves a message; a more specific
            ' earlier message is kept.
            If Not GetAndCheckFactoryMac AndAlso Not m_Result.HasMessage Then
                m_Result.ErrorMsg = "Mac Check Failed"
            End If

        End Try

    End Function

    ''' <summary>
    ''' Works like GetAndCheckFactoryMac but parses the whole factory file into FactoryVals.
    ''' CheckFactoryInfo also receives the device type and version.
    ''' </summary>
    Private Function GetAndCheckFactoryFile(ByVal LocalDir As String, ByRef FactoryVals As dbFactory) As Boolean

        Try
            GetAndCheckFactoryFile = False

            Dim LogStr As String
            Dim FoundMac As String = String.Empty
            Dim MissingFactory As Boolean
            ' Assigned before any exit, so callers never get Nothing back.
            FactoryVals = New dbFactory
            InitDefaults(FactoryVals)

            Dim FactoryFile As String = DataFiles.GetFileName(VoipFiles.FACTORY)
            Dim FactoryPath As String = LocalDir & FactoryFile

            If Not FileControl.RemoveFile(FactoryPath) Then
                'Can't remove this file for some reason
                Exit Try
            End If

            'Get the factory file
            If Not PerformGetFile(FactoryPath, FactoryFile, MissingFactory) Then Exit Try

            'We have the file - Check that the MAC is valid in the Factory File
            Dim FileReader As New clsFileReader
            If FileReader.CheckFactoryInfo(m_MacNum, LocalDir, m_DevType, m_VersObj, FactoryVals) Then
                'Set the flag in the options object so the calling method will know that it worked
                m_Result.WasVerified = True
                GetAndCheckFactoryFile = True

                If FactoryVals IsNot Nothing Then FoundMac = FactoryVals.MacNum
                If Not String.IsNullOrWhiteSpace(FoundMac) Then
                    LogStr = "Detected Mac Address = " & FoundMac
                    WriteToLog(LogStr)
                End If
            Else

                If FactoryVals IsNot Nothing Then FoundMac = FactoryVals.MacNum

                'Check for errors
                If Not String.IsNullOrWhiteSpace(FoundMac) AndAlso StrComp(UCase$(FoundMac), UCase$(m_MacNum)) <> 0 Then
                    'We had a mac != the unit we're connected to
                    m_Result.ErrorMsg = String.Format("Invalid Mac : {0}", FoundMac)
                    LogStr = "MAC Address from '" & FactoryFile & "' does not match.  Value retrieved = '" & FoundMac & "'"
                Else
                    'We were unable to read and verify the Factory MAC
                    LogStr = "Unable to read and verify the '" & FactoryFile & "' file from the device."
                End If

                WriteToLog(LogStr)
            End If 'factory mac not verified

        Catch ex As Exception
            WriteException(ex)
        Finally

            If Not GetAndCheckFactoryFile AndAlso Not m_Result.HasMessage Then
                m_Result.ErrorMsg = "Mac Check Failed"
            End If

        End Try

    End Function

    ''' <summary>
    ''' Fills FeatSet, always a new set for m_MacNum, from the device's features file. A missing
    ''' file, or a device type that ignores the file, is not a failure. Returns False only when the
    ''' file exists but cannot be fetched or parsed.
    ''' </summary>
    Private Function GetAndReadFeaturesFile(ByVal LocalDir As String, ByVal FactoryVals As dbFactory, ByRef FeatSet As FeatureSet) As Boolean

        Try
            GetAndReadFeaturesFile = True

            '---------------------------------------------------------------------------------
            'Create a new Empty Feature Set Object
            FeatSet = New FeatureSet(m_MacNum)

            '------------------------------------------------------------------------------
            'Read and Save the Features Enabled on the Box

            'Set a Default Platform
            Dim Platform As String
            ' With no factory values, the legacy conversion gets an empty platform.
            If FactoryVals Is Nothing Then
                Platform = String.Empty
            Else
                Platform = FactoryVals.PlatformTag
            End If

            'Read the Features File
            Dim MissingFile As Boolean
            Dim FileReader As clsFileReader
            Dim FeatureFile As String = DataFiles.GetFileName(VoipFiles.Features) '77
            Dim FeaturesPath As String = LocalDir & FeatureFile

            If DEVINFO(m_DevType).IgnoresFeatFile Then
                ' A stale local copy is removed so later steps cannot read it.
                FileControl.RemoveFile(FeaturesPath)
            Else

                'Get the file from the box
                If PerformGetFile(FeaturesPath, FeatureFile, MissingFile) Then
                    'Parse File For Enabled Feature Line
                    FileReader = New clsFileReader
                    If Not FileReader.ReadFeaturesFile(m_MacNum, LocalDir, FeatSet) Then GetAndReadFeaturesFile = False
                Else
                    'There was a problem reading the file
                    FileControl.RemoveFile(FeaturesPath)   'Make sure we don't leave anything in the temp directory
                    If Not MissingFile Then GetAndReadFeaturesFile = False

                End If 'Performed Get On Features File

            End If

            ' The conversion runs on empty sets too, and FeatSet is replaced by its result.
            If GetAndReadFeaturesFile Then
                'Check for the presence with legacy security flags and convert them
                'to the new security matrix format.
                FeatSet = DEVINFO.ConvertLegacySecurity(m_DevType, FeatSet, m_VersObj, Platform)
            End If

        Catch ex As Exception
            GetAndReadFeaturesFile = False
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Captures /proc/cpuinfo output into a local file for secure, non-TCP devices that have it.
    ''' Only the EdtNet client runs commands, so under the SSH.NET client this returns False and
    ''' leaves no file. Empty output returns True without a file.
    ''' </summary>
    Private Function GetCpuInfoFile(ByVal LocalDir As String) As Boolean

        Dim WorkFileName As String = ""
        Dim WorkFilePath As String = ""

        Try

            WorkFileName = DataFiles.GetFileName(VoipFiles.CpuInfo) '95
            WorkFilePath = System.IO.Path.Combine(LocalDir, WorkFileName)
            If m_UseTcpFTP = False And (m_UseSFTP = True Or m_SecureOnly = True) AndAlso DEVINFO(m_DevType).HasCpuInfo AndAlso FileControl.RemoveFile(WorkFilePath) Then

                ' The remote command is built from the local file name, so that name must equal
                ' the /proc entry.
                Dim CommStr As String = "cat /proc/" & WorkFileName
                WriteToLog(CommStr)

                'Run the command
                Dim CmdResult As String = String.Empty

                If RunSecureCommand(CommStr, CmdResult) Then

                    If String.IsNullOrWhiteSpace(CmdResult) Then
                        Return True
                    Else

                        'Write the results to a text file
                        Using strmWriter As System.IO.StreamWriter = System.IO.File.CreateText(WorkFilePath)
                            strmWriter.Write(CmdResult)
                            strmWriter.Flush()
                            strmWriter.Close()
                            Return True
                        End Using

                    End If

                End If 'Command ran Okay

            End If 'CPU Info Available

        Catch ex As Exception
            WriteException(ex)
        Finally

            'Make sure that the copied file does not exist if this function failed for any reason
            If Not GetCpuInfoFile AndAlso Not String.IsNullOrWhiteSpace(WorkFilePath) Then
                FileControl.RemoveFile(WorkFilePath)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Fetches the volatile DHCP runtime files from the temp directory for devices using DHCP. It
    ''' never fails its caller. When DHCP is off or undetected, or the first file cannot be fetched,
    ''' every local copy in FilesToGet is deleted. It can leave the session in m_TempDir.
    ''' </summary>
    Private Sub GetDHCPRuntimeFiles(ByVal LocalDir As String)

        Try

            'Get DHCP Runtime Files if Applicable
            If DEVINFO(m_DevType).HasDHCPRuntime Then

                Dim WorkFileName As String
                Dim WorkFilePath As String

                Dim FileReader As New clsFileReader
                Dim IsDhcpEnabled As Boolean        'This variable will be set true if the device is using DHCP
                If Not FileReader.CheckForDHCP(LocalDir, IsDhcpEnabled) Then
                    'We were unable to determine if the device is using DHCP.  Therefore, we
                    'will assume that it is not to avoid causing any issues with other non-DHCP devices.
                    IsDhcpEnabled = False
                End If

                'If the device has not been assigned an IP address via DHCP then we
                'should not be trying to get the DHCP runtime files. This entire block is only for devices using DHCP.

                'Get the DHCP runtime file. For most devices the iface_dynamic file will be present. If the device
                'was set to Auto IP (0.0.0.0 / LLDP) then the iface_auto file will be present.
                Dim MissingFile As Boolean
                Dim GetFailed As Boolean = False
                Dim FilesToGet As New List(Of String)

                ' The first entry in FilesToGet is the required one; the rest are optional.
                If DEVINFO(m_DevType).UseValNetInfo Then
                    WorkFileName = DataFiles.GetFileName(VoipFiles.ValNetInfo) '96
                    FilesToGet.Add(WorkFileName)
                Else
                    WorkFileName = DataFiles.GetFileName(VoipFiles.SubnetMask) '63
                    FilesToGet.Add(WorkFileName)
                    WorkFileName = DataFiles.GetFileName(VoipFiles.Gateway) '64
                    FilesToGet.Add(WorkFileName)
                    WorkFileName = DataFiles.GetFileName(VoipFiles.DNS1) '65
                    FilesToGet.Add(WorkFileName)
                    WorkFileName = DataFiles.GetFileName(VoipFiles.DNS2) '66
                    FilesToGet.Add(WorkFileName)
                End If

                If Not IsDhcpEnabled Then
                    'We do not have an IP address via DHCP, delete the copy of the file and report failure
                    GetFailed = True
                Else

                    'If we are using DHCP then query the file down from the device
                    'Switch to the temporary directory.
                    If Not ChangeActiveDirectory(m_TempDir) Then
                        'Failed to change to the temporary directory
                        GetFailed = True

                    Else
                        'Perform the get file function to retrieve the files from the device
                        For Index As Integer = 0 To FilesToGet.Count - 1
                            WorkFileName = FilesToGet.Item(Index)
                            WorkFilePath = System.IO.Path.Combine(LocalDir, WorkFileName)

                            'Download the file from the device
                            If Not Me.PerformGetFile(WorkFilePath, WorkFileName, MissingFile) Then

                                ' Only index 0 is required, so only its failure aborts and
                                ' triggers the cleanup below. A later file is allowed to be
                                ' missing, and just its partial copy is removed.
                                If Index > 0 Then
                                    FileControl.RemoveFile(WorkFilePath)
                                Else
                                    'Failed to download the file from the device
                                    GetFailed = True
                                    Exit For
                                End If 'Second or greater Get

                            End If 'Failed to Get File

                        Next 'Index

                    End If 'Active Directory Change Complete

                End If 'Dhcp is detected on device

                If GetFailed Then
                    'Make sure that no copies of the file exist in the local directory
                    'This function should not return a failed status since most devices
                    'will not have the files requested to be retrieved
                    For Each WorkFileName In FilesToGet
                        WorkFilePath = System.IO.Path.Combine(LocalDir, WorkFileName)
                        FileControl.RemoveFile(WorkFilePath)
                    Next
                End If

            End If 'Has Dhcp Runtime Files

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a generated inetd file listing the services the device answers on. This runs only for
    ''' devices that are not always secure, and only when the local file is absent or empty; an
    ''' empty one is deleted first. An existing non-empty file is left alone. Returns True only when
    ''' the file was fully written.
    ''' </summary>
    Private Function TryCreateDummyInetD(ByVal FilePath As String, ByVal PlatformTag As String) As Boolean

        Dim MakeFileCheck As Boolean = False
        Dim AllowFileCopy As Boolean
        Dim Resport As SecureResult
        Dim SecTester As SecureTest
        Dim LineList As New List(Of String)

        Try
            Dim LineStr As String
            Dim CreateOkay As Boolean = False

            If Not String.IsNullOrWhiteSpace(FilePath) AndAlso Not IsAlwaysSecure() Then

                'We don't want to make this file for secure only devices for the moment

                If Not System.IO.File.Exists(FilePath) Then
                    AllowFileCopy = True
                Else
                    'See if the file is blank
                    Dim FileDetail As New System.IO.FileInfo(FilePath)
                    If FileDetail.Length = 0 AndAlso FileControl.RemoveFile(FilePath) Then
                        AllowFileCopy = True
                    End If
                End If 'File Already Exists

                If AllowFileCopy Then
                    'Check if we are still connected to the device
                    If IsConnectionOpen() Then

                        ' A plain FTP connection lists only ftpd. A secure connection probes the
                        ' device first, and only on platforms whose comm state is
                        ' AlwaysSecure. Any other protocol, a canceled probe, or a result that is
                        ' neither secure nor unsecure writes nothing.
                        Select Case m_Protocol

                            Case ShellProtocols.Insecure
                                CreateOkay = True
                                LineList.Add("ftp stream tcp nowait root ftpd")

                            Case ShellProtocols.Secure
                                If DEVINFO.GetCommState(m_DevType, PlatformTag, ScanStates.StateLoaded, Nothing) = CommStates.AlwaysSecure Then 'Advanced Comm

                                    SecTester = New SecureTest(m_LocalIP)

                                    'Check if we are using an Alt SSH Batch
                                    If m_AltSSHPort > 0 AndAlso UseAltSSHPort() Then
                                        SecTester.SSHPort = m_AltSSHPort
                                    End If

                                    Resport = SecTester.PerformTest(m_IPAddr, m_Token)

                                    If Not Resport.Canceled Then

                                        ' IsSecure(True) is checked before IsUnsecure, so a device
                                        ' that passes the secure test gets only the ssh line.
                                        If Resport.IsSecure(True) Then
                                            CreateOkay = True
                                            LineList.Add("ssh stream tcp nowait root dropbear")
                                        ElseIf Resport.IsUnsecure Then
                                            CreateOkay = True

                                            'Add all available unsecure interfaces to the list
                                            If Resport.HasFTP Then LineList.Add("ftp stream tcp nowait root ftpd")
                                            If Resport.HasTelnet Then LineList.Add("telnet stream tcp nowait root telnetd")

                                            If Resport.HasSSH Then
                                                'We should not see this result since we only have cause to create an empty inetd.cfg file for
                                                'secure only devices, but return the ssh data line along with the others if it does show.
                                                LineList.Add("ssh stream tcp nowait root dropbear")
                                            End If

                                        End If 'Resport returned either Secure or Unsecure

                                    End If 'Resport Okay

                                End If 'Advanced Comm Supported

                        End Select

                    End If  'Connection for transfers is still open

                    'Create the empty file if we reached any valied results
                    If CreateOkay And LineList.Count > 0 Then

                        ' An unsecure result with no FTP, Telnet or SSH leaves LineList empty, and
                        ' then no file is written.
                        Try

                            'Create the text file
                            Using StreamWriter As System.IO.StreamWriter = System.IO.File.CreateText(FilePath)
                                'Write the comment string that indicates the reason this file was auto-created
                                StreamWriter.WriteLine("# DUMMY FILE CREATED BY TOOL DURING DOWNLOAD")
                                StreamWriter.WriteLine("")

                                'Write the valid inetd.conf interface registration lines
                                For Each LineStr In LineList
                                    StreamWriter.WriteLine(LineStr)
                                Next

                                StreamWriter.Flush()
                                StreamWriter.Close()

                                MakeFileCheck = True
                            End Using

                        Catch ex As Exception
                            WriteException(ex)
                        Finally

                            'Remove the file if the creation did not complete successfully
                            If Not MakeFileCheck Then FileControl.RemoveFile(FilePath)

                        End Try
                    End If  'Should create inetd.conf

                End If

            End If 'Filepath is good and not secure only

        Catch ex As Exception
            WriteException(ex)
        End Try

        Return MakeFileCheck

    End Function

    ''' <summary>
    ''' True when an alternate SSH port is set and the device version has the feature. Also True
    ''' when the version is undefined and the feature is possible for this device type. Exceptions
    ''' give False.
    ''' </summary>
    Private Function UseAltSSHPort() As Boolean

        Try

            If m_AltSSHPort > 0 Then
                If DEVINFO(m_DevType).UseAltSSHPort.HasFeature(m_VersObj) Then
                    Return True
                ElseIf VersFuncs.VersionIsDefined(m_VersObj) = False AndAlso
                        DEVINFO(m_DevType).UseAltSSHPort.FeaturePossible Then 'No revision string in factory file
                    Return True
                End If
            End If 'Alt SSH Specified

            Return False

        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The TCP protocol has no working directory, so every change succeeds there. With no client,
    ''' or a style of None, this returns False. CheckForDir reaches only the EdtNet client.
    ''' </summary>
    Private Function ChangeActiveDirectory(ByVal RemoteDir As String, Optional ByVal CheckForDir As Boolean = False) As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    Return True

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then
                        Return m_EdtClient.ChangeDirectory(RemoteDir, CheckForDir)
                    End If

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then
                        Return m_ScpClient.ChangeDirectory(RemoteDir)
                    End If

            End Select

        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    Private Function CloseConnection() As Boolean

        Try
            Return CloseConnection(True)

        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Closes the active client's session. CommandDone False keeps m_CommandActive set. A command
    ''' can then drop its FTP, SFTP or TCP session and go on to a shell step with no other command
    ''' starting in between. With CommandDone True the flag is cleared in the Finally, even if the
    ''' close throws. With no client, or a style of None, this returns False.
    ''' </summary>
    Private Function CloseConnection(ByVal CommandDone As Boolean) As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient Is Nothing Then
                        Return True
                    Else
                        Return m_TcpClient.CloseConnection
                    End If

                Case ClientStyles.EdtNet
                    If m_EdtClient Is Nothing Then
                        Return True
                    Else
                        Return m_EdtClient.CloseConnection
                    End If

                Case ClientStyles.ScpNet
                    If m_ScpClient Is Nothing Then
                        Return True
                    Else
                        Return m_ScpClient.CloseConnection
                    End If

            End Select

        Catch ex As Exception
            WriteException(ex)
        Finally
            If CommandDone Then m_CommandActive = False
        End Try

    End Function

    ''' <summary>
    ''' Only the SSH.NET client reports a version; every other case gives an empty string.
    ''' </summary>
    Private Function GetSshVersion() As String

        Try

            If m_ClientStyle = ClientStyles.ScpNet AndAlso m_ScpClient IsNot Nothing Then
                Return m_ScpClient.SshVersion
            End If

        Catch ex As Exception
            WriteException(ex)
        End Try

        Return String.Empty

    End Function

    Private Function IsConnectionOpen() As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then Return m_TcpClient.IsConnectionOpen

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.IsConnectionOpen

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then Return m_ScpClient.IsConnectionOpen

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' MissingFile is reset before the client call, so it is True only when the client reports that
    ''' the remote file does not exist. Callers treat that as an acceptable absence for optional
    ''' files.
    ''' </summary>
    Private Function PerformGetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean

        Try
            PerformGetFile = False
            MissingFile = False

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then Return m_TcpClient.PerformGetFile(LocalPath, RemoteFile, MissingFile)

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.PerformGetFile(LocalPath, RemoteFile, MissingFile)

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then Return m_ScpClient.PerformGetFile(LocalPath, RemoteFile, MissingFile)

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' TCP logs in with the password alone, on the connection InitClient prepared. The EdtNet and
    ''' SSH.NET clients open the connection and log in in one call. Returns Undefined with no client
    ''' or no settings.
    ''' </summary>
    Private Function PerformLogin(ByVal ClientVals As ClientSettings) As ConnectResults

        Dim ConnectResult As ConnectResults = ConnectResults.Undefined

        Try

            If ClientVals IsNot Nothing Then

                Select Case m_ClientStyle

                    Case ClientStyles.TcpBased
                        If m_TcpClient IsNot Nothing Then
                            ConnectResult = m_TcpClient.PerformLogin(ClientVals.Password)
                        End If

                    Case ClientStyles.EdtNet
                        If m_EdtClient IsNot Nothing Then
                            ConnectResult = m_EdtClient.OpenConnection(ClientVals)
                        End If

                    Case ClientStyles.ScpNet
                        If m_ScpClient IsNot Nothing Then
                            ConnectResult = m_ScpClient.OpenConnection(ClientVals)
                        End If

                End Select

            End If

        Catch ex As Exception
            WriteException(ex)
        End Try

        Return ConnectResult

    End Function

    ''' <summary>
    ''' This form lets the EdtNet client retry; the other clients take no retry option.
    ''' </summary>
    Private Function PerformPutFile(ByVal LocalPath As String, ByVal RemoteFile As String) As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then Return m_TcpClient.PerformPutFile(LocalPath, RemoteFile)

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.PerformPutFile(LocalPath, RemoteFile, True)

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then Return m_ScpClient.PerformPutFile(LocalPath, RemoteFile)

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' AllowRetry reaches only the EdtNet client; binary and firmware uploads pass False.
    ''' </summary>
    Private Function PerformPutFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByVal AllowRetry As Boolean) As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then Return m_TcpClient.PerformPutFile(LocalPath, RemoteFile)

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.PerformPutFile(LocalPath, RemoteFile, AllowRetry)

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then Return m_ScpClient.PerformPutFile(LocalPath, RemoteFile)

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Only the EdtNet client can run a remote command. TCP and SSH.NET return False with an empty
    ''' ResultStr.
    ''' </summary>
    Private Function RunSecureCommand(ByVal CommandStr As String, ByRef ResultStr As String) As Boolean

        Try
            ResultStr = String.Empty

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    Return False

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.RunSecureCommand(CommandStr, ResultStr)

                Case ClientStyles.ScpNet
                    Return False

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Writes msgStr straight into RemoteFile with no local file; EncryptString is passed on to the
    ''' client.
    ''' </summary>
    Private Function SendStringToFile(ByVal msgStr As String, ByVal EncryptString As Boolean, ByVal RemoteFile As String) As Boolean

        Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then Return m_TcpClient.SendStringToFile(msgStr, EncryptString, RemoteFile)

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then Return m_EdtClient.SendStringToFile(msgStr, EncryptString, RemoteFile)

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then Return m_ScpClient.SendStringToFile(msgStr, EncryptString, RemoteFile)

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function


    ''' <summary>
    ''' Zero or negative values are ignored and leave the client's timeout unchanged.
    ''' </summary>
    Private Sub SetTimeout(ByVal Timeout As Integer)

        Try
            If Timeout <= 0 Then Exit Try

            Select Case m_ClientStyle

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then m_TcpClient.SetTimeout(Timeout)

                Case ClientStyles.EdtNet
                    If m_EdtClient IsNot Nothing Then m_EdtClient.SetTimeout(Timeout)

                Case ClientStyles.ScpNet
                    If m_ScpClient IsNot Nothing Then m_ScpClient.SetTimeout(Timeout)

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the protocol to a client. The TCP file protocol gets TcpFileClient, and FTP and SFTP
    ''' get EdtNet. SCP gets SSH.NET, or EdtNet when legacy comm is set. Existing EdtNet and SSH.NET
    ''' clients are reused; their connection is opened later by PerformLogin.
    ''' </summary>
    Private Function InitClient(ByVal ClientVals As ClientSettings) As Boolean

        Try
            If ClientVals Is Nothing Then Exit Try

            Dim LogStr As String
            Dim ProtDesc As String = GetProtocolDesc(ClientVals.Protocol)
            Dim ReqClient As ClientStyles
            Select Case ClientVals.Protocol

                Case ShellProtocols.TcpFTP
                    ReqClient = ClientStyles.TcpBased

                Case ShellProtocols.Insecure, ShellProtocols.SecureFTP
                    ReqClient = ClientStyles.EdtNet

                Case ShellProtocols.Secure
                    If m_ShellOps.UseLegacyComm Then
                        ReqClient = ClientStyles.EdtNet
                    Else
                        ReqClient = ClientStyles.ScpNet
                    End If

                ' An unknown protocol gives None, and InitClient returns False.
                Case Else
                    ReqClient = ClientStyles.None

            End Select

            Select Case ReqClient

                Case ClientStyles.TcpBased
                    If m_TcpClient IsNot Nothing Then DestroyTcpClient()

                    LogStr = "Launching TCP File Client..."
                    WriteToLog(LogStr)

                    m_TcpClient = New TcpFileClient(m_EncryptPasswd)
                    m_TcpClient.SetLogWriter(m_Log)
                    m_Protocol = ClientVals.Protocol
                    m_ClientStyle = ReqClient

                    ' Only the TCP client connects here; if InitConnection fails, InitClient
                    ' returns False.
                    If m_TcpClient.InitConnection(ClientVals, m_LocalIP) Then Return True

                Case ClientStyles.EdtNet
                    LogStr = String.Format("Launching EdtNetPro {0} Client...", ProtDesc)
                    WriteToLog(LogStr)

                    'Reuse an existing client if it is already initialized
                    If m_EdtClient Is Nothing Then
                        m_EdtClient = New EdtFileClient
                        m_EdtClient.SetLogWriter(m_Log)
                    End If
                    m_Protocol = ClientVals.Protocol
                    m_ClientStyle = ReqClient
                    Return True

                Case ClientStyles.ScpNet
                    LogStr = String.Format("Launching SSH.NET {0} Client...", ProtDesc)
                    WriteToLog(LogStr)

                    'Reuse an existing client if it is already initialized
                    If m_ScpClient Is Nothing Then
                        m_ScpClient = New ScpFileClient
                        m_ScpClient.SetLogWriter(m_Log)
                    End If
                    m_Protocol = ClientVals.Protocol
                    m_ClientStyle = ReqClient
                    Return True

            End Select

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    Private Function OpenConnection(ByVal LocalDir As String, ByVal RemoteDir As String) As Boolean

        Try
            Return OpenConnection(LocalDir, RemoteDir, False, False)
        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    Private Function OpenConnection(ByVal LocalDir As String, ByVal RemoteDir As String, ByVal CheckForDir As Boolean) As Boolean

        Try
            Return OpenConnection(LocalDir, RemoteDir, CheckForDir, False)
        Catch ex As Exception
            WriteException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Connects, logs in and changes to RemoteDir. Every distinct, non-empty password in
    ''' m_PasswdList is tried once. A device that is not always secure may get a second pass on the
    ''' opposite protocol when PerformSecuritySwitch allows it. On any failure all clients are
    ''' destroyed before False is returned.
    ''' </summary>
    Private Function OpenConnection(ByVal LocalDir As String, ByVal RemoteDir As String, ByVal CheckForDir As Boolean, ByVal TransferASCII As Boolean) As Boolean

        Dim ConnectResult As ConnectResults
        Dim ClientVals As ClientSettings
        Dim PasswdList As List(Of String) = Nothing

        Try
            OpenConnection = False
            ConnectResult = ConnectResults.Undefined

            'If there's no potential for proper communication we're done
            If Not DeviceSupport.IsDefinedAddress(m_IPAddr) Then Exit Try

            'See if we were given a password
            If m_PasswdList Is Nothing OrElse m_PasswdList.Count = 0 Then
                ' An empty password list fails before any client is built. It is reported exactly
                ' like a rejected password.
                m_Result.BadPasswd = True
                m_Result.ErrorMsg = "Invalid Password"
                Exit Try
            End If

            'Keep track of all passwords that we've already tried successfully
            PasswdList = New List(Of String)

            'Create new client setting values
            ClientVals = New ClientSettings
            ClientVals.IPAddr = m_IPAddr
            ClientVals.UserName = m_CommSettings.UserName
            ClientVals.AsciiMode = TransferASCII
            ClientVals.ActiveMode = m_UseActiveMode
            ClientVals.LocalDirectory = LocalDir
            ClientVals.Token = m_Token
            ClientVals.CommandTimeout = CommandTimeout

            'Set up the number of times we intend to loop through the variable connect choices
            'This is based upon our security settings and whether or not we are allowed to
            'attempt both a secure and insecure connection to the device if the first attempt fails.
            Dim ConnectChoices As Integer = If(IsAlwaysSecure(), 1, 2)

            Dim TestNextProt As Boolean
            Dim PassIndex As Integer
            Dim PassStr As String
            Dim IsDefault As Boolean

            ' ConnectChoices is 1 for TCP, SFTP or secure-only devices and 2 otherwise. The second
            ' pass runs only if the first one set TestNextProt.
            For ConChoicesIndex As Integer = 1 To ConnectChoices

                'Set the initial state
                TestNextProt = False
                ' PasswdList holds the passwords tried in this pass only. It is cleared here so
                ' the same passwords are tried again on the other protocol.
                PasswdList.Clear()
                ConnectResult = ConnectResults.Undefined

                'Configure susbsequent connection parameters based upon security settings and connection number
                If m_UseTcpFTP Then
                    ' The TCP, SFTP and secure checks are tested in this order, so a device
                    ' flagged for TCP never uses SFTP even if both flags are set. TCP fixes both
                    ' timeouts at 10000 ms and uses the port taken from the net options in
                    ' Initialize.
                    ClientVals.Protocol = ShellProtocols.TcpFTP
                    ClientVals.ConnectTimeout = 10000     'Ten seconds
                    ClientVals.CommandTimeout = 10000     'Ten seconds
                    ClientVals.Port = m_SecNetworkPort
                ElseIf m_UseSFTP Then
                    ' SFTP uses the alternate SSH port only when UseAltSSHPort confirms it for
                    ' this device and version; otherwise it uses 22.
                    ClientVals.Protocol = ShellProtocols.SecureFTP
                    ClientVals.ConnectTimeout = ServerConnectTimeout
                    If m_AltSSHPort > 0 AndAlso UseAltSSHPort() Then
                        ClientVals.Port = m_AltSSHPort
                    Else
                        ClientVals.Port = 22
                    End If
                ElseIf m_SecureOnly Or m_SecureParams.UseSecure Then
                    ' On the second pass PerformSecuritySwitch has already flipped
                    ' m_SecureParams.UseSecure. That flip is how this chain picks the other
                    ' protocol for a device that is not secure-only.
                    ClientVals.Protocol = ShellProtocols.Secure
                    ClientVals.ConnectTimeout = SecureConnectTimeout
                    ClientVals.Port = 22
                Else
                    ClientVals.Protocol = ShellProtocols.Insecure
                    ClientVals.ConnectTimeout = NormConnectTimeout
                    ClientVals.Port = 21
                End If

                ' If no client can be built for the chosen protocol, no password is sent.
                ' ConnectResult stays Undefined and the connect fails without flagging a bad
                ' password.
                If InitClient(ClientVals) Then

                    'Okay we have a valid client - Try to connect and login with each password successively
                    'until we either find a valid password or exchange all of our passwords.
                    For Each PasswdItem As clsPasswdItem In m_PasswdList

                        ConnectResult = ConnectResults.Undefined
                        PassStr = PasswdItem.Passwd
                        IsDefault = PasswdItem.IsDefault             'Keep track of the default state flag

                        'Exit if cancellation is requested
                        If m_Token.IsCancellationRequested Then Exit For

                        ' Duplicates and empty strings are marked Failed without a login attempt.
                        ' They count as rejections, so the loop simply moves on. Example: the list
                        ' a, a, b sends a and then b.
                        If PasswdList.Count > 0 Then
                            'We should not be retrying with a password that we've previously tried
                            For PassIndex = 0 To PasswdList.Count - 1
                                If StrComp(PassStr, PasswdList.Item(PassIndex)) = 0 Then
                                    'Same password string - Are we going to have to try this again?
                                    ConnectResult = ConnectResults.Failed
                                    Exit For
                                End If
                            Next

                        End If

                        If PassStr Is Nothing OrElse PassStr.Length = 0 Then
                            'There's no point in going on
                            ConnectResult = ConnectResults.Failed
                        End If

                        'To see if we should go on
                        If ConnectResult = ConnectResults.Undefined Then
                            'We haven't tried this password nor has a previous connection failure
                            'made us not want to try it again.  It's worth a try
                            'Keep track of this new password to make sure we don't try it more than once.
                            PasswdList.Add(PassStr)
                            ClientVals.Password = PassStr

                            'Try to login with this password.
                            ConnectResult = PerformLogin(ClientVals)
                        End If

                        ' PasswdUsed is later handed to every shell script, so the shell logs in
                        ' with the password that worked here.
                        If ConnectResult = ConnectResults.Okay Then
                            'We found a match
                            m_Result.Connected = True
                            m_Result.PasswdUsed = PassStr
                            m_Result.PasswdWasDefault = IsDefault
                            Exit For 'out of for each
                        End If

                        ' A timeout or any other non-Failed result ends the pass here. That result
                        ' is what PerformSecuritySwitch inspects below.
                        If ConnectResult <> ConnectResults.Failed Then
                            'Only a rejected password lets us go on to the next password
                            Exit For
                        End If

                    Next 'Each Pass string

                End If

                'Check if we should switch security protocols

                'There has to be at least two (2) loops in order to switch
                'ConChoices index can not exceed the number of choices
                'Have not exhausted our initial choices of connecntions to make
                'Failed to connect with the currently defined connection method
                'Have not been using the same password combination for both a secure and insecure connection
                'Have not already switched security due to some other setting
                'The Secure state actually changed the next time through the loop (Secure test passed previously)

                If ConChoicesIndex = 1 And ConChoicesIndex < ConnectChoices And
                        ConnectResult <> ConnectResults.Okay AndAlso
                        PasswdList.Count = 1 AndAlso
                        Not m_Result.SecurityChanged AndAlso
                        PerformSecuritySwitch(ConnectResult) Then

                    ' A switch is only considered after the first pass, and only if exactly one
                    ' login attempt was made in it. Example: two different rejected passwords mean
                    ' two attempts, so there is no switch. UseSecure is already flipped here, so
                    ' True means the first pass was plain FTP and the retry will be secure.
                    If m_SecureParams.UseSecure Then
                        TestNextProt = True
                        m_Result.AutoSecured = True
                        WriteToLog("FTP connection failed.  Switching to a secure connection.")
                    ElseIf m_SecureParams.AskToUnsecure Then
                        'We are asking permission to downgrade the security state of this unit.
                        m_Result.RequestUnsecure = True
                        ' No retry on this branch: TestNextProt stays False, so the loop ends and
                        ' the caller acts on RequestUnsecure.
                        WriteToLog("Secure connection failed.  An unsecure connection may be required.")
                    Else
                        TestNextProt = True
                        m_Result.AutoUnsecured = True
                        WriteToLog("Secure connection failed.  Switching to an unsecure connection.")
                    End If

                End If 'Security State Changined

                If Not TestNextProt Then
                    'All done
                    Exit For
                Else
                    'Kill any client object prior to resuming the retest using the alternate protocol if
                    'we are not using legacy communications
                    If Not m_ShellOps.UseLegacyComm Then
                        ' With legacy comm both protocols use the EdtNet client, which is reused.
                        ' Otherwise the clients are destroyed so InitClient builds the one for the
                        ' new protocol.
                        SetTimeout(CommandTimeout)
                        DestroyAllClients()
                    End If
                End If

            Next 'Connect Choices Count

            'Re-issue default timeout for subsequent commands in case it was altered
            'as part of a connection split test
            SetTimeout(CommandTimeout)

            ' Only Okay and Failed are handled here. Undefined (no client, or a cancel before any
            ' attempt) and TimeOut leave OpenConnection False with whatever message m_Result
            ' already holds.
            Select Case ConnectResult

                Case ConnectResults.Okay
                    ' A failed directory change fails the whole connect, and the Finally then
                    ' destroys the logged-in client.
                    If Not ChangeActiveDirectory(RemoteDir, CheckForDir) Then Exit Try
                    OpenConnection = True

                Case ConnectResults.Failed
                    m_Result.BadPasswd = True
                    m_Result.ErrorMsg = "Invalid Password"

            End Select

        Catch ex As Exception
            WriteException(ex)
        Finally
            'Terminate the connection object in case it is still active
            If Not OpenConnection Then
                ' Destroying resets m_ClientStyle to None. PerformGetFile, PerformPutFile and the
                ' other dispatchers then return False until a new connect succeeds.
                DestroyAllClients()
                WriteToLog("The connection for file transfers could not be established.")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Decides whether OpenConnection may retry on the opposite protocol. It returns True only
    ''' after a TCP probe of the other port connects. It then clears both Check flags and flips
    ''' UseSecure, so no further switch can pass until Initialize loads the secure params again.
    ''' </summary>
    Private Function PerformSecuritySwitch(ByVal LastResult As ConnectResults) As Boolean

        Try
            PerformSecuritySwitch = False
            If IsAlwaysSecure() Then Exit Try 'Never any need for this on secure-only devices

            'The current state is opposite of what we are going to test
            Dim SecureChoice As Boolean = m_SecureParams.UseSecure
            Dim LogStr As String = String.Format("Last Connection Result = {0}", LastResult.ToString)
            WriteToLog(LogStr)

            'Check if the device may be in a secure state if we couldn't establish a
            'connection on the basis of this result
            'One of these two results does not prove that the opposite type of connection may be operable
            'The latter result (timeout), may be a firewall blocking access from this PC
            'It is possible that this fire wall may be one that is configured to prevent unauthorized
            'changes to an otherwise secure unit and allow access only to those devices that have
            'been authenticated as having the correct security privileges to make changes.  If so
            'we would not be able to get access to run the security adjustment script and we will
            'not test at all.
            If Not (LastResult = ConnectResults.Failed) And Not (LastResult = ConnectResults.TimeOut) Then
                ' Only a rejected login (Failed) or a TimeOut can lead to a switch; every other
                ' result stops here.
                WriteToLog("Invalid result.  Protocol switch will not be attempted.")
                Exit Try
            End If

            WriteToLog("Preparing for possible protocol switch...")

            Dim IPAddr As String = m_IPAddr
            Dim DestPort As Integer
            Dim Protocol As ShellProtocols
            Dim AllowProtocol As Boolean

            ' UseSecure is the protocol just tried. CheckNormal allows falling back to FTP on port
            ' 21, and CheckSecure allows moving up to SSH on port 22. With the relevant flag off,
            ' AllowProtocol stays False.
            If SecureChoice Then
                'We tested our preference for security on this device
                If m_SecureParams.CheckNormal Then
                    AllowProtocol = True
                    DestPort = 21
                    Protocol = ShellProtocols.Insecure
                End If
            Else
                'We tested our preference for non-security on this device
                If m_SecureParams.CheckSecure Then
                    AllowProtocol = True
                    DestPort = 22
                    Protocol = ShellProtocols.Secure
                End If
            End If

            If Not AllowProtocol Or m_Token.IsCancellationRequested Then

                'Check whether we were forbidden to test the alternate protocol and are thus
                'disallowing the auto switch or have changed the parameters since this
                'computation was made.
                If Not AllowProtocol Then
                    WriteToLog("Protocol switch has not been allowed.")
                Else
                    WriteToLog("Protocol switch has been cancelled.")
                End If
                Exit Try 'Protocol switch has not been validated
            End If

            Dim Tester As New TcpTest(m_LocalIP)
            Dim ConResult As Net.Sockets.SocketError
            Dim AssignedAddr As String

            'Check if we failed to download from a secure device and if the secure state
            'of the tested device may have changed
            If LastResult = ConnectResults.TimeOut Then

                ' After a secure timeout, the switch to FTP only proceeds if port 22 actively
                ' refuses. Any other socket result, including a timeout, does not show that SSH
                ' was turned off.
                If SecureChoice Then
                    'We may have lost the device, Lets try one more verification test

                    WriteToLog("Performing validation test for failed secure connection.")
                    ConResult = Tester.Connect(IPAddr, 22, m_Token)
                    LogStr = String.Format("Test Result = {0} : ({1})", ConResult.ToString, CInt(ConResult))
                    WriteToLog(LogStr)

                    If ConResult <> Net.Sockets.SocketError.ConnectionRefused Then
                        AllowProtocol = False
                        WriteToLog("Secure connection was not explicitly refused.  Protocol switch will not be attempted.")
                    End If

                Else
                    'Check if we have a default address and a gateway address outside of that subnet
                    If DeviceInfo.HasDefaultIPAddr(IPAddr) Then
                        AssignedAddr = If(m_LocalIP Is Nothing, String.Empty, m_LocalIP.ToString)
                        If String.IsNullOrWhiteSpace(AssignedAddr) OrElse Not IPSupport.IsSameSubnet(IPAddr, AssignedAddr, "255.255.255.0") Then
                            'We do not have a proper assigned IP address
                            AllowProtocol = False
                            WriteToLog("Known default IP detected.  Address assignment likely required.  Protocol switch will not be attempted.")
                        End If

                    End If

                End If

            End If 'Last Result is Timeout

            ' AllowProtocol is checked again because the timeout tests above can clear it.
            If AllowProtocol = False Or m_Token.IsCancellationRequested Then Exit Try  'Don't run this test if the secure state of the device is not clear

            LogStr = String.Format("Checking support for {0} connections on port {1}", Protocol.ToString, DestPort)
            WriteToLog(LogStr)

            ConResult = Tester.Connect(IPAddr, DestPort, m_Token)
            LogStr = String.Format("Test Result = {0} : ({1})", ConResult.ToString, CInt(ConResult))
            WriteToLog(LogStr)

            ' SocketError 0 is Success. Only a completed TCP connect to the alternate port lets
            ' the switch go ahead.
            If ConResult <> 0 Then
                WriteToLog("Test not successful.  Protocol switch will not be attempted.")
                Exit Try
            End If

            'If we get this far we have a connection with the alternate security protocol
            'Tell the calling sub to reset the protocol and try again with the new target
            'port address for the current IP address.
            WriteToLog("Test was successful.  Protocol switch may be attempted.")

            '---------------------------------------------------------------------------------
            'Put in a fail safe here - if the original test somehow got in a loop, we do not
            'want to keep repeating protocol switches
            m_SecureParams.CheckNormal = False
            m_SecureParams.CheckSecure = False
            ' Flipping UseSecure is what makes the next pass of OpenConnection choose the other
            ' protocol.
            m_SecureParams.UseSecure = Not SecureChoice
            PerformSecuritySwitch = True

        Catch ex As Exception
            WriteException(ex)
        End Try

    End Function

    Public Delegate Function AdjustSecurityDelegate(ByVal LocalDir As String, ByVal LockState As Boolean) As FTPResult

    ''' <summary>
    ''' Runs the device's security script to lock (LockState True) or unlock it, then checks the
    ''' outcome with port tests and the inetd service list. The device type must allow a shell. The
    ''' transfer session stays open while the script runs and is used again to reread inetd.
    ''' </summary>
    Public Function AdjustSecurity(ByVal LocalDir As String, ByVal LockState As Boolean) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim LogStr As String
            Dim GetPre As Boolean = True
            Dim CommandOK As Boolean
            Dim DaemonResult As Boolean

            'adjust_security is a processor-based command.  If the device has no shell it
            'can not be run.
            If Not DEVINFO(m_DevType).ShellEnabled Then
                GetPre = False
                m_Result.ErrorMsg = "Shell Not Allowed"
            End If

            Dim FileReader As New clsFileReader
            Dim DaemonFile As String
            Dim DaemonPath As String
            Dim MissingFile As Boolean
            Dim SSHFound As Boolean = False
            Dim FoundDaemons As HashSet(Of String) = New HashSet(Of String)

            'Initialize the log file
            InitBaseLogFile(LocalDir & ADJUST_SECURITY_LOG)
            LogStr = "Security Adjustment Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not OpenConnection(LocalDir, m_StorageDir) Then
                    GetPre = False
                    If Not m_Result.HasMessage Then m_Result.ErrorMsg = "Connection Failed"
                End If
            End If 'GetPre

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = False
            End If 'GetPre

            'Now check the /etc for the active inetd services
            If GetPre And Not m_Token.IsCancellationRequested AndAlso ChangeActiveDirectory(m_EtcDir) Then

                ' This first read only logs the services as they were before the change. The pass
                ' or fail test uses the second read, taken after the script.
                DaemonFile = DataFiles.GetFileName(VoipFiles.Inetd) '103
                DaemonPath = LocalDir & DaemonFile

                If PerformGetFile(DaemonPath, DaemonFile, MissingFile) Then
                    DaemonResult = FileReader.ReadInetDaemons(LocalDir, FoundDaemons)

                    If DaemonResult Then
                        LogStr = "Active Services Found :"
                        For Each WorkStr As String In FoundDaemons
                            LogStr = LogStr & " " & WorkStr
                        Next
                        WriteToLog(LogStr)
                    End If 'We found and read inetd.cfg
                End If 'We got inetd.cfg

            End If

            'Run the script if we have everything we need and are still connected to the device
            If GetPre And Not m_Token.IsCancellationRequested Then

                LogStr = "Preparing to run security script..."
                WriteToLog(LogStr)

                Dim Wsettings As New ShellSettings(m_ShellOps)
                InitFromComm(Wsettings, m_CommSettings)
                Wsettings.IPAddr = m_IPAddr
                Wsettings.Token = m_Token
                ' The script shell always connects over SSH, whatever protocol the transfer
                ' session used.
                Wsettings.SecurityParams.UseSecure = True
                Wsettings.LocalIP = m_LocalIP
                Wsettings.SecureTimeout = m_SSHConnectTimeout

                Wsettings.PasswdList = New List(Of String)
                Wsettings.PasswdList.Add(m_Result.PasswdUsed)

                ' The script is looked for in BinDir and then in the device type's AltBinDir,
                ' without duplicates.
                Dim PathList As New List(Of String)
                If Not String.IsNullOrWhiteSpace(m_CommSettings.BinDir) Then
                    PathList.Add(m_CommSettings.BinDir)
                End If

                Dim AltDir As String = DEVINFO(m_DevType).AltBinDir
                If Not String.IsNullOrWhiteSpace(AltDir) AndAlso Not PathList.Contains(AltDir) Then PathList.Add(AltDir)

                Dim Wshell As New CommandShell
                Wshell.SetLogFile(LogFileName, True)
                ' SSHFound comes back from the script run. When it is True, the inetd list is
                ' reread even if the script failed.
                Dim Wresult As ShellResult = Wshell.RunSecurityScript(Wsettings, PathList, LockState, SSHFound)
                If Wresult.Success Then
                    CommandOK = True
                    WriteToLog("Security script was successful")
                ElseIf Wresult.HasMessage AndAlso Not m_Result.HasMessage Then
                    m_Result.ErrorMsg = Wresult.ErrorMsg
                End If
                Wshell.Dispose()

                If CommandOK = True OrElse SSHFound = True Then

                    'Check for inetd.cfg
                    DaemonResult = False
                    ' Cleared so the final check sees only the services present after the script.
                    ' If the reread fails, DaemonResult stays False.
                    FoundDaemons.Clear()

                    If ChangeActiveDirectory(m_EtcDir) Then

                        DaemonFile = DataFiles.GetFileName(VoipFiles.Inetd) '103
                        DaemonPath = LocalDir & DaemonFile

                        If PerformGetFile(DaemonPath, DaemonFile, MissingFile) Then
                            DaemonResult = FileReader.ReadInetDaemons(LocalDir, FoundDaemons)

                            If DaemonResult Then
                                LogStr = "Active Services Found :"
                                For Each WorkStr As String In FoundDaemons
                                    LogStr = LogStr & " " & WorkStr
                                Next
                                WriteToLog(LogStr)
                            End If 'We found and read inetd.cfg
                        End If 'We got inetd.cfg

                    End If

                End If 'Ran the command

            End If

            'Check for success if it was required
            If CommandOK Then

                ' The final port tests run one second after the script finished.
                Threading.Thread.Sleep(1000)
                WriteToLog("Running final tests to validate settings...")

                'Run security tests to determine if the device is now secured
                Dim Tester As New SecureTest(m_LocalIP)
                If Not m_AltSSHPort = 0 AndAlso UseAltSSHPort() Then
                    Tester.SSHPort = m_AltSSHPort
                End If

                Dim TestResult As SecureResult = Tester.PerformTest(m_IPAddr, m_Token)

                If TestResult.Canceled Then
                    WriteToLog("Validation was canceled before tests could be completed")
                    If Not m_Result.HasMessage Then m_Result.ErrorMsg = "Validation Canceled"
                    Exit Try
                End If

                'Note results
                LogStr = TestResult.ResultString(ShellProtocols.TcpFTP)
                WriteToLog(LogStr)

                LogStr = TestResult.ResultString(ShellProtocols.Insecure)
                WriteToLog(LogStr)

                LogStr = TestResult.ResultString(ShellProtocols.Secure)
                WriteToLog(LogStr)

                'Check for the correct Security State
                'Additionally, check that all known daemons have been shut down
                If LockState Then
                    ' Locking succeeds when the port test is secure and the service list, if it
                    ' was read and is non-empty, no longer holds ftp or telnet.
                    If TestResult.IsSecure(False) Then
                        'We have a secure device.  Are all of the inetd daemons now shut down?
                        If DaemonResult = False Or FoundDaemons.Count = 0 Then
                            'We could not check so we will assume success
                            m_Result.Success = True
                        ElseIf FoundDaemons.Contains("ftp") = False And FoundDaemons.Contains("telnet") = False Then
                            'We have changed the state to secure and ftp and telnet have been closed
                            m_Result.Success = True
                        End If
                    End If
                Else
                    ' Unlocking succeeds when the port test is unsecure and the service list, if
                    ' it was read and is non-empty, holds ftp or telnet.
                    If TestResult.IsUnsecure Then
                        'We have lost all of the security settings on the unit
                        'This could also be attained if the secure daemons are present
                        'but disabled.
                        If DaemonResult = False Or FoundDaemons.Count = 0 Then
                            'We could not check so assume we have an unsecure state
                            m_Result.Success = True
                        ElseIf FoundDaemons.Contains("ftp") = True Or FoundDaemons.Contains("telnet") = True Then
                            'We have an insecure unit with both unsecure and secure daemons present
                            m_Result.Success = True
                        End If
                    End If
                End If

            End If  'Command went through

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()

            'Log the pass or fail state
            If m_Result.Success Then
                ' A successful run always returns an empty ErrorMsg.
                m_Result.ErrorMsg = String.Empty
                If LockState Then
                    WriteToLog("Device Secure")
                Else
                    WriteToLog("Device Unsecure")
                End If
            End If

        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Removes DNS settings from the device. It downloads the network storage file, edits the local
    ''' copy and uploads it to the temp directory. A shell script then copies the file to storage
    ''' and resets the device. UpdateSecs sets the shell's update timeout.
    ''' </summary>
    Public Function ClearDNSFromNetwork(ByVal LocalDir As String, ByVal UpdateSecs As Integer) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim LogStr As String
            Dim GetPre As Boolean = True
            ' The three connect timeouts below are raised to at least 180000 ms through their
            ' setters. They stay raised on this instance until the next Initialize sets them
            ' again.
            Dim MissingFile As Boolean

            'Increase connection timeout parameters if needed for manually scanning a PLC
            If NormConnectTimeout < CLEAR_DNS_CONNECT_TIMEOUT Then NormConnectTimeout = CLEAR_DNS_CONNECT_TIMEOUT
            If SecureConnectTimeout < CLEAR_DNS_CONNECT_TIMEOUT Then SecureConnectTimeout = CLEAR_DNS_CONNECT_TIMEOUT
            If ServerConnectTimeout < CLEAR_DNS_CONNECT_TIMEOUT Then ServerConnectTimeout = CLEAR_DNS_CONNECT_TIMEOUT

            'Initialize the log file
            InitBaseLogFile(LocalDir & CLEAR_DNS_LOG)
            LogStr = "Clear DNS Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Get File Names and Paths
            'File Names
            Dim DNSFile As String = DataFiles.GetFileName(VoipFiles.Network) '8
            'File Paths
            Dim DNSPath As String = LocalDir & DNSFile

            'Connect to the device
            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = False
            End If 'GetPre

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = False
            End If 'GetPre

            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not PerformGetFile(DNSPath, DNSFile, MissingFile) Then GetPre = False
            End If 'GetPre

            If GetPre And Not m_Token.IsCancellationRequested Then

                Dim StorageWriter As New clsFileWriter
                StorageWriter.WindowsPlatform = DEVINFO(m_DevType).WindowsPlatform

                If StorageWriter.ClearDNSFromNetworkFile(DNSPath) Then
                    LogStr = "Locally cached " & DNSFile & " has been modifed.  Preparing to upload..."
                Else
                    GetPre = False
                    LogStr = "Unable to modify locally cached " & DNSFile
                End If
                WriteToLog(LogStr)

            End If

            If GetPre And Not m_Token.IsCancellationRequested Then
                ' The edited file goes to the temp directory, not to storage; the shell copy below
                ' moves it into m_StorageDir.
                If Not ChangeActiveDirectory(m_TempDir) Then GetPre = False
            End If

            If GetPre And Not m_Token.IsCancellationRequested Then
                If Not PerformPutFile(DNSPath, DNSFile) Then GetPre = False
            End If 'GetPre

            'Close the connection we are done with it
            If GetPre Then CloseConnection(False)

            ' The transfer session was closed with CommandDone False just above, so the command
            ' stays active while the shell works. The Finally clears it.
            If GetPre And Not m_Token.IsCancellationRequested Then

                LogStr = "Preparing to copy the modified file to permanent storage"
                WriteToLog(LogStr)

                Dim Wsettings As New ShellSettings(m_ShellOps)
                InitFromComm(Wsettings, m_CommSettings)
                Wsettings.IPAddr = m_IPAddr
                Wsettings.Token = m_Token
                ' UseSecure reflects any protocol switch made while connecting, so the shell uses
                ' the security of the session that worked.
                Wsettings.SecurityParams.UseSecure = m_SecureParams.UseSecure
                Wsettings.LocalIP = m_LocalIP

                'The copy script and reset can take a while to complete.
                'Use at least 1.5 minutes for the secure connection timeout.
                Wsettings.SetUpdateTimeoutFromSecs(UpdateSecs)
                ' The copy and reset get at least 90000 ms over SSH. Example: an SSH timeout of
                ' 60000 ms becomes 90000, while 120000 ms is kept.
                If m_SSHConnectTimeout >= 90000 Then
                    Wsettings.SecureTimeout = m_SSHConnectTimeout
                Else
                    Wsettings.SecureTimeout = 90000
                End If

                Wsettings.PasswdList = New List(Of String)
                Wsettings.PasswdList.Add(m_Result.PasswdUsed)

                Dim FileList As New List(Of String)
                FileList.Add(DNSFile)

                Dim Wshell As New CommandShell
                Wshell.SetLogFile(LogFileName, True)
                Dim Wresult As ShellResult = Wshell.CopyUploadedDataFiles(Wsettings, m_TempDir, m_StorageDir, FileList, True)
                If Wresult.Success Then
                    m_Result.Success = True
                    LogStr = "File was successfully copied to permanent storage and the device was reset"
                    WriteToLog(LogStr)
                Else
                    GetPre = False
                    LogStr = "Unable to copy the modified file to permanent storage and reset the device."
                    WriteToLog(LogStr)
                End If
                Wshell.Dispose()
            End If

            ' This message appears only when cancellation skipped a step without any step failing.
            If GetPre And Not m_Result.Success And m_Token.IsCancellationRequested Then
                LogStr = "Clear attempt was canceled before it could be completed."
                WriteToLog(LogStr)
            End If

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Uploads the certificate info file to the temp directory, runs the CSR script there,
    ''' downloads the request it writes and copies it to CSRFilePath. It fails early, with no log,
    ''' when LocalDir, the temp dir, the ini path or CSRFilePath is blank, when the ini file is
    ''' missing locally, or when the device has no shell.
    ''' </summary>
    Public Function GenerateCSR(ByVal LocalDir As String, ByVal IniFilePath As String, ByVal CSRFilePath As String) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim LogStr As String
            Dim GetPre As Boolean = True
            Dim ScriptRun As Boolean = False
            Dim ScriptFileDL As Boolean = False
            Dim ScriptPath As String = String.Empty
            Dim IniName As String = String.Empty
            Dim IniRemote As String = String.Empty
            Dim CSRName As String = String.Empty
            Dim CSRLocalPath As String = String.Empty

            'Validate the Parameters
            If GetPre Then
                If String.IsNullOrWhiteSpace(LocalDir) Or String.IsNullOrWhiteSpace(m_TempDir) Then
                    GetPre = False
                ElseIf Not DEVINFO(m_DevType).ShellEnabled Then
                    GetPre = False
                ElseIf String.IsNullOrWhiteSpace(IniFilePath) Or String.IsNullOrWhiteSpace(CSRFilePath) Then
                    GetPre = False
                ElseIf Not System.IO.File.Exists(IniFilePath) Then
                    GetPre = False
                End If
            End If

            'Configure file names and paths

            If GetPre Then
                'File Names
                IniName = DataFiles.GetFileName(VoipFiles.CSR_Gen) 'Certificate Information Script
                CSRName = DataFiles.GetFileName(VoipFiles.DeviceCSR) 'Certificate Request Mail Archive
                'File Paths
                If m_TempDir.EndsWith("/") Then
                    ScriptPath = m_TempDir & IniName
                    IniRemote = m_TempDir & CSRName
                Else
                    ScriptPath = m_TempDir & "/" & IniName
                    IniRemote = m_TempDir & "/" & CSRName
                End If
                ' Local paths here use Path.Combine. The log path below uses plain concatenation,
                ' so LocalDir must end in a separator.
                CSRLocalPath = System.IO.Path.Combine(LocalDir, CSRName)
            End If

            'Initialize the log file
            If GetPre Then
                InitBaseLogFile(LocalDir & CSR_LOG)
                LogStr = "Certificate Signing Request Log for " & m_MacNum & " at IP Address " & m_IPAddr
                WriteToLog(LogStr)
            End If

            'Connect to the device
            If GetPre AndAlso Not m_Token.IsCancellationRequested Then
                If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = False
            End If 'GetPre

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If GetPre AndAlso Not m_Token.IsCancellationRequested Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = False
            End If 'GetPre

            If GetPre AndAlso Not m_Token.IsCancellationRequested Then
                If Not ChangeActiveDirectory(m_TempDir) Then
                    GetPre = False
                    LogStr = String.Format("Failed Directory Change: {0}", m_TempDir)
                    WriteToLog(LogStr)
                    If Not m_Result.HasMessage Then m_Result.ErrorMsg = LogStr
                End If
            End If

            If GetPre AndAlso Not m_Token.IsCancellationRequested Then

                If String.IsNullOrWhiteSpace(IniName) Then
                    'If the file name is not defined, then we failed here and don't move any further
                    GetPre = False
                ElseIf Not PerformPutFile(IniFilePath, IniName) Then
                    GetPre = False
                    LogStr = String.Format("Failed Upload: {0}", IniName)
                    WriteToLog(LogStr)
                    If Not m_Result.HasMessage Then m_Result.ErrorMsg = LogStr
                End If

            End If

            If GetPre AndAlso Not m_Token.IsCancellationRequested Then

                LogStr = "Preparing to run CSR generation script"
                WriteToLog(LogStr)

                Dim Wshell As CommandShell
                Dim Wresult As ShellResult
                Dim Wsettings As New ShellSettings(m_ShellOps)
                InitFromComm(Wsettings, m_CommSettings)
                Wsettings.IPAddr = m_IPAddr
                Wsettings.Token = m_Token
                Wsettings.SecurityParams.UseSecure = m_SecureParams.UseSecure
                Wsettings.LocalIP = m_LocalIP
                Wsettings.SecureTimeout = m_SSHConnectTimeout
                Wsettings.PasswdList = New List(Of String)
                Wsettings.PasswdList.Add(m_Result.PasswdUsed)
                Wshell = New CommandShell
                Wshell.SetLogFile(LogFileName, True)
                Wresult = Wshell.RunCSRGenScript(Wsettings, ScriptPath, IniRemote)
                If Wresult.Success Then
                    ScriptRun = True
                    WriteToLog("CSR generation successful")
                Else
                    GetPre = False
                    WriteToLog("CSR generation failed")
                    If Wresult.HasMessage AndAlso Not m_Result.HasMessage Then m_Result.ErrorMsg = Wresult.ErrorMsg
                End If
                Wshell.Dispose()
            End If

            If GetPre AndAlso Not m_Token.IsCancellationRequested Then
                If ScriptRun Then
                    ' The download reads from the temp directory set earlier; nothing has changed
                    ' the session's directory since the upload. ScriptFileDL only receives the
                    ' missing-file flag, and any download failure is fatal.
                    If Not PerformGetFile(CSRLocalPath, CSRName, MissingFile:=ScriptFileDL) Then
                        GetPre = False
                        LogStr = String.Format("Failed Download: {0}", CSRName)
                        WriteToLog(LogStr)
                        If Not m_Result.HasMessage Then m_Result.ErrorMsg = LogStr
                    Else

                        'We've gotten the CSR file
                        LogStr = String.Format("Copy To: {0}", CSRFilePath)
                        WriteToLog(LogStr)

                        ' Success requires the final copy to CSRFilePath, not just the download
                        ' into LocalDir.
                        If FileControl.CopyFile(CSRLocalPath, CSRFilePath) Then
                            m_Result.Success = True
                        Else
                            GetPre = False
                            LogStr = "Failed Final Copy to Storage"
                            WriteToLog(LogStr)
                            If Not m_Result.HasMessage Then m_Result.ErrorMsg = LogStr
                        End If

                    End If
                End If
            End If

            If GetPre And Not m_Result.Success And m_Token.IsCancellationRequested Then
                LogStr = "Generation was canceled before it could be completed."
                WriteToLog(LogStr)
                If Not m_Result.HasMessage Then m_Result.ErrorMsg = "CSR Generation Canceled"
            End If

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    Public Delegate Function GetFilesForVerifyDelegate(ByVal LocalDir As String, ByVal FactoryOnly As Boolean) As FTPResult

    ''' <summary>
    ''' Downloads the files verification needs. FactoryOnly stops after the factory file and the SSH
    ''' version file. GetPre here is a failure flag, so True means stop.
    ''' </summary>
    Public Function GetFilesForVerify(ByVal LocalDir As String, ByVal FactoryOnly As Boolean) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String

            Dim MissingFile As Boolean
            Dim WorkFile As String = ""
            Dim WorkPath As String = ""
            Dim FeatSet As FeatureSet = Nothing              'Feature Set from the box. Will be empty on failure.
            Dim FactoryVals As dbFactory = Nothing

            'Initialize the log file
            InitBaseLogFile(LocalDir & VERIFY_LOG)
            LogStr = "Verification Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryFile(LocalDir, FactoryVals) Then GetPre = True
            End If 'GetPre

            ' The version file result is ignored; a missing version never fails verification.
            If Not GetPre Then CreateSshVersionFile(LocalDir)

            If Not FactoryOnly Then

                'Read the Features File
                If Not GetPre Then
                    If Not GetAndReadFeaturesFile(LocalDir, FactoryVals, FeatSet) Then GetPre = True
                End If

                'if we go this far, we're good to go with the rest of the downloads

                'Get the Network File
                If Not GetPre Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.ToolData) '2
                    WorkPath = LocalDir & WorkFile
                    'This file may or may not exist on any given unit, depending on manufacturer, type of device
                    'and whether or not it is configured to use fixed IP addressing
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                        ' The box network file is optional; the storage network file below is
                        ' required.
                        If Not MissingFile Then GetPre = True
                    End If

                End If 'GetPre

                If Not GetPre Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Network) '8
                    WorkPath = LocalDir & WorkFile
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                End If 'GetPre

                If Not GetPre Then
                    If DEVINFO(m_DevType).HasSacFile Then 'Serial Adapter Cards
                        WorkFile = DataFiles.GetFileName(VoipFiles.SystemAccess) '80
                        WorkPath = LocalDir & WorkFile
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            If Not MissingFile Then GetPre = True       'Check if we should really try to get this file

                            ' Failing to delete a partial copy counts as failure.
                            If Not FileControl.RemoveFile(WorkPath) Then GetPre = True    'Remove the file if it got transfered over
                        End If
                    End If
                End If

                If Not GetPre Then
                    If GetLiveRuntimeFiles(LocalDir, FactoryVals, FeatSet) = False Then GetPre = True
                End If 'GetPre

            End If 'Not FactoryOnly

            'At this point, we are committed - all files that we need will either exist at this point or won't exist regardless
            'Set the return code for positive confirmation if we get here.
            m_Result.Success = Not GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally

            'Terminate the connection object if it still exists
            CloseConnection()

        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Downloads the detected-cards file from the temp directory after the MAC check. Any failure,
    ''' including a missing file, deletes the local copy and fails the command.
    ''' </summary>
    Public Function GetActiveSerialCards(ByVal LocalDir As String) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String
            Dim MissingFile As Boolean
            Dim FileName As String
            Dim FilePath As String = ""

            'Initialize the log file
            InitBaseLogFile(LocalDir & DETECT_CARDS_LOG)
            LogStr = "Card Detection Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True
            End If 'GetPre

            If Not GetPre Then
                'Get the Active Cards File
                FileName = DataFiles.GetFileName(VoipFiles.SPIActive) '46
                FilePath = LocalDir & FileName

                If Not ChangeActiveDirectory(m_TempDir) Then
                    GetPre = True
                    FileControl.RemoveFile(FilePath)
                Else
                    'Get the file
                    If PerformGetFile(FilePath, FileName, MissingFile) Then
                        'Files gotten successfully
                        m_Result.Success = True
                    Else
                        GetPre = True
                        'Remove the file if one was transfered over
                        FileControl.RemoveFile(FilePath)
                    End If
                End If

            End If 'GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Downloads the contents file for each requested managed type. ValidTypes is always a new
    ''' list, even when the command is refused. It ends up holding the types whose contents file is
    ''' now local; a type with no remote file gets a blank local one and still counts. Success needs
    ''' every type to work, but a failing type does not stop the rest.
    ''' </summary>
    Public Function GetManagedFilesTOC(ByVal LocalDir As String, ManFileList As List(Of ManagedFileTypes), ByRef ValidTypes As List(Of ManagedFileTypes)) As FTPResult

        ValidTypes = New List(Of ManagedFileTypes)

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String
            Dim MissingFile As Boolean
            Dim FileName As String
            Dim FilePath As String = ""
            Dim TocFile As VoipFiles

            ' An empty list succeeds without connecting. Exit Try still reaches the Finally, which
            ' clears the command flag.
            If ManFileList.Count = 0 Then
                m_Result.Success = True
                Exit Try
            End If

            'Initialize the log file
            InitBaseLogFile(LocalDir & MANAGED_DNLD_LOG)
            LogStr = "Download Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True
            End If 'GetPre

            If Not GetPre Then

                For Each ManType As ManagedFileTypes In ManFileList

                    'Note that there are multiple types that could point in the same direction for some platforms
                    If ValidTypes.Contains(ManType) Then Continue For

                    ' A type already in ValidTypes is skipped, so a repeated type is fetched once.
                    TocFile = DataFiles.GetManagedFilesTOC(ManType)
                    ' A value of 0 means the type has no contents file. That fails the command,
                    ' but the loop goes on.
                    If TocFile = 0 Then
                        GetPre = True
                    Else

                        'Get the Contents File
                        FileName = DataFiles.GetFileName(TocFile)
                        FilePath = LocalDir & FileName

                        'Get the file
                        If PerformGetFile(FilePath, FileName, MissingFile) Then
                            'Files gotten successfully
                            ValidTypes.Add(ManType)
                        Else
                            If MissingFile AndAlso CreateBlankTextFile(FilePath) Then
                                'Contents file was not present on the device.  We can and will create a blank file.
                                'This is not considered a fail condition.
                                ValidTypes.Add(ManType)
                            End If

                            'Check if the file was added to the successfully gotten file list
                            If Not ValidTypes.Contains(ManType) Then
                                'Either the file was not missing or we were unable to create the blank file in
                                'place of a missing contents file.
                                GetPre = True        'Flag the failure
                                FileControl.RemoveFile(FilePath) 'Remove the file if one was transfered but was somehow corrupt
                            End If

                        End If 'File was gotten

                    End If

                Next

                If Not GetPre Then m_Result.Success = True 'We made it through without error

            End If 'GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    Public Delegate Function GetRecoveryDataDelegate(ByVal LocalDir As String, ByRef DataObj As dbRecoveryData) As FTPResult

    ''' <summary>
    ''' Collects recovery data: the MAC from the factory file, the beacon string and the recovery
    ''' file path. DataObj is created before the busy check, so the caller always gets an object.
    ''' The beacon and recovery files may be missing without failing the command.
    ''' </summary>
    Public Function GetRecoveryData(ByVal LocalDir As String, ByRef DataObj As dbRecoveryData) As FTPResult

        'Create the new output data object
        DataObj = New dbRecoveryData

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String
            Dim MissingFile As Boolean
            Dim WorkFile As String = ""
            Dim WorkPath As String = ""
            Dim FoundMac As String = ""
            Dim BeaconStr As String = ""

            'Set the IPAddress if we have a valid address
            If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(m_IPAddr) Then
                ' DataObj.IPAddr keeps its default unless m_IPAddr is a defined address.
                DataObj.IPAddr = m_IPAddr
            End If

            'Initialize the log file
            InitBaseLogFile(LocalDir & RECOVERY_LOG)
            If Len(m_MacNum) > 0 Then
                LogStr = "Recovery Log for " & m_MacNum & " at IP Address " & m_IPAddr
            Else
                LogStr = "Recovery Log for IP Address " & m_IPAddr
            End If
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Get the Factory.cfg file and read the totally optional Factory MAC - We should try this out
            'to see if the information is available on this device.
            If Not GetPre Then

                If Not GetAndCheckFactoryMac(LocalDir, FoundMac) Then GetPre = True
                ' FoundMac is copied even when the check fails, so a device with a different MAC
                ' still reports it.
                If Not String.IsNullOrWhiteSpace(FoundMac) Then DataObj.MacNum = FoundMac

            End If

            'Get the beacon.conf file and read the beacon string.  This field is also totally optional.
            If Not GetPre Then

                WorkFile = DataFiles.GetFileName(VoipFiles.BeaconString) '70
                WorkPath = LocalDir & WorkFile

                'Get the file
                If PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                    Dim FileReader As New clsFileReader
                    If FileReader.ReadBeaconString(LocalDir, BeaconStr) Then
                        DataObj.BeaconString = BeaconStr
                        If Not String.IsNullOrWhiteSpace(BeaconStr) Then
                            LogStr = "Beacon String = " & BeaconStr
                            WriteToLog(LogStr)
                        End If

                    Else
                        'We were unable to parse the file.  This would be a rare case
                        'most likely due to corruption or the file being modified on the unit
                        GetPre = True
                    End If

                Else
                    'We were unable to get the file we need.  Check if it is missing first.
                    If Not MissingFile Then GetPre = True
                End If

            End If 'Beacon.conf

            If Not GetPre Then 'Recovery.cfg

                WorkFile = DataFiles.GetFileName(VoipFiles.RecoveryData) '73
                WorkPath = LocalDir & WorkFile

                If PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                    ' RecoveryFile is set only when the local file exists after the get.
                    If System.IO.File.Exists(WorkPath) Then DataObj.RecoveryFile = WorkPath
                Else
                    If Not MissingFile Then GetPre = True
                End If

            End If 'Get Recovery

            'Set the return code for positive confirmation if we get here.
            m_Result.Success = Not GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Downloads one SIP registration status file from the temp directory.
    ''' </summary>
    Public Function GetSIPRegStatusFile(ByVal LocalDir As String, ByVal ChannelNum As Integer) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim LogStr As String
            Dim MissingFile As Boolean
            Dim FileName As String
            Dim FilePath As String = ""
            Dim ChanIndex As Integer
            Dim GetPre As Boolean

            ' ChannelNum is zero-based and the file name template is one-based. Example: channel 0
            ' reads the file for identity 1.
            ChanIndex = ChannelNum + 1 'We are using an index starting with one, not zero

            'Initialize the log file
            InitBaseLogFile(LocalDir & SIP_STATUS_LOG)
            LogStr = "SIP Status Download Log for " & m_MacNum & ", Identity " & ChanIndex & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True
            End If 'GetPre

            If Not GetPre Then
                'Get the SIP Registration Status File
                FileName = DataFiles.GetFileName(VoipFiles.SIPRegStatus) '85
                FileName = String.Format(FileName, ChanIndex)
                FilePath = LocalDir & FileName

                If Not ChangeActiveDirectory(m_TempDir) Then
                    GetPre = True
                    FileControl.RemoveFile(FilePath)
                Else
                    'Get the file
                    If PerformGetFile(FilePath, FileName, MissingFile) Then
                        'Files gotten successfully
                        m_Result.Success = True
                    Else
                        GetPre = True
                        'Remove the file if one was transfered over
                        FileControl.RemoveFile(FilePath)
                    End If
                End If

            End If 'GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    Public Delegate Function GetFilesDelegate(ByVal LocalDir As String, ByVal StateOnVerify As Integer, ByVal UseDefaults As Boolean, ByVal SavedItems As DEFAULT_ITEMS_SAVED) As FTPResult

    ''' <summary>
    ''' Full scan: connect, verify the factory file, then download every configuration file that the
    ''' device type, features and version call for. GetPre is a failure flag here. Files guarded by
    ''' "If Not MissingFile" may be absent; all others must download. With UseDefaults, only the
    ''' network, storage, serial adapter and live runtime steps run.
    ''' </summary>
    Public Function GetAllFilesFromBox(ByVal LocalDir As String, ByVal StateOnVerify As Integer, ByVal UseDefaults As Boolean, ByVal SavedItems As DEFAULT_ITEMS_SAVED) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String

            Dim MissingFile As Boolean
            Dim WorkFile As String = ""
            Dim WorkPath As String = ""
            Dim NumSIPAudios As Integer
            Dim NumAudios As Integer
            Dim Use848Values As Boolean
            Dim HasSerCards As Boolean
            Dim InputStyle As InputStyles
            Dim RelayStyle As RelayStyles
            Dim GetDefaults As Boolean
            Dim FeatSet As FeatureSet = Nothing
            Dim FactoryVals As dbFactory = Nothing

            'Initialize the log file
            InitBaseLogFile(LocalDir & GET_LOG)
            LogStr = "Scan Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryFile(LocalDir, FactoryVals) Then GetPre = True
            End If 'GetPre

            ' The version file result is ignored.
            If Not GetPre Then CreateSshVersionFile(LocalDir)

            'The remaining files are only transferred if the box was verified in the requested state
            If m_Result.WasVerified And StateOnVerify = 1 Then

                'Read the Features File
                'We need the feature set as soon as possible so that we can use it to determine which files to get
                If Not GetPre Then
                    ' WasVerified is set only by a passed factory check, so FactoryVals is filled
                    ' inside this block. A StateOnVerify other than 1 ends the scan after the
                    ' factory file and still reports success.
                    If Not GetAndReadFeaturesFile(LocalDir, FactoryVals, FeatSet) Then GetPre = True
                End If

                'Get Simple Models
                Use848Values = DEVINFO(m_DevType).Use848Values
                ' With serial cards or the 848 values, per-channel audio files are not fetched
                ' below.
                HasSerCards = DEVINFO(m_DevType).HasSerialCards

                'Get the Network File
                If Not GetPre Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.ToolData) '2
                    WorkPath = LocalDir & WorkFile
                    'This file may or may not exist on any given unit, depending on manufacturer, type of device
                    'and whether or not it is configured to use fixed IP addressing
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                        If Not MissingFile Then GetPre = True
                    End If

                End If 'GetPre

                'Get the Network Storage File
                If Not GetPre Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Network) '8
                    WorkPath = LocalDir & WorkFile
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                End If 'GetPre

                'Get the Storage File
                If Not GetPre Then

                    'We always want to transfer this box of information in all cases except for one - if
                    'the user had selected to save their current definitions for both the box name and the
                    'host name, we will exempt this from the get files process if defaults are used in this boot
                    GetDefaults = True      'Assume a typical Get is Valid
                    If UseDefaults AndAlso Not SavedItems.BoxName And Not SavedItems.HostName Then GetDefaults = False

                    If GetDefaults Then

                        WorkFile = DataFiles.GetFileName(VoipFiles.System) '9
                        WorkPath = LocalDir & WorkFile

                        'This file type should always transfer successfully
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True

                    End If
                End If

                'Get the Serial Adapter Cards File
                If Not GetPre Then
                    If DEVINFO(m_DevType).HasSacFile Then 'Serial Adapter Cards
                        WorkFile = DataFiles.GetFileName(VoipFiles.SystemAccess) '80
                        WorkPath = LocalDir & WorkFile

                        ' With defaults, any local serial adapter file is deleted and nothing is
                        ' fetched.
                        If UseDefaults Then
                            'If we are using defaults at this time, do not get this file if it is present.
                            FileControl.RemoveFile(WorkPath)
                        Else
                            'We don't need to do anything else here if the file is present.  It will be used by the tool
                            'without modification.

                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True        'Flag the failure if the file is not missing
                                ' Failing to delete the local copy counts as failure.
                                If Not FileControl.RemoveFile(WorkPath) Then GetPre = True    'Remove the file if one was transfered over
                            End If

                        End If 'Use Defaults in this boot or not
                    End If  'Has SAC File
                End If 'GetPre

                If Not UseDefaults Then

                    'Transfer everything now except defaults
                    'Anything done in this section should have a matching transfer in the update command

                    'Get the Video Source File
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasVideo Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.VideoCfg) '57
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If

                    'Get the IC Main file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).IC_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.InformaCast) '75
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True   'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Synch Apps Main file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SynApps_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SynApps) '78
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True   'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Card Files
                    If Not GetPre Then
                        If HasSerCards Then    'Only get these if we are not using defaults
                            If Not GetPre Then
                                'Get the CardsEnable file
                                WorkFile = DataFiles.GetFileName(VoipFiles.SPICards) '45
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                            If Not GetPre Then
                                'Get the Card documentation file
                                WorkFile = DataFiles.GetFileName(VoipFiles.SPIChannels) '47
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                            If Not GetPre Then
                                'Get the Card defs file
                                WorkFile = DataFiles.GetFileName(VoipFiles.SPIInputs) '48
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                        End If 'Has Serial Cards
                    End If 'GetPre

                    'Get the combo props rec file if applicable
                    If Not GetPre Then
                        If DEVINFO(m_DevType).UseHybridPropsRec Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.HybridProps) '49
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If  'Combo Props Rec

                    'Get the Button Pad Files
                    If Not GetPre Then
                        If DEVINFO(m_DevType).PropType = PropTypes.Admin Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.AdminProps) '52
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Propagator + Button Pad files
                    If Not GetPre Then
                        If DEVINFO(m_DevType).PropType = PropTypes.ClockGW Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.ClockGW) '91
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Strobe files
                    If Not GetPre Then
                        If DEVINFO(m_DevType).PropType = PropTypes.RCA Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.RCAProps) '81
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Table + Strobe files
                    If Not GetPre Then
                        If DEVINFO(m_DevType).PropType = PropTypes.UPI Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.UPIProps) '89
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre


                    'Get the Audio files
                    'Do not get these if we have cards in the system unless the box is a specific model
                    If Not GetPre Then
                        If Not HasSerCards And Not Use848Values Then
                            If DEVINFO(m_DevType).UseSchedInfo Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.SchedInfo) '21
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            Else
                                ' One required audio file per factory channel, numbered from 1; 0
                                ' channels fetches none.
                                NumAudios = FactoryVals.Channels
                                If NumAudios > 0 Then
                                    For AudioIndex As Integer = 1 To NumAudios
                                        'Zero is not defined for audio channels
                                        If Not GetPre Then
                                            WorkFile = DataFiles.GetFileName(VoipFiles.Channel)
                                            WorkFile = String.Format(WorkFile, AudioIndex)
                                            WorkPath = LocalDir & WorkFile
                                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                                        End If 'GetPre
                                    Next 'AudioIndex
                                End If 'NumAudios > 0
                            End If
                        End If
                    End If 'GetPre

                    'Get the Input Files regardless of whether we are using cards - This object
                    'would be meaningless to the scanning process if there were no inputs.
                    If Not GetPre Then
                        If DEVINFO(m_DevType).ComboInputConfig.HasFeature(FeatSet, m_VersObj) Then
                            'Hybrid hardware model using a combined input type
                            If FactoryVals.Inputs > 0 And FactoryVals.InputChannels > 0 Then
                                ' Combined-input devices use one file, fetched only when both the
                                ' input and input-channel counts are positive.
                                WorkFile = DataFiles.GetFileName(VoipFiles.ComboInputs) '82
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                        ElseIf FactoryVals.Inputs > 0 AndAlso DEVINFO(m_DevType).InputState <> InputStates.InputsHide Then
                            'We have inputs and the device recognizes them as present

                            InputStyle = DEVINFO(m_DevType).InputStyle
                            Select Case InputStyle

                                Case InputStyles.Standard
                                    'Physical inputs are not made up of two inputs
                                    NumAudios = FactoryVals.Inputs

                                    'Check if we are using a legacy MultiAudio system
                                    If FactoryVals.InputChannels > 1 AndAlso DEVINFO(m_DevType).AltInputConfig.HasFeature(FeatSet, m_VersObj) Then
                                        'The number of audio channels is now the inputs * channel count per input
                                        NumAudios = FactoryVals.Inputs * FactoryVals.InputChannels
                                    End If

                                    ' Example: 4 inputs with 2 channels each, plus the alternate
                                    ' config, give input files 1 to 8; without it only 1 to 4.
                                    ' Missing input files are allowed.
                                    For AudioIndex As Integer = 1 To NumAudios
                                        If Not GetPre Then
                                            WorkFile = DataFiles.GetFileName(VoipFiles.Input)
                                            WorkFile = String.Format(WorkFile, AudioIndex)
                                            WorkPath = LocalDir & WorkFile
                                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                                If Not MissingFile Then GetPre = True
                                            End If
                                        End If 'GetPre
                                    Next 'AudioIndex

                                Case Else
                                    If DeviceInfo.IsHybridInput(InputStyle) Then
                                        'All Hybrid devices with inputs will have an input configuration file
                                        WorkFile = DataFiles.GetFileName(VoipFiles.HybridInputs) '50
                                        WorkPath = LocalDir & WorkFile
                                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                                    End If

                            End Select

                        End If 'Has Inputs And Possible Active Inputs
                    End If 'GetPre

                    'Get the Relay Files regardless of whether we are using cards - This object
                    'would be meaningless to the scanning process if there were no relays.
                    If Not GetPre Then

                        'Check for relays
                        If FactoryVals.Relays > 0 Then
                            RelayStyle = DEVINFO(m_DevType).RelayStyle
                            Select Case RelayStyle

                                ' The normal relay style has one required file per relay, numbered
                                ' from 1.
                                Case RelayStyles.Standard
                                    'Dealing with a standard voip box
                                    For RelayIndex As Integer = 1 To FactoryVals.Relays
                                        If Not GetPre Then
                                            WorkFile = DataFiles.GetFileName(VoipFiles.Relay)
                                            WorkFile = String.Format(WorkFile, RelayIndex)
                                            WorkPath = LocalDir & WorkFile
                                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                                        End If 'GetPre
                                    Next 'RelayIndex

                                Case Else
                                    If DeviceInfo.IsHybridRelay(RelayStyle) Then
                                        'All Hybrid devices with relays will have a relay configuration file
                                        WorkFile = DataFiles.GetFileName(VoipFiles.HybridRelays) '51
                                        WorkPath = LocalDir & WorkFile
                                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                                    End If

                            End Select
                        End If 'HasRelays
                    End If 'GetPre

                    'Get the Aux Input File if present
                    If Not GetPre Then
                        If FactoryVals.AuxInputs > 0 Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.AuxInputs) '74
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Virtual Relay file if present - We should only get this if we know the box has at least one
                    If Not GetPre Then
                        If FactoryVals.VirtRelays > 0 Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.VirtRelays) '55
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Flasher Configuration file if applicable
                    If Not GetPre Then
                        If FactoryVals.Flashers > 0 Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Flashers) '53
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If 'Has Flashers
                    End If 'GetPre

                    'Get the LED Configuration File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).LedCtrl.HasFeature(m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.LedCtrl) '54
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If 'Has LED Config File
                    End If 'GetPre

                    'Initialize the contact closure cache if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasGroupCache Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Groups) '6
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Initialize the page group cache
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasGroupCache Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.GroupNames) '18
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the scope definitions and VoIP cache file if applicable
                    If Not GetPre Then
                        If DEVINFO(m_DevType).ScopeDefs.HasFeature(m_VersObj) Then

                            If Not GetPre Then
                                'Initialize the scope definitions
                                WorkFile = DataFiles.GetFileName(VoipFiles.ScopeDefs) '32
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                    If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                                End If
                            End If

                            If Not GetPre Then
                                'Initialize the VoIP console cache if needed
                                If DEVINFO(m_DevType).HasGroupCache Then
                                    WorkFile = DataFiles.GetFileName(VoipFiles.GroupScope) '33
                                    WorkPath = LocalDir & WorkFile
                                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                        If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                                    End If
                                End If 'Has Cache
                            End If

                        End If 'Supports Calling Scopes
                    End If 'GetPre

                    'Initialize the IP Endpoint Definitions from the dynamic cache file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasUsedCache Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.UsedCodes) '100
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If

                    End If 'GetPre

                    'Get the Online Phone Book contents if it exists on this model
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasStaticCache Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Cache) '7
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Direct Cid Ringing File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasCIDRinging Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.CIDRinging) '10
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Code Translation Mapping File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).CodeTranslation.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.CodeTrans) '11
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the General Purpose Control File if present
                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.Comments) '12
                        WorkPath = LocalDir & WorkFile
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                        End If
                    End If 'GetPre

                    'Get the Speed Dial Control Files if present
                    If Not GetPre Then
                        If Use848Values Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Dev848) '13
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    If Not GetPre Then
                        If Use848Values Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Sys848) '14
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True

                        End If
                    End If 'GetPre

                    'Get the Control Group File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasControlGroups Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Group848) '15
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the SIP Endpoint Files if present, only get the number of chanels for this box
                    If Not GetPre Then
                        ' The SIP channel count comes from DEVINFO using the factory channel
                        ' count, features and version. Each channel file is required.
                        NumSIPAudios = DEVINFO.GetNumSIPChannels(m_DevType, FeatSet, m_VersObj, FactoryVals.Channels)
                        If NumSIPAudios > 0 Then
                            'Initialize the individual SIP channels to match the available channels
                            For AudioIndex As Integer = 1 To NumSIPAudios
                                'Zero is not defined for audio channels
                                If Not GetPre Then
                                    WorkFile = DataFiles.GetFileName(VoipFiles.SIP)
                                    WorkFile = String.Format(WorkFile, AudioIndex)
                                    WorkPath = LocalDir & WorkFile
                                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                                End If 'GetPre
                            Next 'AudioIndex
                        End If 'SIP Audio Channels
                    End If 'GetPre

                    'Get the SIP Trunk File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SIPModeTrunk.HasFeature(FeatSet, m_VersObj) Then 'One Endpoint - Trunk
                            WorkFile = DataFiles.GetFileName(VoipFiles.SIPTrunk) '27
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If 'HasSIPModeTrunk
                    End If 'GetPre

                    'Get the Engineer level debug access file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).UseEngineerDebug(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.EngineerDebug) '71
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Group Relay Definition file if applicable
                    If Not GetPre Then

                        'Initialize the GroupAutoDTMF definitions
                        If DEVINFO(m_DevType).HasGroupAutoDTMF(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.GroupDTMF) '17
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True
                            End If
                        End If

                    End If 'Group Relay Name

                    'Get the Group SIP Definition file if applicable
                    If Not GetPre Then

                        'Initialize the GroupAutoSIP definitions
                        If DEVINFO(m_DevType).HasGroupAutoSIP(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SIPGroupDTMF) '98
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True
                            End If
                        End If

                    End If 'Group SIP Def

                    'Get the Code List if present
                    'This list contains both the digitrax codes and the audio table
                    If Not GetPre Then
                        If DEVINFO(m_DevType).CodeList.HasFeature(FeatSet, m_VersObj) Then  'AudioTable File
                            WorkFile = DataFiles.GetFileName(VoipFiles.CodeList) '20
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'We should only get the alternate time file if we are using it
                    If Not GetPre Then
                        If DEVINFO(m_DevType).TimeLevel = TimeLevels.NamedZones Then 'AlternateTime File
                            WorkFile = DataFiles.GetFileName(VoipFiles.TimeZones) '22
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Group Member file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).GroupMemList.HasFeature(m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.GroupMems) '23
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If  'Group Member File

                    'Get the Box List if the feature is present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).BoxList.HasFeature(m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.BoxList) '24
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If
                    End If 'GetPre

                    'Get the Extension definition files if using Nortel Type setup
                    'The Labels file will be ignored if it is not present - others are required
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasNortel Then
                            If Not GetPre Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.Nortel) '25
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                            If Not GetPre Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.NortelMaps) '26
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                    If Not MissingFile Then GetPre = True
                                End If
                            End If
                        End If 'has nortel
                    End If 'GetPre

                    'Get the Sip Address List file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SIPAddressList.HasFeature(m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SIPList) '28
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                        End If 'HasNextGen
                    End If 'GetPre

                    'Get the Lockdown List file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).LockdownList.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.LockdownList) '102
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If  'Lockdown List

                    'Get the Extend Super Group List file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).ExtSuperList.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.ExtSuperList) '109
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If  'Extend Super

                    'Get the Router File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).RouterVals Then
                            'Get the Dialing Rules
                            If Not GetPre Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.RouterInputs) '34
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If

                            'Get the Routing Types
                            If Not GetPre Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.RouterOutputs) '35
                                WorkPath = LocalDir & WorkFile
                                If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = True
                            End If
                        End If
                    End If 'GetPre

                    'Get the Serial Props files if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasSerialProps Then
                            If FactoryVals.SerialPorts > 0 Then
                                For PortIndex As Integer = 1 To FactoryVals.SerialPorts
                                    If Not GetPre Then
                                        WorkFile = DataFiles.GetFileName(VoipFiles.SerialProps)
                                        WorkFile = String.Format(WorkFile, PortIndex)
                                        WorkPath = LocalDir & WorkFile
                                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                            If Not MissingFile Then
                                                'Did not hit a missing file but we still have a fault
                                                GetPre = True
                                            End If
                                        End If 'Get Result
                                    End If 'GetPre
                                Next 'PortIndex
                            End If 'SerialPorts > 0
                        End If 'HasSerialProps
                    End If 'GetPre

                    'Get the MultiProps File
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasStrobeProps Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Strobe) '59
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                'This file should be present on all multiprops boxes
                                GetPre = True
                            End If 'Result
                        End If 'Multiprops
                    End If 'GetPre

                    'Get the Polycom file if applicable
                    If Not GetPre Then
                        If DEVINFO(m_DevType).Polycom.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Polycom) '60
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Cistera File if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasCistera(m_VersObj, FactoryVals.Channels) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Cistera) '68
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Clock File for Tool Managed Cards if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).ClockInfo Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Clock) '61
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Sign file if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).Sign_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Sign) '79
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Sign CD file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SignCD_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.Countdown) '86
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the SNMP file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SNMP_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SNMP) '83
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Threat Level file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).GetThreatLevelCount(FeatSet) > 0 Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.ThreatLevels) '84
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the mqtt file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).MQTT_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.MQTT) '87
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the devsuper file if applicable
                    If Not GetPre Then
                        If DEVINFO(m_DevType).DevSuper_Main.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.DevSuper) '92
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the device HTML file if applicable
                    If Not GetPre Then
                        If DEVINFO(m_DevType).AllowWebInterface(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.WebInterface) '90
                            WorkPath = LocalDir & WorkFile
                            'Get this file, but do not stop the process if it is missing from the box
                            If PerformGetFile(WorkPath, WorkFile, MissingFile) = False Then
                                ' A failed web file get also deletes any partial local copy;
                                ' failing to delete it counts as failure.
                                If MissingFile = False Then GetPre = True
                                If FileControl.RemoveFile(WorkPath) = False Then GetPre = True    'Remove the file if one was transfered over
                            End If
                        End If
                    End If 'GetPre

                    'Get the Relay Scheduling files if present
                    If Not GetPre Then
                        If DEVINFO(m_DevType).RelaySchedule.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.RelaySchedule) '101
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the Voice Paging Hub cache file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).AllowVPH(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.VPH) '106
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                    'Get the SIP intercom forwarding cache file
                    If Not GetPre Then
                        If DEVINFO(m_DevType).SIPIntercomFwd.HasFeature(FeatSet, m_VersObj) Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SIPIntercom) '107
                            WorkPath = LocalDir & WorkFile
                            If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                                If Not MissingFile Then GetPre = True  'Tried to get the file - Check if we failed because the file does not exist
                            End If
                        End If
                    End If 'GetPre

                End If  'If not UseDefaults

                'Get the live firmware files if applicable
                If Not GetPre Then
                    ' Live runtime files are fetched even with UseDefaults set.
                    If GetLiveRuntimeFiles(LocalDir, FactoryVals, FeatSet) = False Then GetPre = True
                End If

            End If 'Verified in requested state

            'At this point, we are committed - all files that we need will either exist at this point or won't exist regardless
            'Set the return code for positive confirmation if we get here.
            m_Result.Success = Not GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Downloads runtime and status files from the storage, temp, variable, m_InformaCastDir and
    ''' etc directories. GetPre here means success, so True keeps going. Most files are optional and
    ''' only their local copy is removed on failure. The required ones are the failover and verify
    ''' module files (unless missing), the video trigger, the devcert file or its blank replacement,
    ''' and the table strobe map. FactoryVals must not be Nothing, because the inetd step reads its
    ''' PlatformTag.
    ''' </summary>
    Private Function GetLiveRuntimeFiles(ByVal LocalDir As String, ByVal FactoryVals As dbFactory, ByVal FeatSet As FeatureSet) As Boolean

        Try
            Dim WorkFile As String
            Dim WorkPath As String
            Dim GetPre As Boolean = True
            Dim MissingFile As Boolean

            'Download all relevant files from the storage directory
            If GetPre Then
                'Switch to this directory to download all relevant files
                If Not ChangeActiveDirectory(m_StorageDir) Then GetPre = False
            End If 'GetPre

            'Get the Engineer Info File - if exists
            If GetPre Then
                ' The storage-dir files come first, right after the change to m_StorageDir. Every
                ' later step changes to its own directory first, because the step before it may
                ' have left the session elsewhere.
                If DEVINFO(m_DevType).HasEngrInfo Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.EngrInfo) '69
                    WorkPath = LocalDir & WorkFile
                    ' The engineer info result is ignored; neither a missing file nor a failed get
                    ' stops the scan.
                    PerformGetFile(WorkPath, WorkFile, MissingFile)
                End If 'Has Engineer Info File
            End If 'GetPre

            'Get the Failover module file if applicable
            If GetPre Then
                If DEVINFO(m_DevType).HasFailover Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Failover) '31
                    WorkPath = LocalDir & WorkFile
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                        If Not MissingFile Then GetPre = False  'Tried to get the file - Check if we failed because the file does not exist
                    End If 'Get Result
                End If 'Failover Module
            End If 'GetPre

            'Get the Verify Module file if present
            If GetPre Then
                If DEVINFO(m_DevType).HasVMInfo Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VMInfo) '97
                    WorkPath = LocalDir & WorkFile
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                        If Not MissingFile Then GetPre = False  'Tried to get the file - Check if we failed because the file does not exist
                    End If 'GetResult
                End If 'HasVerify   'Enhanced Verify Module
            End If 'GetPre

            'Get the Video trigger file if present
            If GetPre Then
                If DEVINFO(m_DevType).HasVideo Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VideoDef) '56
                    WorkPath = LocalDir & WorkFile
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then GetPre = False
                End If
            End If 'GetPre

            'Get the DevCert file if applicable
            If GetPre Then
                If DEVINFO(m_DevType).DevCert_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.DevCert) '94
                    ' Any failed download, whether the file is missing or not, is replaced by a
                    ' blank local file. Only failing to create that blank file fails the scan.
                    WorkPath = LocalDir & WorkFile
                    'If the file could not be downloaded, create a blank file in its place
                    If Not PerformGetFile(WorkPath, WorkFile, MissingFile) AndAlso Not CreateBlankTextFile(WorkPath) Then
                        GetPre = False              'Fail and exit
                    End If
                End If
            End If 'GetPre

            'Get the Clear text Command file if in the transfer list
            If GetPre Then
                WorkFile = DataFiles.GetFileName(VoipFiles.EncryptInfo) '99
                WorkPath = LocalDir & WorkFile
                ' Devices without encrypted comms must not keep a local command file, so it is
                ' deleted. For the rest it is fetched from temp and is optional.
                If Not DEVINFO(m_DevType).EncryptComms.HasFeature(FeatSet, m_VersObj) Then
                    'Do not get this file for normal devices
                    FileControl.RemoveFile(WorkPath)
                Else
                    If Not ChangeActiveDirectory(m_TempDir) Then
                        FileControl.RemoveFile(WorkPath)
                    Else
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            FileControl.RemoveFile(WorkPath)
                        End If
                    End If
                End If  'Encrypted Communications
            End If  'getPre

            'Switch to the tmp directory to get other runtime files
            If GetPre Then

                'We need to get these files if present
                If DEVINFO(m_DevType).HasSerialCards Then 'Serial Adapter Cards
                    WorkFile = DataFiles.GetFileName(VoipFiles.SPIActive) '46
                    WorkPath = LocalDir & WorkFile

                    If Not ChangeActiveDirectory(m_TempDir) Then
                        FileControl.RemoveFile(WorkPath)
                    Else
                        'Get the file
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            FileControl.RemoveFile(WorkPath)
                        End If
                    End If
                End If  'HasSac

            End If  'GetPre

            'Get the Version Info Module File if present
            If GetPre Then
                If DEVINFO(m_DevType).VersionInfo.HasFeature(m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VersionInfo) '67
                    WorkPath = LocalDir & WorkFile
                    If Not ChangeActiveDirectory(m_TempDir) Then
                        FileControl.RemoveFile(WorkPath)
                    Else
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            FileControl.RemoveFile(WorkPath)
                        End If
                    End If
                End If
            End If  'GetPre

            'Get the Propagitor + Primex tables if present
            If GetPre Then
                If DEVINFO(m_DevType).PropType = PropTypes.UPI Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.HWSettings) '88
                    WorkPath = LocalDir & WorkFile
                    'Make sure that this file does not exist in the local directory and if it does, delete it.
                    FileControl.RemoveFile(WorkPath)
                    ' Unlike the other temp-dir files, this map is required: a failed directory
                    ' change or download fails the scan.
                    If Not ChangeActiveDirectory(m_TempDir) Then
                        GetPre = False
                    Else
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            GetPre = False
                        End If
                    End If
                End If
            End If  'GetPre

            'Get all DHCP Related Run time files if available
            '-------------------------------------------------------------
            'DHCP run time files have to be grabbed right away because they are voltatile
            If GetPre Then
                ' This may leave the session in the temp directory; the steps after it change
                ' directory before use.
                GetDHCPRuntimeFiles(LocalDir)
                'Do not set getpre based upon this function
            End If  'GetPre

            'Get the Informacast Runtime files for this particular device if installed
            If GetPre Then

                WorkFile = DataFiles.GetFileName(VoipFiles.ICServerCfg) '76
                WorkPath = LocalDir & WorkFile

                'Make sure the file does not exist yet in the local directory
                FileControl.RemoveFile(WorkPath)

                ' The local copy was deleted above, so a skipped or failed fetch leaves none
                ' behind.
                If DEVINFO(m_DevType).IC_Main.HasFeature(FeatSet, m_VersObj) AndAlso
                    DEVINFO(m_DevType).IC_Manual.HasFeature(FeatSet, m_VersObj) AndAlso
                    Not String.IsNullOrWhiteSpace(m_InformaCastDir) Then
                    If ChangeActiveDirectory(m_InformaCastDir, True) Then
                        'Get the Informacast Runtime file
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            'We failed here, lets delete the file from our local directory if it exists and move on
                            FileControl.RemoveFile(WorkPath)
                        End If
                    End If
                End If

            End If 'GetPre

            'If this is a variable timer based box, get the system time file now and save it
            If GetPre Then
                ' This is decided by whether the feature is possible for the device type, not by
                ' the device's version.
                If DEVINFO(m_DevType).TimePosixByRev.FeaturePossible Then 'Save Posix System Time by Rev:2
                    WorkFile = DataFiles.GetFileName(VoipFiles.VipRunStp) '62
                    WorkPath = LocalDir & WorkFile
                    If Not ChangeActiveDirectory(m_VariableDir) Then
                        FileControl.RemoveFile(WorkPath)
                    Else
                        'Get the system time file - has to be in the VARIABLE directory
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then

                            'Delete the file if we fail to get it
                            FileControl.RemoveFile(WorkPath)

                        End If

                    End If
                End If
            End If  'GetPre

            'Get the inetd configuration file if a communication check is allowed
            If GetPre Then
                WorkFile = DataFiles.GetFileName(VoipFiles.Inetd) '103
                ' When no comm check is allowed the local file is removed, and TryCreateDummyInetD
                ' below may then write a generated one.
                WorkPath = LocalDir & WorkFile

                'Check if we do a comm check at all
                If Not DEVINFO.AllowCommCheck(m_DevType, FactoryVals.PlatformTag) Then
                    'Make sure file is not present
                    FileControl.RemoveFile(WorkPath)
                Else

                    If Not ChangeActiveDirectory(m_EtcDir) Then
                        FileControl.RemoveFile(WorkPath)
                    Else
                        'Expect this file to be there
                        If Not PerformGetFile(WorkPath, WorkFile, MissingFile) Then
                            FileControl.RemoveFile(WorkPath)
                        End If
                    End If
                End If

                'Set if for update by creating a dummy inetd.cfg file on the fly if not there
                TryCreateDummyInetD(WorkPath, FactoryVals.PlatformTag)

            End If  'GetPre

            'If this is an advanced secure device, get the status file if present in /proc/cpuinfo
            If GetPre Then
                ' The cpuinfo result is ignored.
                GetCpuInfoFile(LocalDir)
            End If 'GetPre

            Return GetPre

        Catch ex As Exception
            WriteException(ex)
            ' Return Nothing converts to False for a Boolean.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs a managed-file script on the device, optionally after uploading mfParams.LocalFile to
    ''' the temp directory under a generated name. It then downloads the refreshed contents file.
    ''' Success reflects only the script run; GotNewTOC reports the contents download separately.
    ''' </summary>
    Public Function PerformMangedFileCommand(ByVal LocalDir As String, ByVal UpdateSecs As Integer, ByRef mfParams As ManagedFileParams, ByRef GotNewTOC As Boolean) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Dim ScriptOk As Boolean = False

        Try
            Dim GetPre As Boolean
            Dim LogStr As String
            Dim MissingFile As Boolean
            Dim FileName As String
            Dim FilePath As String
            Dim TocFile As VoipFiles
            Dim FileExt As String

            GetPre = False
            GotNewTOC = False
            mfParams.ResultCode = ManagedFileCodes.NONE
            Dim IsUpload = (mfParams.CmdType = ManagedFileCmds.UPLOAD)

            If Not GetPre Then
                ' Any invalid parameter sets ResultCode to UPLOAD_FAILED below, for download
                ' commands as well.
                If mfParams.ManagedFileType = ManagedFileTypes.None Or
                    mfParams.CmdType = ManagedFileCmds.Undefined Then
                    GetPre = True
                ElseIf String.IsNullOrWhiteSpace(mfParams.Script) Or
                    String.IsNullOrWhiteSpace(mfParams.DestFile) Then
                    GetPre = True
                ElseIf Not DEVINFO(m_DevType).ShellEnabled Then
                    'Binary Support Required to run the script
                    GetPre = True
                End If
            End If

            If Not GetPre Then
                If String.IsNullOrWhiteSpace(LocalDir) Then
                    GetPre = True
                ElseIf IsUpload Then
                    'Param checks for upload operation
                    If String.IsNullOrWhiteSpace(mfParams.LocalFile) Then
                        GetPre = True
                    ElseIf String.IsNullOrWhiteSpace(m_TempDir) Then
                        GetPre = True
                    Else

                        'Get the file name and extension
                        FileName = System.IO.Path.GetFileName(mfParams.LocalFile)
                        If String.IsNullOrWhiteSpace(FileName) Then
                            GetPre = True
                        Else
                            'Get the File extension to use in the upload file path
                            FileExt = System.IO.Path.GetExtension(FileName)
                            ' A name with no extension gives an empty extension, so the remote
                            ' name ends after the digits.
                            If String.IsNullOrWhiteSpace(FileExt) Then FileExt = String.Empty

                            'Upload to the tmp folder under a generated temporary name
                            mfParams.UploadPath = m_TempDir
                            ' The remote name is tmp, then the local time as 14 digits in
                            ' MMddyyyyHHmmss order, then the local file's extension.
                            mfParams.UploadFile = String.Format("tmp{0:MMddyyyyHHmmss}{1}", Now, FileExt)
                        End If
                    End If
                End If
            End If

            'Stop here if the parameters are not valid
            If GetPre Then
                mfParams.ResultCode = ManagedFileCodes.UPLOAD_FAILED
                ' Exit Try still runs the Finally, which closes the session, clears the command
                ' flag and leaves Success False.
                Exit Try
            Else
                'Initialize the log file
                InitBaseLogFile(LocalDir & MANAGED_MODIFY_LOG)
                LogStr = "File Modification Log for " & m_MacNum & " at IP Address " & m_IPAddr
                WriteToLog(LogStr)
            End If

            'Connect to the device
            If Not GetPre Then
                If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True
            End If

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True
            End If

            'Upload the source file if a file have been specified
            If IsUpload Then

                'Switch to the upload directory
                If Not GetPre Then
                    If Not ChangeActiveDirectory(mfParams.UploadPath) Then GetPre = True
                End If

                'Upload the files
                'Larger files take much longer to upload
                If Not GetPre Then
                    ' The 60000 ms binary timeout covers the upload only. It is set back to
                    ' CommandTimeout even when the upload fails.
                    SetTimeout(BINARY_UPLOAD_TIMEOUT)
                    If Not PerformPutFile(mfParams.LocalFile, mfParams.UploadFile) Then
                        GetPre = True
                    End If
                    SetTimeout(CommandTimeout)    'Reset the timer so the next command doesn't take forever
                End If

            End If  'Is Upload Operation

            'Run the Upload Script
            If Not GetPre Then

                LogStr = "Preparing to run file modification script"
                WriteToLog(LogStr)

                Dim Wshell As CommandShell
                Dim Wresult As ShellResult
                Dim Wsettings As New ShellSettings(m_ShellOps)
                InitFromComm(Wsettings, m_CommSettings)
                Wsettings.IPAddr = m_IPAddr
                Wsettings.Token = m_Token
                Wsettings.SecurityParams.UseSecure = m_SecureParams.UseSecure
                Wsettings.LocalIP = m_LocalIP
                Wsettings.SecureTimeout = m_SSHConnectTimeout

                ' UpdateSecs sets the shell's update timeout; the SSH connect timeout is set
                ' separately above.
                Wsettings.SetUpdateTimeoutFromSecs(UpdateSecs)

                Wsettings.PasswdList = New List(Of String)
                Wsettings.PasswdList.Add(m_Result.PasswdUsed)

                Wshell = New CommandShell
                Wshell.SetLogFile(LogFileName, True)
                Wresult = Wshell.RunManagedFileScript(Wsettings, mfParams)
                If Wresult.Success Then
                    ScriptOk = True
                    LogStr = "File modification script was successful."
                Else
                    GetPre = True
                    Dim ResultName As String = String.Empty
                    If mfParams.ResultCode = ManagedFileCodes.NONE Then
                        LogStr = "File modification script was not successful."
                    Else
                        ' The numeric code is always logged; the name is added only for values
                        ' defined in ManagedFileCodes.
                        If [Enum].IsDefined(GetType(ManagedFileCodes), mfParams.ResultCode) Then
                            ResultName = [Enum].GetName(GetType(ManagedFileCodes), mfParams.ResultCode)
                            ResultName = " : (" & ResultName & ")"
                        End If
                        LogStr = String.Format("File modification script was not successful.  Result Code={0}{1}", CInt(mfParams.ResultCode), ResultName)
                    End If

                End If
                WriteToLog(LogStr)
                Wshell.Dispose()
            End If

            'Get the new contents/TOC file if the script ran ok
            If ScriptOk And Not GetPre Then

                ' A TocFile of 0 means this type has no contents file.
                TocFile = DataFiles.GetManagedFilesTOC(CType(mfParams.ManagedFileType, ManagedFileTypes))
                If TocFile = 0 Then
                    GetPre = True
                Else

                    'Get the Contents File
                    FileName = DataFiles.GetFileName(TocFile)

                    If String.IsNullOrWhiteSpace(FileName) Then
                        GetPre = True
                    Else

                        FilePath = LocalDir & FileName

                        LogStr = "Preparing to download the latest contents file - " & FileName
                        WriteToLog(LogStr)

                        'Change working directory to the storage directory
                        If Not GetPre Then
                            If Not ChangeActiveDirectory(m_StorageDir) Then GetPre = True
                        End If

                        'Perform the Get File function
                        If Not GetPre Then
                            'Get the file
                            If PerformGetFile(FilePath, FileName, MissingFile) Then
                                'Files gotten successfully
                                GotNewTOC = True
                            Else
                                ' A missing remote contents file becomes a blank local file and
                                ' still counts as new.
                                If MissingFile AndAlso CreateBlankTextFile(FilePath) Then
                                    'Contents file was not present on the device.  We can and will create a blank file.
                                    GotNewTOC = True
                                End If
                            End If
                        End If

                        If Not GotNewTOC Then
                            LogStr = "Contents file could not be downloaded"
                            WriteToLog(LogStr)
                            FileControl.RemoveFile(FilePath)
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
            ' Set in the Finally, so Success still reflects a script that ran before an exception
            ' in the contents download.
            m_Result.Success = ScriptOk
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Uploads one binary file to the temp directory with retries off. Logging and the MAC check
    ''' happen only when both m_MacNum and DataDir are non-empty. Otherwise no log is written and
    ''' the device's identity is not checked.
    ''' </summary>
    Public Function WriteBinaryFileToBox(ByVal LocalPath As String, ByVal RemoteFile As String, ByVal DataDir As String) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean = True
            Dim LogStr As String
            Dim ShowLog As Boolean
            Dim NewDir As String                         'Connect to this directory
            Dim LocalDir As String                       'Source contained in this local directory

            'Initialize the log file
            If Len(m_MacNum) > 0 And Len(DataDir) > 0 Then
                'We have enough information to log this
                ShowLog = True
            Else
                ShowLog = False
            End If

            If ShowLog Then
                InitBaseLogFile(DataDir & UPLOAD_LOG)
                LogStr = "Binary File Upload Log for " & m_MacNum & " at IP Address " & m_IPAddr
                WriteToLog(LogStr)
                ' With a log the session starts in storage, otherwise in temp. The upload itself
                ' always goes to temp after the change below.
                NewDir = m_StorageDir                 'If we are writing a log file, we are writing to our data log file in the storage dir
            Else
                InitBaseLogFile("")       'Do Not Produce A Log File
                NewDir = m_TempDir
            End If

            If System.IO.File.Exists(LocalPath) Then
                LocalDir = System.IO.Path.GetDirectoryName(LocalPath)
            Else
                ' A local file that does not exist gives an empty LocalDir for the connection.
                LocalDir = ""
            End If

            'Connect to the device
            If GetPre Then
                If Not OpenConnection(LocalDir, NewDir) Then GetPre = False
            End If

            'Do a file integrity check if this is a box update's log file
            If GetPre Then
                'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
                If ShowLog Then
                    If Not GetAndCheckFactoryMac(DataDir) Then GetPre = False
                End If 'ShowLog
            End If

            If GetPre Then
                If Not ChangeActiveDirectory(m_TempDir) Then GetPre = False
            End If

            'Upload the files
            'Larger files like firmware updates take much longer to upload
            'binary files can be up to ten Megs in size.
            If GetPre Then
                SetTimeout(BINARY_UPLOAD_TIMEOUT)
                ' False turns off the EdtNet client's retry for this upload.
                If PerformPutFile(LocalPath, RemoteFile, False) Then
                    m_Result.Success = True
                Else
                    GetPre = False
                End If
                SetTimeout(CommandTimeout)    'Reset the timer so the next command doesn't take forever
            End If

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Uploads the configuration files in LocalDir. Counts of channels, inputs, relays, ports and
    ''' flashers come from BoxRec, not from the device, and decide which numbered files are sent.
    ''' The recovery, web and dry contact files are sent only when present locally; the others are
    ''' sent without a local existence check. WroteNetwork tells the caller whether the network
    ''' storage file reached storage.
    ''' </summary>
    Public Function WriteDataFilesToBox(ByVal LocalDir As String, ByVal BoxRec As dbBox, ByVal FeatSet As FeatureSet, ByVal UpdateSecs As Integer,
                                ByVal FileStoreSet As HashSet(Of FileStoreTypes), ByRef WroteNetwork As Boolean) As FTPResult

        Dim CmdWriteNet As VoipShell.CommandShell = Nothing
        Dim ShellSetWriteNet As VoipShell.ShellSettings = Nothing
        WroteNetwork = False

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String

            Dim WorkFile As String = ""
            Dim WorkPath As String = ""
            Dim NumSIPSockets As Integer
            Dim AudioIndex As Integer
            Dim BoxChannels As Integer
            Dim BoxInputChannels As Integer
            Dim BoxInputs As Integer
            Dim BoxRelays As Integer
            Dim BoxFlashers As Integer
            Dim BoxAuxInputs As Integer
            Dim BoxSerPorts As Integer
            Dim BoxVRelays As Integer
            Dim NumInputs As Integer
            Dim UseMultipleWriteFiles As Boolean = False
            Dim NewDir As String = m_StorageDir
            Dim InputStyle As InputStyles
            Dim RelayStyle As RelayStyles
            Dim Use848Values As Boolean
            Dim HasSerCards As Boolean
            Dim IsOrigSacFile As Boolean

            'Get Simple Models
            Use848Values = DEVINFO(m_DevType).Use848Values
            HasSerCards = DEVINFO(m_DevType).HasSerialCards

            'Get all Channel Counters
            BoxChannels = BoxRec.Channels            'For File Allocation and managing Numbering
            BoxInputChannels = BoxRec.InputChannels  'For File Allocation and managing Numbering
            BoxInputs = BoxRec.Inputs                'For File Allocation and managing Numbering
            BoxRelays = BoxRec.Relays                'For File Allocation and managing Numbering
            BoxFlashers = BoxRec.Flashers            'For File Allocation and managing Numbering
            BoxAuxInputs = BoxRec.AuxInputs
            BoxSerPorts = BoxRec.SerialPorts         'For File Allocation and managing Numbering
            BoxVRelays = BoxRec.VirtRelays

            'Upload to the temp location in all cases
            NewDir = m_TempDir

            'If the temporary directory differs from the storage directory, upload to a separate
            'folder and copy the files to the storage directory with a shell command afterwards.
            If NewDir <> m_StorageDir AndAlso Not String.IsNullOrWhiteSpace(m_TempDir) _
                AndAlso Not String.IsNullOrWhiteSpace(m_StorageDir) AndAlso DEVINFO(m_DevType).ShellEnabled Then

                ' Staging applies when the temp and storage directories differ and the device has
                ' a shell. Files then go to the temp directory plus /tool_upload, for example
                ' /tmp/tool_upload, and a script copies them to storage at the end. Without
                ' staging, files are uploaded straight to m_TempDir.
                UseMultipleWriteFiles = True
                NewDir = m_TempDir & "/tool_upload"
            End If

            'Initialize the log file
            InitBaseLogFile(LocalDir & PUT_LOG)
            LogStr = "Update Log for " & m_MacNum & " at IP Address " & m_IPAddr
            WriteToLog(LogStr)

            'Connect to the device
            If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True 'Note that at this point we will always check the factory mac, no exceptions.
            End If 'GetPre

            If Not GetPre And UseMultipleWriteFiles Then
                'Initialize one object used to copy the uploaded files during the data export process
                ShellSetWriteNet = New ShellSettings(m_ShellOps)
                InitFromComm(ShellSetWriteNet, m_CommSettings)
                ' KeepOpen lets the same shell object run both the directory setup and the final
                ' copy. It is disposed in the Finally.
                ShellSetWriteNet.KeepOpen = True
                ShellSetWriteNet.IPAddr = m_IPAddr
                ShellSetWriteNet.Token = m_Token
                ShellSetWriteNet.SecurityParams.UseSecure = m_SecureParams.UseSecure
                ShellSetWriteNet.LocalIP = m_LocalIP
                ShellSetWriteNet.SecureTimeout = m_SSHConnectTimeout
                ShellSetWriteNet.SetUpdateTimeoutFromSecs(UpdateSecs)
                ShellSetWriteNet.PasswdList = New List(Of String)
                ShellSetWriteNet.PasswdList.Add(m_Result.PasswdUsed)
            End If

            If Not GetPre Then
                If UseMultipleWriteFiles Then
                    'Create and Initialize the upload directory in the tmp folder
                    LogStr = "Preparing to initialize upload directory"
                    WriteToLog(LogStr)

                    CmdWriteNet = New CommandShell
                    CmdWriteNet.SetLogFile(LogFileName, True)
                    Dim WriteRes As ShellResult = CmdWriteNet.InitTempUploadDir(ShellSetWriteNet, m_TempDir, NewDir)
                    If WriteRes.Success Then
                        LogStr = String.Format("Upload directory '{0}' has been initialized", NewDir)
                        WriteToLog(LogStr)
                    Else
                        GetPre = True
                        LogStr = String.Format("Upload directory '{0}' could not be initialized", NewDir)
                        WriteToLog(LogStr)
                    End If

                End If
            End If

            'Upload to the temp location or upload directory
            If Not GetPre AndAlso Not ChangeActiveDirectory(NewDir, UseMultipleWriteFiles) Then
                ' CheckForDir is passed only for the staging directory, which InitTempUploadDir
                ' has just prepared.
                GetPre = True
            End If

            'Put the Recovery File first if it is present in the working directory
            If Not GetPre Then
                WorkFile = DataFiles.GetFileName(VoipFiles.RecoveryData) '73
                WorkPath = LocalDir & WorkFile

                ' The recovery file is optional and goes first; if there is no local copy it is
                ' skipped.
                If IO.File.Exists(WorkPath) AndAlso Not PerformPutFile(WorkPath, WorkFile) Then
                    GetPre = True
                End If
            End If

            If Not GetPre Then 'Network File

                WorkFile = DataFiles.GetFileName(VoipFiles.ToolData) '2
                WorkPath = LocalDir & WorkFile

                If Not PerformPutFile(WorkPath, WorkFile) Then
                    GetPre = True
                End If

            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).IC_Main.HasFeature(FeatSet, m_VersObj) Then 'Informacast Main Config File
                    WorkFile = DataFiles.GetFileName(VoipFiles.InformaCast) '75
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).SynApps_Main.HasFeature(FeatSet, m_VersObj) Then 'SynApps Main Config File
                    WorkFile = DataFiles.GetFileName(VoipFiles.SynApps) '78
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If HasSerCards Then 'Cards File
                    WorkFile = DataFiles.GetFileName(VoipFiles.SPICards) '45
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If HasSerCards Then 'Cards File
                    WorkFile = DataFiles.GetFileName(VoipFiles.SPIChannels) '47
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If HasSerCards Then 'Cards File
                    WorkFile = DataFiles.GetFileName(VoipFiles.SPIInputs) '48
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).UseHybridPropsRec Then 'Propagator + Props Files
                    WorkFile = DataFiles.GetFileName(VoipFiles.HybridProps) '49
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Internal Propagator
            If Not GetPre Then
                If DEVINFO(m_DevType).PropType = PropTypes.Admin Then 'Propagator Layout File
                    WorkFile = DataFiles.GetFileName(VoipFiles.AdminProps) '52
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'External Propagator + Button Pad
            If Not GetPre Then
                If DEVINFO(m_DevType).PropType = PropTypes.ClockGW Then 'Propagator + Button Pad File
                    WorkFile = DataFiles.GetFileName(VoipFiles.ClockGW) '91
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Table + Strobe (Multi-Props)
            If Not GetPre Then
                If DEVINFO(m_DevType).PropType = PropTypes.RCA Then 'Table + Strobe File
                    WorkFile = DataFiles.GetFileName(VoipFiles.RCAProps) '81
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Table + Strobe (V2.2 Touch Screen)
            If Not GetPre Then
                If DEVINFO(m_DevType).PropType = PropTypes.UPI Then 'Table + Strobe File
                    WorkFile = DataFiles.GetFileName(VoipFiles.UPIProps) '89
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Audio files
            'Do not put these if we have cards in the system unless the box is a specific model
            If Not GetPre Then
                If Not HasSerCards And Not Use848Values Then
                    If DEVINFO(m_DevType).UseSchedInfo Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.SchedInfo) '21
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    Else
                        If BoxChannels > 0 Then
                            ' Example: 3 channels send audio files 1, 2 and 3; 0 channels sends
                            ' none.
                            For AudioIndex = 1 To BoxChannels
                                'Zero is not defined for audio channels
                                If Not GetPre Then
                                    WorkFile = DataFiles.GetFileName(VoipFiles.Channel)
                                    WorkFile = String.Format(WorkFile, AudioIndex)
                                    WorkPath = LocalDir & WorkFile
                                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                                End If 'GetPre
                            Next 'AudioIndex
                        End If 'Channels > 0
                    End If 'UseJSchedule
                End If 'HasSerCards
            End If 'GetPre

            'Put the Input Files regardless of whether we are using cards - This object
            'would be meaningless to the scanning process if there were no inputs.
            If Not GetPre Then
                If DEVINFO(m_DevType).ComboInputConfig.HasFeature(FeatSet, m_VersObj) Then
                    If BoxInputs > 0 And BoxInputChannels > 0 Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.ComboInputs) '82
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If
                ElseIf BoxInputs > 0 AndAlso DEVINFO(m_DevType).InputState <> InputStates.InputsHide Then
                    'We have inputs and are not using cards for joining channels
                    InputStyle = DEVINFO(m_DevType).InputStyle

                    Select Case InputStyle

                        Case InputStyles.Standard
                            'Physical input points are not made up of two inputs

                            NumInputs = BoxInputs 'Set a default number of inputs to transfer

                            'For legacy models with multiple audios per input, the number of inputs to write is the number of
                            'inputs times the number of audio inputs per input
                            If BoxInputChannels > 1 AndAlso DEVINFO(m_DevType).AltInputConfig.HasFeature(FeatSet, m_VersObj) Then
                                ' Example: 4 inputs with 2 channels each send input files 1 to 8;
                                ' without the alternate config only files 1 to 4 are sent.
                                NumInputs = BoxInputs * BoxInputChannels
                            End If

                            For BoxIndex As Integer = 1 To NumInputs
                                If Not GetPre Then
                                    WorkFile = DataFiles.GetFileName(VoipFiles.Input)
                                    WorkFile = String.Format(WorkFile, BoxIndex)
                                    WorkPath = LocalDir & WorkFile
                                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                                End If 'GetPre
                            Next 'BoxIndex

                        Case Else
                            If DeviceInfo.IsHybridInput(InputStyle) Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.HybridInputs) '50
                                WorkPath = LocalDir & WorkFile
                                If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                            End If

                    End Select

                End If 'Is Using Inputs With Single Input Mapping
            End If

            'Put the Relay Files regardless of whether we are using cards - This object
            'would be meaningless to the scanning process if there were no relays.
            If Not GetPre Then

                If BoxRelays > 0 Then
                    'Check for relays

                    RelayStyle = DEVINFO(m_DevType).RelayStyle

                    Select Case RelayStyle

                        Case RelayStyles.Standard
                            'Dealing with a standard voip box
                            For BoxIndex As Integer = 1 To BoxRelays
                                If Not GetPre Then
                                    WorkFile = DataFiles.GetFileName(VoipFiles.Relay)
                                    WorkFile = String.Format(WorkFile, BoxIndex)
                                    WorkPath = LocalDir & WorkFile
                                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                                End If 'GetPre
                            Next 'RelayIndex

                        Case Else
                            If DeviceInfo.IsHybridRelay(RelayStyle) Then
                                WorkFile = DataFiles.GetFileName(VoipFiles.HybridRelays) '51
                                WorkPath = LocalDir & WorkFile
                                If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                            End If

                    End Select
                End If 'HasRelays
            End If 'GetPre

            'Put the Aux Input File if applicable
            If Not GetPre Then
                If BoxAuxInputs > 0 Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.AuxInputs) '74
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Virtual Relay file if present - We should only have to put this if we know the box has
            'at least one
            If Not GetPre Then
                If BoxVRelays > 0 Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VirtRelays) '55
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If BoxFlashers > 0 Then 'Uses Flashers
                    WorkFile = DataFiles.GetFileName(VoipFiles.Flashers) '53
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).LedCtrl.HasFeature(m_VersObj) Then 'Has LED Config File
                    WorkFile = DataFiles.GetFileName(VoipFiles.LedCtrl) '54
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasGroupCache Then 'Has a ContactClosure Cache
                    WorkFile = DataFiles.GetFileName(VoipFiles.Groups) '6
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasGroupCache Then 'Group Cache File
                    WorkFile = DataFiles.GetFileName(VoipFiles.GroupNames) '18
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).ScopeDefs.HasFeature(m_VersObj) Then 'Calling Scopes

                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.ScopeDefs) '32
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If

                    If Not GetPre Then
                        If DEVINFO(m_DevType).HasGroupCache Then 'VoipConsole Cache
                            WorkFile = DataFiles.GetFileName(VoipFiles.GroupScope) '33
                            WorkPath = LocalDir & WorkFile
                            If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                        End If 'HasGroupCache
                    End If

                End If 'Has Calling Scopes
            End If 'GetPre

            'Put the IP Endpoint Defintion Cache file to the configured box
            If Not GetPre Then
                If DEVINFO(m_DevType).HasUsedCache Then 'Has Import Definitions Cache
                    WorkFile = DataFiles.GetFileName(VoipFiles.UsedCodes) '100
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasStaticCache Then 'Online Phone Book File
                    WorkFile = DataFiles.GetFileName(VoipFiles.Cache) '7
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Write the Network Storage file
            If Not GetPre Then
                WorkFile = DataFiles.GetFileName(VoipFiles.Network) '8
                WorkPath = LocalDir & WorkFile
                If Not PerformPutFile(WorkPath, WorkFile) Then
                    GetPre = True
                Else
                    ' Without staging, the network file is in place once it is uploaded. With
                    ' staging, WroteNetwork waits for the copy script.
                    If Not UseMultipleWriteFiles Then
                        'We only set if we have written directly to the storage directory
                        'Otherwise, we only set if the files were successfully copied to the storage directory
                        WroteNetwork = True
                    End If
                End If
            End If 'GetPre

            If Not GetPre Then
                WorkFile = DataFiles.GetFileName(VoipFiles.System) '9
                WorkPath = LocalDir & WorkFile
                If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasCIDRinging Then 'Direct CID Ringing File
                    WorkFile = DataFiles.GetFileName(VoipFiles.CIDRinging) '10
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).CodeTranslation.HasFeature(FeatSet, m_VersObj) Then 'Code Translation Mapping File
                    WorkFile = DataFiles.GetFileName(VoipFiles.CodeTrans) '11
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then 'Control File
                WorkFile = DataFiles.GetFileName(VoipFiles.Comments) '12
                WorkPath = LocalDir & WorkFile
                If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
            End If 'GetPre

            If Not GetPre Then
                If Use848Values Then 'SpeedDial File
                    WorkFile = DataFiles.GetFileName(VoipFiles.Dev848) '13
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If Use848Values Then 'ExtendedCID File
                    WorkFile = DataFiles.GetFileName(VoipFiles.Sys848) '14
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasControlGroups Then 'ControlGroup File
                    WorkFile = DataFiles.GetFileName(VoipFiles.Group848) '15
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                'Put the SIP Endpoint Files, only put the number of chanels for this box
                NumSIPSockets = DEVINFO.GetNumSIPChannels(m_DevType, FeatSet, m_VersObj, BoxChannels)

                If NumSIPSockets > 0 Then
                    'Initialize the individual SIP channels to match the available channels
                    For BoxIndex As Integer = 1 To NumSIPSockets
                        'Zero is not defined for audio channels
                        If Not GetPre Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SIP)
                            WorkFile = String.Format(WorkFile, BoxIndex)
                            WorkPath = LocalDir & WorkFile
                            If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                        End If 'GetPre
                    Next 'BoxIndex
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasGroupAutoDTMF(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.GroupDTMF) '17
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasGroupAutoSIP(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.SIPGroupDTMF) '98
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).BoxList.HasFeature(m_VersObj) Then 'Box List File
                    WorkFile = DataFiles.GetFileName(VoipFiles.BoxList) '24
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'VoIP Audio Table - Digitrax and All MultiAudios
            If Not GetPre Then
                If DEVINFO(m_DevType).CodeList.HasFeature(FeatSet, m_VersObj) Then  'AudioTable File
                    WorkFile = DataFiles.GetFileName(VoipFiles.CodeList) '20
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).GroupMemList.HasFeature(m_VersObj) Then 'Group Member File
                    WorkFile = DataFiles.GetFileName(VoipFiles.GroupMems) '23
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Extension Files if using Nortel Extension Methods
            If Not GetPre Then
                If DEVINFO(m_DevType).HasNortel Then
                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.Nortel) '25
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If

                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.NortelMaps) '26
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If

                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).SIPModeTrunk.HasFeature(FeatSet, m_VersObj) Then 'One Endpoint - Trunk
                    WorkFile = DataFiles.GetFileName(VoipFiles.SIPTrunk) '27
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the SIP Address List file if present
            If Not GetPre Then
                If DEVINFO(m_DevType).SIPAddressList.HasFeature(m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.SIPList) '28
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Lockdown List file if present
            If Not GetPre Then
                If DEVINFO(m_DevType).LockdownList.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.LockdownList) '102
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'EXT-SUP Group List File
            If Not GetPre Then
                If DEVINFO(m_DevType).ExtSuperList.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.ExtSuperList) '109
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre


            If Not GetPre Then
                If DEVINFO(m_DevType).RouterVals Then
                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.RouterInputs) '34
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If

                    If Not GetPre Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.RouterOutputs) '35
                        WorkPath = LocalDir & WorkFile
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasVideo Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VideoCfg) '57
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasSerialProps AndAlso BoxSerPorts > 0 Then
                    For BoxIndex As Integer = 1 To BoxSerPorts
                        If Not GetPre Then
                            WorkFile = DataFiles.GetFileName(VoipFiles.SerialProps) '58
                            WorkFile = String.Format(WorkFile, BoxIndex)
                            WorkPath = LocalDir & WorkFile
                            If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                        End If 'GetPre
                    Next
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).HasStrobeProps Then 'MultiProps File
                    WorkFile = DataFiles.GetFileName(VoipFiles.Strobe) '59
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).Polycom.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Polycom) '60
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Cistera File to the Box if present
            If Not GetPre Then
                If DEVINFO(m_DevType).HasCistera(m_VersObj, BoxChannels) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Cistera) '68
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the ClockInfo File if present
            If Not GetPre Then
                If DEVINFO(m_DevType).ClockInfo Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Clock) '61
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Sign file if present
            If Not GetPre Then
                If DEVINFO(m_DevType).Sign_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Sign) '79
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Sign CD file if present
            If Not GetPre Then
                If DEVINFO(m_DevType).SignCD_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.Countdown) '86
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the SNMP file
            If Not GetPre Then
                If DEVINFO(m_DevType).SNMP_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.SNMP) '83
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Threat Level file if present
            If Not GetPre Then
                If DEVINFO(m_DevType).GetThreatLevelCount(FeatSet) > 0 Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.ThreatLevels) '84
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the  mqtt file
            If Not GetPre Then
                If DEVINFO(m_DevType).MQTT_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.MQTT) '87
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the DevSuper file
            If Not GetPre Then
                If DEVINFO(m_DevType).DevSuper_Main.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.DevSuper) '92
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Endpoint web support file - if it is present in the working directory
            If Not GetPre Then
                If DEVINFO(m_DevType).AllowWebInterface(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.WebInterface) '90
                    WorkPath = LocalDir & WorkFile
                    If System.IO.File.Exists(WorkPath) Then
                        If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                    End If
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).RelaySchedule.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.RelaySchedule) '101
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).AllowVPH(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.VPH) '106
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            If Not GetPre Then
                If DEVINFO(m_DevType).SIPIntercomFwd.HasFeature(FeatSet, m_VersObj) Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.SIPIntercom) '107
                    WorkPath = LocalDir & WorkFile
                    If Not PerformPutFile(WorkPath, WorkFile) Then GetPre = True
                End If
            End If 'GetPre

            'Put the Dry Contact Config file to the configured box if we updated this file
            If Not GetPre AndAlso DEVINFO(m_DevType).HasSacFile Then
                'The Dry Contact File should only be moved at this point to the Box if it was
                'updated as part of the import process.  In order to do this, the
                'file must be present in the working directory and the saved content types list
                'must contain the SAC File content type.

                IsOrigSacFile = (FileStoreSet IsNot Nothing AndAlso FileStoreSet.Contains(FileStoreTypes.SystemAccess))

                If IsOrigSacFile Then
                    WorkFile = DataFiles.GetFileName(VoipFiles.SystemAccess) '80
                    WorkPath = LocalDir & WorkFile
                    ' The dry contacts file is sent only when SystemAccess is in FileStoreSet and
                    ' the file exists locally.
                    If System.IO.File.Exists(WorkPath) Then
                        If Not PerformPutFile(WorkPath, WorkFile) Then
                            GetPre = True
                        End If
                    End If
                End If
            End If 'GetPre


            'Close the connection because we are done with it
            If Not GetPre Then CloseConnection(False)

            ' The transfer session was closed with CommandDone False, which keeps the command
            ' active for the copy script; the Finally clears it.
            If GetPre = False Then

                'Copy the uploaded files directly to the storage directory using a script
                If UseMultipleWriteFiles Then
                    LogStr = "Preparing to copy uploaded files to permanent storage"
                    WriteToLog(LogStr)

                    ' One script call copies everything in the staging directory to storage.
                    ' WroteNetwork is set only if that call succeeds.
                    Dim WriteRes As ShellResult = CmdWriteNet.CopyUploadedDataFiles(ShellSetWriteNet, NewDir, m_StorageDir)
                    If WriteRes.Success Then
                        WroteNetwork = True
                        LogStr = "Files were successfully copied to permanent storage"
                        WriteToLog(LogStr)
                    Else
                        GetPre = True
                        LogStr = "Unable to copy files to permanent storage"
                        WriteToLog(LogStr)
                    End If

                End If 'Copy the uploaded files to the Storage Directory

            End If 'GetPre

            m_Result.Success = Not GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()

            'Terminate the copy script direct writer to free its resources
            If CmdWriteNet IsNot Nothing Then
                CmdWriteNet.Dispose()
                CmdWriteNet = Nothing
            End If

        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Uploads a tar of the data files to the temp directory and extracts it into storage with a
    ''' shell script. It needs a tar path, LocalDir, a temp dir and a device type that allows a
    ''' shell. The remote name is the file name part of TarFileName.
    ''' </summary>
    Public Function WriteDataTarToBox(ByVal LocalDir As String, BoxRec As dbBox, ByVal TarFileName As String, ByVal UpdateSecs As Integer) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim LogStr As String

            Dim TarFile As String = ""

            If Not GetPre Then
                If String.IsNullOrWhiteSpace(TarFileName) Then
                    GetPre = True
                ElseIf String.IsNullOrWhiteSpace(LocalDir) Or String.IsNullOrWhiteSpace(m_TempDir) Then
                    GetPre = True
                ElseIf Not DEVINFO(m_DevType).ShellEnabled Then
                    GetPre = True
                End If
            End If

            'Initialize the log file
            If Not GetPre Then
                InitBaseLogFile(LocalDir & PUT_LOG)
                LogStr = "Update Log for " & m_MacNum & " at IP Address " & m_IPAddr
                WriteToLog(LogStr)
            End If

            'Connect to the device
            If Not GetPre Then
                If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True
            End If

            'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
            If Not GetPre Then
                If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True 'Note that at this point we will always check the factory mac, no exceptions.
            End If 'GetPre

            If Not GetPre Then
                'Upload directly to the temp location
                If Not ChangeActiveDirectory(m_TempDir) Then GetPre = True
            End If

            'Upload the tar file
            If Not GetPre Then
                TarFile = System.IO.Path.GetFileName(TarFileName)
                If String.IsNullOrWhiteSpace(TarFile) Then
                    GetPre = True
                Else
                    ' The longer binary timeout covers only the tar upload.
                    SetTimeout(BINARY_UPLOAD_TIMEOUT)
                    If Not PerformPutFile(TarFileName, TarFile) Then
                        GetPre = True
                    End If
                    SetTimeout(CommandTimeout)    'Reset the timer so the next command doesn't take forever
                End If
            End If 'GetPre

            'Close the connection because we are done with it
            If Not GetPre Then CloseConnection(False)

            'Extract the uploaded files directly to the storage directory using a script
            If Not GetPre Then

                LogStr = "Preparing to extract uploaded files to permanent storage"
                WriteToLog(LogStr)

                Dim Wsettings As New ShellSettings(m_ShellOps)
                InitFromComm(Wsettings, m_CommSettings)
                Wsettings.IPAddr = m_IPAddr
                Wsettings.Token = m_Token
                Wsettings.SecurityParams.UseSecure = m_SecureParams.UseSecure
                Wsettings.LocalIP = m_LocalIP
                Wsettings.SecureTimeout = m_SSHConnectTimeout
                Wsettings.SetUpdateTimeoutFromSecs(UpdateSecs)
                Wsettings.PasswdList = New List(Of String)
                Wsettings.PasswdList.Add(m_Result.PasswdUsed)

                'Set the platform tag before setting up the command object
                If BoxRec IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(BoxRec.PlatformTag) Then
                    ' BoxRec may be Nothing; the platform tag is set only when it is non-blank.
                    Wsettings.PlatformTag = BoxRec.PlatformTag
                End If
                Dim WCommands As List(Of String) = DeviceInfo.GetNextGenPlatforms(True)

                Dim WextractRes As ShellResult
                Dim Wshell As New CommandShell(WCommands)
                Wshell.SetLogFile(LogFileName, True)
                WextractRes = Wshell.ExtractDataTarFile(Wsettings, m_TempDir, TarFile)
                If WextractRes.Success Then
                    LogStr = "Files were successfully extracted to permanent storage"
                    WriteToLog(LogStr)
                Else
                    GetPre = True
                    LogStr = "Unable to extract files to permanent storage"
                    WriteToLog(LogStr)
                End If
                Wshell.Dispose()

            End If

            m_Result.Success = Not GetPre

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    Public Delegate Function WriteDataFilesDelegate(ByVal LocalDir As String, ByVal BoxRec As dbBox, ByVal FeatSet As FeatureSet,
                                                    ByVal UpdateSecs As Integer, ByVal FileStoreSet As HashSet(Of FileStoreTypes), ByRef WroteNetwork As Boolean) As FTPResult

    Public Delegate Function WriteDataTarDelegate(ByVal LocalDir As String, BoxRec As dbBox, ByVal TarFileName As String, ByVal UpdateSecs As Integer) As FTPResult

    ''' <summary>
    ''' Chooses a firmware file from FirmwareFiles (platform key to local path) and uploads it to
    ''' the temp directory under a generated name. This command only uploads. FirmParams returns the
    ''' remote name, the upgrade script when one is required, or a bad tag or bad script flag.
    ''' FactoryVals is always returned non-Nothing with defaults.
    ''' </summary>
    Public Function WriteFirmwareFileToBox(ByVal FirmwareFiles As Dictionary(Of String, String), ByVal IsDataUpdate As Boolean, ByVal ScannedPlatform As String, ByVal DataDir As String,
                                           ByRef FirmParams As FirmResultParams, ByRef FactoryVals As dbFactory) As FTPResult

        'Create the output Data Objects
        FirmParams = New FirmResultParams
        FactoryVals = New dbFactory
        InitDefaults(FactoryVals)

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim LogStr As String
            Dim GetPre As Boolean = True
            Dim Firmware As String
            Dim OutPath As String
            Dim UseFirm As Boolean = False
            Dim UseScript As Boolean = False
            Dim UseExt As String
            Dim Platform As String
            Dim PlatformName As String
            Dim PlatformFirm As String
            Dim NextCount As Integer

            OutPath = ""

            'Initialize the log file
            InitBaseLogFile(DataDir & FIRMWARE_LOG)
            If Len(m_MacNum) > 0 Then
                LogStr = "Firmware Upload Log for " & m_MacNum & " at IP Address " & m_IPAddr
            Else
                LogStr = "Firmware Upload Log for IP Address " & m_IPAddr
            End If
            WriteToLog(LogStr)

            If GetPre Then
                ' Listing the available files only feeds the log, so any error while listing is
                ' ignored.
                Try
                    For Each SysPair As KeyValuePair(Of String, String) In FirmwareFiles
                        Firmware = SysPair.Value
                        Firmware = System.IO.Path.GetFileName(Firmware)
                        LogStr = "Available : " & VoipDeviceInfo.DeviceInfo.TranslatePlatform(SysPair.Key) & " = " & Firmware
                        WriteToLog(LogStr)
                    Next
                Catch ex As Exception
                End Try
            End If

            'Connect to the device
            If GetPre Then
                If Not OpenConnection(DataDir, m_StorageDir) Then GetPre = False
            End If

            'Get the Factory.cfg file and get the listed firmware
            If GetPre Then

                If Not GetAndCheckFactoryFile(DataDir, FactoryVals) Then GetPre = False

            End If  'GetPre

            If GetPre Then

                LogStr = "Requested Firmware = " & FactoryVals.FirmwareTag
                WriteToLog(LogStr)

                LogStr = "Factory Platform = " & VoipDeviceInfo.DeviceInfo.TranslatePlatform(FactoryVals.PlatformTag)
                WriteToLog(LogStr)

                LogStr = "Scanned Platform = " & VoipDeviceInfo.DeviceInfo.TranslatePlatform(ScannedPlatform)
                WriteToLog(LogStr)

                Dim BadFirmware As String
                ' A data update uses the key DATA_UPDATE in a single pass. Otherwise pass 1 uses
                ' the factory FirmwareTag if set, else the platform, and pass 2 uses ALL_ plus the
                ' platform. Example: no FirmwareTag and platform tag abc try ABC, then ALL_ABC.
                ' With FirmwareTag xyz they try XYZ, then ALL_ABC.
                BadFirmware = String.Empty

                'Loop through the platforms and determine if we have a firmware to put on the box.
                'If there is no specific firmware for this box on a live update, then we try
                'the baseline ALL_ build on the second pass.
                For NextCount = 1 To (If(IsDataUpdate, 1, 2))

                    'Initialize the values for this pass
                    UseScript = False
                    Platform = String.Empty
                    PlatformFirm = String.Empty
                    If IsDataUpdate Then
                        'Dealing with a specific firmware version for a data update
                        Platform = UCase("DATA_UPDATE")
                        PlatformFirm = Platform
                        LogStr = "Selected Data Firmware = " & PlatformFirm
                        WriteToLog(LogStr)
                    ElseIf NextCount = 1 And Not String.IsNullOrWhiteSpace(FactoryVals.FirmwareTag) Then
                        'The FirmwareTag in the factory file overrides the platform selection and selects
                        'a specific build for this one device.
                        UseScript = True
                        ' A FirmwareTag must match a key exactly; the translated-name fallback
                        ' below is skipped in this pass.
                        Platform = UCase(FactoryVals.FirmwareTag)
                        PlatformFirm = Platform
                        LogStr = "Selected Specific Firmware = " & PlatformFirm
                        WriteToLog(LogStr)
                    Else
                        'Default Platform Firmware Not Defined by FirmwareTag
                        If Not String.IsNullOrWhiteSpace(FactoryVals.PlatformTag) Then
                            Platform = UCase(FactoryVals.PlatformTag)
                        Else
                            'Use the platform scanned by the calling method
                            Platform = UCase(ScannedPlatform)
                        End If

                        If Not String.IsNullOrWhiteSpace(Platform) Then
                            PlatformFirm = VoipDeviceInfo.DeviceInfo.TranslatePlatform(Platform)
                        Else
                            ' With neither a factory nor a scanned platform, COLDFIRE is assumed.
                            Platform = UCase("COLDFIRE")
                            PlatformFirm = VoipDeviceInfo.DeviceInfo.TranslatePlatform(Platform)
                            WriteToLog("Platform not indicated.  Default Platform = " & PlatformFirm)
                        End If

                        'Check if we are looking for an ALL_ base regional firmware
                        If NextCount = 2 Then
                            Platform = String.Format("{0}{1}", "ALL_", Platform)
                            PlatformFirm = VoipDeviceInfo.DeviceInfo.TranslatePlatform(Platform)
                        End If

                        LogStr = "Selected Platform Firmware = " & PlatformFirm
                        WriteToLog(LogStr)
                    End If

                    'Make sure we know the original tag so we can validate whether or not a firmware exists for this Box
                    If NextCount = 1 Then
                        'Only checked on the first round
                        BadFirmware = Platform
                    End If

                    'FirmwareTags must match exactly
                    If FirmwareFiles.ContainsKey(Platform) Then
                        'Firmware is specifically available for this unit
                        UseFirm = True
                        OutPath = FirmwareFiles.Item(Platform)
                    ElseIf Not IsDataUpdate And Not UseScript Then
                        'We are not using a specific build here.  Look for an available firmware whose
                        'translated platform name matches the selected platform firmware.
                        For Each PairValue As KeyValuePair(Of String, String) In FirmwareFiles
                            ' Fallback: keys are compared by translated platform name, ignoring
                            ' case, and the first match found while enumerating wins.
                            PlatformName = VoipDeviceInfo.DeviceInfo.TranslatePlatform(PairValue.Key)
                            If Not String.IsNullOrWhiteSpace(PlatformName) Then
                                If StrComp(PlatformName, PlatformFirm, CompareMethod.Text) = 0 Then
                                    UseFirm = True
                                    OutPath = PairValue.Value
                                    Exit For
                                End If    'Good Platform Name Translation
                            End If  'Valid Platform Name Translation
                        Next  'Iterate Through Platform List
                    End If

                    'Do not switch platforms unless we have to
                    If UseFirm Then
                        WriteToLog("Firmware is available for " & PlatformFirm)
                        Exit For
                    Else
                        WriteToLog("No firmware available for " & PlatformFirm)
                    End If

                Next 'Either do one loop for data update or two for live update

                'See if we have a file to transfer over to begin the update
                If Not UseFirm Then
                    GetPre = False
                    ' BadTagValue is the key tried in pass 1, never the ALL_ key.
                    FirmParams.HasBadTag = True
                    FirmParams.BadTagValue = BadFirmware
                ElseIf String.IsNullOrWhiteSpace(OutPath) Then
                    'The local file was not defined for this platform
                    GetPre = False
                    WriteToLog("Local file undefined for selected firmware")
                Else

                    Firmware = System.IO.Path.GetFileName(OutPath)
                    If String.IsNullOrWhiteSpace(Firmware) Then
                        GetPre = False
                        WriteToLog("Unable to determine file name from local path")

                    Else

                        ' These are checked before GetExtension, which would return only .gz for a
                        ' .tar.gz name. A name with no extension is uploaded as .tar.
                        If Firmware.EndsWith(".tar.gz", StringComparison.OrdinalIgnoreCase) Then
                            UseExt = ".tar.gz"
                        ElseIf Firmware.EndsWith(".tar", StringComparison.OrdinalIgnoreCase) Then
                            UseExt = ".tar"
                        Else
                            UseExt = System.IO.Path.GetExtension(Firmware)
                            If String.IsNullOrWhiteSpace(UseExt) Then UseExt = ".tar"
                        End If

                        ' The remote name becomes fw, then the local time as 14 digits in
                        ' MMddyyyyHHmmss order, then the extension chosen above.
                        FirmParams.RemoteFile = Firmware

                        'Upload the firmware under a generated alternate name
                        FirmParams.RemoteFile = String.Format("fw{0:MMddyyyyHHmmss}{1}", Now, UseExt)

                        WriteToLog("Local File = " & Firmware)
                        WriteToLog("Remote File = " & FirmParams.RemoteFile)

                    End If

                End If 'Verify That This File Is Okay

                'If this is a standard (non DATA_UPLOAD) firmware update, then
                'Check if we are using a script to do the update and if so, get
                'the script name from the factory record
                If GetPre AndAlso Not IsDataUpdate AndAlso FactoryVals.HasScriptTag Then

                    ' A factory record with a script tag but no script name fails with
                    ' HasBadScript. Data updates never use a script.
                    If String.IsNullOrWhiteSpace(FactoryVals.UpgradeScript) Then
                        GetPre = False
                        FirmParams.HasBadScript = True
                        WriteToLog("Required upgrade script is undefined")
                    Else
                        'We have a script tag and it can be found
                        FirmParams.UpgradeScript = FactoryVals.UpgradeScript
                        WriteToLog("Upgrade Script = " & FactoryVals.UpgradeScript)
                    End If

                End If

            End If 'Have gotten everything okay to this point

            'Change to the temp directory
            If GetPre Then
                If Not ChangeActiveDirectory(m_TempDir) Then
                    GetPre = False
                    WriteToLog("Unable to change working directory to '" & m_TempDir & "'")
                End If
            End If

            'Upload the files
            'Larger files like firmware updates take much longer to upload
            'binary files can be up to ten Megs in size.
            If GetPre Then
                SetTimeout(BINARY_UPLOAD_TIMEOUT)
                ' Retries are off for firmware uploads. Success means only that the file reached
                ' the temp directory.
                If PerformPutFile(OutPath, FirmParams.RemoteFile, False) Then
                    m_Result.Success = True
                Else
                    GetPre = False
                    WriteToLog("Failed to upload firmware file to the device")
                End If
                SetTimeout(CommandTimeout)    'Reset the timer so the next command doesn't take forever
            End If

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

    ''' <summary>
    ''' Writes NewPassword into the password file in the temp directory, encrypted when the device
    ''' type requires it. An empty password does nothing and returns an unsuccessful result.
    ''' </summary>
    Public Function WritePasswordToBox(ByVal LocalDir As String, ByVal NewPassword As String) As FTPResult

        If Not PrepareForCommand() Then
            Return New FTPResult
        End If

        Try
            Dim GetPre As Boolean
            Dim WorkFile As String
            Dim OldPath As String

            'Connect to the device
            If Len(NewPassword) > 0 Then

                ' The current log path is saved here and put back after the upload.
                OldPath = LogFileName
                ClearLogFile()

                'Connect to the device
                If Not OpenConnection(LocalDir, m_StorageDir) Then GetPre = True

                'Verify that this is the correct Box - compare the stored MAC vs what's on the unit itself
                If Not GetPre Then
                    If Not GetAndCheckFactoryMac(LocalDir) Then GetPre = True
                End If 'GetPre

                If Not GetPre Then
                    'Change to the temp directory
                    If ChangeActiveDirectory(m_TempDir) Then
                        WorkFile = DataFiles.GetFileName(VoipFiles.Password) '19
                        'Upload the new password
                        If SendStringToFile(NewPassword, m_EncryptPasswd, WorkFile) Then
                            m_Result.Success = True
                        End If
                    End If
                End If 'GetPre

                If Not String.IsNullOrWhiteSpace(OldPath) Then SetLogFile(OldPath, True)

            End If 'Has NewPassword

        Catch ex As Exception
            WriteException(ex)
        Finally
            CloseConnection()
        End Try

        Return m_Result.Clone

    End Function

End Class
