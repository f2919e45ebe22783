' A console entry point that converts one database file into another, with progress shown
' according to verbosity switches. Main runs a chain of setup steps: paths, provider preload, the
' log file, the password, then argument checks and device settings. Each step runs only while
' ErrMsg is still empty. It then starts the asynchronous conversion and blocks until it ends.
' GetLoadItems turns -c# switches into the data flag set. CancelHandler turns Ctrl+C into
' cancellation of the shared token that the conversion receives. The Finally block prints any
' failure, closes tracing and sets the process exit code.
Imports System.Collections.ObjectModel
Imports System.Threading
Imports Nortavio.Common
Imports Nortavio.LogWriters
Imports VoipDataAccess
Imports VoipDeviceInfo
Friend Module modCommand
#Region "Private Constants"
    ''' <summary>
    ''' Assigned in Main's innermost Finally. Any run that does not end in a successful conversion,
    ''' usage display included, exits with 1.
    ''' </summary>
    Private Const SUCCESS_EXIT_CODE As Integer = 0
    Private Const FAILURE_EXIT_CODE As Integer = 1
#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Shared between Main and CancelHandler. Main creates it before attaching the handler and
    ''' disposes it after detaching the handler.
    ''' </summary>
    Private m_Token As CancellationTokenSource = Nothing
#End Region

#Region "Public Sub Main() Entry Point"
    ''' <summary>
    ''' Switch matching uses exact, case-sensitive comparison of whole arguments, so "-S" or "-vF"
    ''' are not recognised.
    ''' </summary>
    Public Sub Main()
        Dim IsSuccess As Boolean
        Dim HaveUsage As Boolean
        Dim LoadIdx As Integer
        Dim SrcFile As String
        Dim DstFile As String
        Dim Extension As String
        Dim ErrMsg As String
        Dim LogMsg As String
        Dim ConvertResult As IAsyncResult
        Dim VerboseMode As VerboseModes
        Dim ProviderType As VoipDataAccess.DataCommon.DataProviders
        Dim DeviceInfo As DeviceInfo

        Dim LoadItems As HashSet(Of VoipDataAccess.DBConvert.DataFlags) = Nothing

        Try
            'Initialize
            IsSuccess = False
            HaveUsage = False
            SrcFile = ""
            DstFile = ""
            LogMsg = ""
            ErrMsg = ""
            VerboseMode = VerboseModes.Off

            'Get copy of the command line arguments
            ' CmdArgs(-1) represents the program name
            'CmdArgs(0) represents the first item after the program name
            'NOTE: CmdArgs.Length  DOES NOT EQUAL the expected Length
            Dim CmdArgs As ReadOnlyCollection(Of String) = My.Application.CommandLineArgs

            'Create new CancellationToken
            m_Token = New CancellationTokenSource

            'Setup Cancel key handler
            AddHandler Console.CancelKeyPress, AddressOf CancelHandler


            ' Usage display sets HaveUsage, which suppresses the error line at exit. IsSuccess
            ' stays False, so the exit code is still 1.
            If CmdArgs.Count = 0 Then
                'No Args, so display usage summary
                HaveUsage = True
                DisplayUsageSummary()
            ElseIf CmdArgs.Contains("-?") Then
                'Explicit request for Usage Summary
                HaveUsage = True
                DisplayUsageSummary()
            Else
                '***************************************************
                ' Establish Verbose Mode
                '***************************************************
                If CmdArgs.Contains("-vf") Then
                    ' "-vf" is checked first, so it wins when both "-vf" and "-vs" are given.
                    VerboseMode = VerboseModes.Full
                ElseIf CmdArgs.Contains("-vs") Then
                    VerboseMode = VerboseModes.Simple
                Else
                    VerboseMode = VerboseModes.Off
                End If

                '***************************************************
                ' Get Path and Database information
                '***************************************************
                If ErrMsg.Length = 0 Then
                    'Initialize the app paths (we do not need to create them)
                    If Not InitApplicationPaths(True) Then
                        ErrMsg = "Unable to initialize application file paths"
                    End If
                End If

                ' The host is disposed as soon as preloading finishes. This runs after path setup
                ' and before any database access.
                If ErrMsg.Length = 0 Then
                    'Autoload the database providers
                    'this statement is important if we are building the app with only 1 provider (ie; sqlite only, no access needed)
                    'this prevents crashing and unable to load related when files are not redistributed withthe app AND the app
                    'is target bit system from being fully compatible
                    Using Host As New VoipDataAccess.AccessHost()
                        Host.PreloadProviders()
                    End Using
                End If

                If ErrMsg.Length = 0 Then
                    ' This needs PATH_DATA from the previous step. From here on, Trace output goes
                    ' to the converter's log file.
                    InitializeLogFile()
                End If

                If ErrMsg.Length = 0 Then
                    'Initialize the database password
                    If Not InitDBPassword() Then
                        ' The password is later handed to BeginConvertDB so that protected source
                        ' files can be opened.
                        ErrMsg = "Unable to initialize data access settings"
                    End If
                End If

                '***************************************************
                ' Validate Command Args
                '***************************************************
                'Source file
                If ErrMsg.Length = 0 Then
                    If CmdArgs.Contains("-s") = True Then
                        ' IndexOf finds the first "-s". Its value is taken from the next argument.
                        LoadIdx = CmdArgs.IndexOf("-s")

                        ' When "-s" is the last argument, there is no value, so SrcFile stays
                        ' empty and the error below is raised.
                        If Not LoadIdx = CmdArgs.Count - 1 Then
                            'It's not the last item so we assume there's a val after it
                            SrcFile = Trim(CmdArgs(LoadIdx + 1))
                        End If
                    End If

                    ' A value starting with "-" means another switch followed. For example, "-s -d
                    ' out.db" is reported as a missing source.
                    If SrcFile.Length = 0 Then
                        ErrMsg = "Source file was not specified"
                    ElseIf SrcFile.StartsWith("-") Then
                        ErrMsg = "Source file was not specified"
                    Else

                        ' GetFullPath resolves relative names against the current working
                        ' directory.
                        If Not System.IO.Path.IsPathRooted(SrcFile) Then
                            'Need to assign the full name with path
                            SrcFile = System.IO.Path.GetFullPath(SrcFile)
                        End If

                        ' Only the source must exist. An existing destination file is not rejected
                        ' here.
                        If Not System.IO.File.Exists(SrcFile) Then
                            ErrMsg = "Source file could not be found"
                        End If
                    End If
                End If

                'Destination file
                If ErrMsg.Length = 0 Then
                    If CmdArgs.Contains("-d") = True Then
                        LoadIdx = CmdArgs.IndexOf("-d")

                        ' Same rule as for "-s": a trailing "-d" leaves DstFile empty.
                        If Not LoadIdx = CmdArgs.Count - 1 Then
                            'It's not the last item so we assume there's a val after it
                            DstFile = Trim(CmdArgs(LoadIdx + 1))
                        End If
                    End If

                    If DstFile.Length = 0 Then
                        ErrMsg = "Destination file was not specified"

                    ElseIf DstFile.StartsWith("-") Then
                        ErrMsg = "Destination file was not specified"

                    Else
                        'AOK
                        If Not System.IO.Path.IsPathRooted(DstFile) Then
                            'Need to assign the full name with path
                            DstFile = System.IO.Path.GetFullPath(DstFile)
                        End If

                        ' CompareMethod.Text ignores case, so "Data.db" and "data.DB" count as the
                        ' same file.
                        If StrComp(SrcFile, DstFile, CompareMethod.Text) = 0 Then
                            ErrMsg = "Source and Destination files must be different"

                        ElseIf VoipShared.IsReservedDatabase(DstFile) Then
                            ' The single-argument overload also reserves the backup and convert
                            ' names, so none of the application's own databases can be the
                            ' destination.
                            ErrMsg = "Destination file name is reserved"

                        ElseIf System.IO.Directory.Exists(DstFile) Then
                            ErrMsg = "Destination file matches an existing directory name"

                        Else
                            ' Only ".mdb" is refused, and lower-casing makes ".MDB" fail too. A
                            ' missing or any other extension is accepted.
                            Extension = System.IO.Path.GetExtension(DstFile)
                            If Extension IsNot Nothing AndAlso Extension.Length > 0 Then
                                Extension = Extension.ToLower

                                If Extension = ".mdb" Then
                                    ErrMsg = "Invalid destination file extension"
                                End If
                            End If
                        End If
                    End If
                End If

                'Data Flags
                If ErrMsg.Length = 0 Then
                    ' This cannot set ErrMsg. Unrecognised or Unknown -c switches are simply left
                    ' out.
                    LoadItems = GetLoadItems(CmdArgs)
                End If

                If ErrMsg.Length = 0 Then
                    'Ok, get the device settings to be used for initializing the converter
                    DeviceInfo = New DeviceInfo
                    ' The initialised DeviceInfo is what the converter is built with below.
                    If Not DeviceInfo.InitDeviceInfo Then
                        ErrMsg = "Device information and settings could not be initialized"
                    End If
                End If

                '***************************************************
                ' Execute the conversion
                '***************************************************
                If ErrMsg.Length = 0 Then
                    'Create a new DBConvert Object.
                    'Make sure we pass the DBPassword so we can convert data from password protected databases
                    'We do NOT want to have the converter delete the input database ONLY when the conversion is completed
                    'Syncing of the default database template is skipped.
                    Using Converter As New VoipDataAccess.DBConvert(DeviceInfo, False)
                        ' The handler attached here is detached in the Finally block under the
                        ' same mode test, so each subscription is always removed.
                        Try
                            If VerboseMode = VerboseModes.Full Then
                                AddHandler Converter.ProgressMade, AddressOf DisplayFullProgress
                            ElseIf VerboseMode = VerboseModes.Simple Then
                                AddHandler Converter.ProgressMade, AddressOf DisplaySimpleProgress
                            End If

                            'We have all the valid data, let's perform the synch operation
                            ProviderType = VoipDataAccess.DataSupport.MiscSupport.GetProviderToUse(SrcFile)
                            ' The provider is chosen from the source file. The default template
                            ' path, password, flag set and cancellation token are all passed in.
                            ConvertResult = Converter.BeginConvertDB(SrcFile, ProviderType, DstFile, VoipShared.DEFAULT_DB, VoipShared.DB_PASSWD, LoadItems, m_Token.Token, Nothing)

                            'Wait for the operation to complete
                            ConvertResult.AsyncWaitHandle.WaitOne()

                            'Get the result of the conversion
                            IsSuccess = Converter.EndConvertDB(LogMsg, ConvertResult)

                            'Was it successful
                            If Not IsSuccess Then
                                ' If the conversion fails with no message, ErrMsg stays empty and
                                ' the generic failure text is printed on exit.
                                If LogMsg.Length > 0 Then
                                    ErrMsg = LogMsg
                                End If
                            End If

                        Catch ex As Exception
                            'We want to display the detailed exception message
                            ErrMsg = ex.Message
                            ' The full exception goes to the log, while only its message reaches
                            ' the console.
                            Trace.WriteLine(ex.ToString)
                        Finally
                            'Make sure we disconnect from any existing events
                            If VerboseMode = VerboseModes.Full Then
                                RemoveHandler Converter.ProgressMade, AddressOf DisplayFullProgress
                            ElseIf VerboseMode = VerboseModes.Simple Then
                                RemoveHandler Converter.ProgressMade, AddressOf DisplaySimpleProgress
                            End If

                        End Try
                    End Using
                End If

                'Normal Exit trip so do nothing else
            End If

        Catch ex As Exception
            ' Catches failures in the setup steps that are not wrapped in their own Try blocks.
            ErrMsg = ex.Message
            Trace.WriteLine(ex.ToString)
        Finally
            Try
                'Were we successful
                If Not IsSuccess And Not HaveUsage Then
                    'Display the error message
                    If ErrMsg.Length > 0 Then
                        LogMsg = ErrMsg
                    Else
                        LogMsg = "Database conversion failed"
                    End If
                    ' Errors are shown on the console only. The log receives just the Trace output
                    ' written elsewhere.
                    Console.WriteLine(LogMsg)
                End If

                ' Flushing and closing tracing makes sure the log stream is written out before the
                ' process ends.
                Trace.Flush()
                Trace.Close()
                ' The handler is detached before the token is disposed, so a late Ctrl+C no longer
                ' reaches the token.
                RemoveHandler Console.CancelKeyPress, AddressOf CancelHandler
                If m_Token IsNot Nothing Then
                    m_Token.Dispose()
                    m_Token = Nothing
                End If

            Catch ex As Exception
                'Do nothing
            Finally
                ' This sits in the innermost Finally, so the exit code is set even if the cleanup
                ' above throws.
                Environment.ExitCode = If(IsSuccess = False, FAILURE_EXIT_CODE, SUCCESS_EXIT_CODE)
            End Try
        End Try
    End Sub
#End Region

#Region "Private Subroutines"
    ''' <summary>
    ''' Setting Cancel keeps the process alive. The conversion can then see the token, and Main
    ''' still runs its cleanup. The Catch covers a keypress arriving once m_Token is already
    ''' Nothing.
    ''' </summary>
    Private Sub CancelHandler(sender As Object, args As ConsoleCancelEventArgs)
        Try
            'Suppress console termination action
            args.Cancel = True
            'Cancel the command op
            m_Token.Cancel()
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' The percentage is padded to three characters so the messages line up. For example, 5 gives
    ''' "5   : msg", 42 gives "42  : msg", and 100 gives "100 : msg".
    ''' </summary>
    Private Sub DisplayFullProgress(sender As Object, e As Nortavio.Common.ProgressArgs)
        Try

            If e.TextMessage IsNot Nothing AndAlso e.TextMessage.Length > 0 Then
                Dim AllText As New System.Text.StringBuilder(100)
                AllText.Append(CStr(e.PercentDone))
                If AllText.Length = 1 Then
                    AllText.Append(Space(2))
                ElseIf AllText.Length = 2 Then
                    AllText.Append(Space(1))
                End If
                AllText.Append(" : ")
                AllText.Append(e.TextMessage)
                Console.WriteLine(AllText.ToString)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Prints only the message, without the percentage. Empty messages are skipped here too.
    ''' </summary>
    Private Sub DisplaySimpleProgress(sender As Object, e As Nortavio.Common.ProgressArgs)
        Try
            If e.TextMessage IsNot Nothing AndAlso e.TextMessage.Length > 0 Then
                Console.WriteLine(e.TextMessage)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Flag lines are built from the enum values. Unknown, and any value without text in the
    ''' Select, is not listed.
    ''' </summary>
    Private Sub DisplayUsageSummary()

        Try
            Dim FlagText As String

            Console.WriteLine("")
            Console.WriteLine("Usage Summary: -s SrcFile -d DstFile [-?] [-vs] [-vf] [-c#]")
            Console.WriteLine("")
            Console.WriteLine("-s  SrcFile : Source file to be converted")
            Console.WriteLine("-d  DstFile : Destination file for the conversion")
            Console.WriteLine("-?          : Display Usage Summary")
            Console.WriteLine("-vs         : Display simple verbose output (message only)")
            Console.WriteLine("-vf         : Display full verbose output (with percentages)")
            Console.WriteLine("-c#         : Specific data to convert - multiple flags allowed")
            Console.WriteLine("")
            Console.WriteLine("              c0 = All data ( default if none specified )")

            Dim RawValues() As Integer
            RawValues = System.Enum.GetValues(GetType(VoipDataAccess.DBConvert.DataFlags))
            If RawValues.Length > 0 Then
                Dim Flag As VoipDataAccess.DBConvert.DataFlags
                For Each tmpi As Integer In RawValues
                    Flag = CType(tmpi, VoipDataAccess.DBConvert.DataFlags)
                    FlagText = ""
                    Select Case Flag
                        Case VoipDataAccess.DBConvert.DataFlags.JobInfo
                            FlagText = "Job and Contact Information"

                        Case VoipDataAccess.DBConvert.DataFlags.Subnets
                            FlagText = "Network Definitions"

                        Case VoipDataAccess.DBConvert.DataFlags.NetOptions
                            FlagText = "Tool Network Settings"

                        Case VoipDataAccess.DBConvert.DataFlags.IgnoreList
                            FlagText = "Ignore List"

                        Case VoipDataAccess.DBConvert.DataFlags.Devices
                            FlagText = "Device Data"

                        Case VoipDataAccess.DBConvert.DataFlags.ScopeDefs
                            FlagText = "Global Scope Definitions and Groups"

                        Case VoipDataAccess.DBConvert.DataFlags.EncryptCache
                            FlagText = "Known Encryption Keys"

                        Case VoipDataAccess.DBConvert.DataFlags.CSRInfo
                            FlagText = "Certificate Signing Request Settings"

                    End Select
                    If FlagText.Length > 0 Then
                        ' Concatenating the enum gives its numeric value, which matches the "-c#"
                        ' form that GetLoadItems looks for.
                        Console.WriteLine("              c" & Flag & " = " & FlagText)
                    End If
                Next
            End If
            Console.WriteLine("")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Returns an empty set when there are no arguments, when "-c0" is present, or when no valid -c
    ''' switch is given. The usage text presents "c0", or no flags at all, as converting all data.
    ''' </summary>
    Private Function GetLoadItems(ByVal CmdArgs As ReadOnlyCollection(Of String)) As HashSet(Of VoipDataAccess.DBConvert.DataFlags)
        Dim GoodValue As Boolean
        Dim FlagName As String
        Dim LoadItems As New HashSet(Of VoipDataAccess.DBConvert.DataFlags)

        If CmdArgs IsNot Nothing AndAlso CmdArgs.Count > 0 Then

            'If we find c0 on the command line, then we add all flags
            If Not CmdArgs.Contains("-c0") Then
                ' This is reached only without "-c0". Each enum value is tested for its own
                ' switch.
                Dim RawValues() As Integer
                RawValues = System.Enum.GetValues(GetType(VoipDataAccess.DBConvert.DataFlags))

                If RawValues.Length > 0 Then
                    Dim Flag As VoipDataAccess.DBConvert.DataFlags
                    For Each tmpi As Integer In RawValues
                        Flag = CType(tmpi, VoipDataAccess.DBConvert.DataFlags)

                        GoodValue = True
                        ' The switch is "-c" followed by the flag's numeric value.
                        FlagName = "-c" & Flag
                        If CmdArgs.Contains(FlagName) Then
                            ' Unknown is never added, even when its switch is given.
                            If Flag = VoipDataAccess.DBConvert.DataFlags.Unknown Then
                                GoodValue = False
                            End If

                            If GoodValue AndAlso Not LoadItems.Contains(Flag) Then
                                LoadItems.Add(Flag)

                                'DevData implies DevDefs
                                If Flag = VoipDataAccess.DBConvert.DataFlags.Devices AndAlso Not LoadItems.Contains(VoipDataAccess.DBConvert.DataFlags.ScopeDefs) Then
                                    ' Asking for Devices also adds ScopeDefs, so a single Devices
                                    ' switch yields both flags.
                                    LoadItems.Add(VoipDataAccess.DBConvert.DataFlags.ScopeDefs)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return LoadItems
    End Function

    ''' <summary>
    ''' Returns True even when PATH_DATA is empty, in which case no listener is set up. It returns
    ''' False only if opening the log throws.
    ''' </summary>
    Private Function InitializeLogFile() As Boolean
        Dim ReturnValue As Boolean
        Try
            If PATH_DATA.Length > 0 Then
                ' The log lives in the data folder, so InitApplicationPaths must have run first.
                Dim LogFile As String = IO.Path.Combine(PATH_DATA, "VoipDataConverter.log")

                'Setup a new log file
                Dim strm As New FileStreamWithBackup(LogFile,
                                                     MAX_LOG_FILE_LENGTH,
                                                     MAX_LOG_FILE_COUNT,
                                                     IO.FileMode.Append,
                                                      System.IO.FileShare.Read)

                Dim dbListener As New DatedTextTraceListener(strm)
                dbListener.AddBlankLines = True

                Diagnostics.Trace.AutoFlush = True
                ' Clearing removes the default listener as well, so all Trace output goes only to
                ' this file. AutoFlush writes each entry straight away.
                Diagnostics.Trace.Listeners.Clear()
                Diagnostics.Trace.Listeners.Add(dbListener)
            End If

            ReturnValue = True

        Catch ex As Exception
            ' If the stream cannot be opened, the existing listeners are left as they were.
            ReturnValue = False
        End Try

        Return ReturnValue
    End Function
#End Region

#Region "Private Enumerations"
    ''' <summary>
    ''' Set from "-vs" or "-vf" in Main. Decides which progress handler, if any, is attached to the
    ''' converter.
    ''' </summary>
    Private Enum VerboseModes
        Off
        Simple
        Full
    End Enum
#End Region
End Module
