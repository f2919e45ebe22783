Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Device communication shared by the device-operation forms (scan, recovery, verify, clear DNS,
''' uploads, managed files): one clsBoxFTP command run against one device, with the password
''' prompts and the secure/standard communication switches the other forms use, and the loading
''' of a device's files into the database after a scan or a recovery.
''' </summary>
Partial Friend Class frmScan

    ''' <summary>
    ''' One clsBoxFTP command. bf is initialized for the device; DevPath is the device's local data
    ''' directory (with its trailing separator).
    ''' </summary>
    Friend Delegate Function BoxCommand(ByVal bf As clsBoxFTP, ByVal DevPath As String) As FTPResult

    ''' <summary>
    ''' The device's local data directory, created if needed. Empty when it cannot be created.
    ''' </summary>
    Friend Shared Function GetDevicePath(ByVal MacNum As String) As String
        Try
            Return DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, MacNum)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The seconds a device is given to take new data files (Options, "DataUpdateSecs").
    ''' </summary>
    Friend Shared Function GetUpdateSecs() As Integer
        Dim UpdateSecs As Integer = 30
        Try
            Dim RegValue As String = GetStringFromReg(REG_KEY_DATA_UPDATE_SECS, CStr(REG_DEF_DATA_UPDATE_SECS))
            If IsNumeric(RegValue) AndAlso CInt(RegValue) > 0 Then UpdateSecs = CInt(RegValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return UpdateSecs
    End Function

    ''' <summary>
    ''' Runs Command against the device of BoxRec. The command is tried again when the user enters
    ''' another password or accepts standard communications for the device; it ends on success,
    ''' cancellation or any other failure. The passwords the command used are recorded. Owner is
    ''' the window the password prompt is shown over.
    ''' </summary>
    Friend Shared Function RunBoxCommand(ByVal BoxRec As dbBox, ByVal Tracker As clsSecureTracker, ByVal Token As Threading.CancellationToken,
                                         ByVal Owner As Form, ByVal Command As BoxCommand) As FTPResult
        Dim Result As FTPResult = Nothing
        Dim Done As Boolean = False
        Dim NetOpts As dbNetOption = Nothing

        Try
            Dim MacNum As String = BoxRec.MacNum
            Dim DevType As Integer = BoxRec.DevType
            Dim DevPath As String = GetDevicePath(MacNum)
            If String.IsNullOrEmpty(DevPath) Then
                Result = New FTPResult
                Result.ErrorMsg = "Unable to initialize local cache."
                Return Result
            End If

            If Not dbAccess.NetOptions_GetOptions(NetOpts) Then
                NetOpts = New dbNetOption
                InitDefaults(NetOpts)
            End If

            Dim Options As VoipShell.ShellOptions = GetVoipShellOptions()
            Dim CommPasswd As String = DEVINFO(DevType).CommSettings.Passwd
            Dim AlwaysSecure As Boolean = DEVINFO(DevType).AlwaysSecureComm(BoxRec.PlatformTag)
            ' A replaced device is reached with its replacement version.
            Dim VersObj As Version = If(BoxRec.WasReplaced, BoxRec.GetReplaceVersion(), BoxRec.GetVersion())
            Tracker.AddItem(BoxRec)

            Do Until Done
                If Token.IsCancellationRequested Then Exit Do

                Dim bf As New clsBoxFTP(Options)
                Dim sp As VoipShell.SecureParams = Tracker.GetSecureParams(MacNum, AlwaysSecure)
                Dim dp As New DeviceParams(MacNum, BoxRec.IPAddr, DevType, VersObj)
                ' Read again on each pass so a password entered below is tried next.
                Dim Passwds As List(Of clsPasswdItem) = PASS_TRACK.GetPasswdsAsItems(CommPasswd)
                bf.Initialize(dp, sp, NetOpts, Passwds, Token, clsNetInterface.GetLocalIPAddress())
                Result = Command(bf, DevPath)
                bf.Dispose()
                If Result Is Nothing Then Result = New FTPResult

                Tracker.SetItemResult(MacNum, Result)
                If Result.SecurityChanged Then frmMaine.DefInstance.RefreshSecureComm()

                If Result.Success Then
                    PASS_TRACK.SetPasswdUsed(Result.PasswdWasDefault, Result.PasswdUsed)
                    Done = True
                ElseIf Token.IsCancellationRequested Then
                    Done = True
                ElseIf Result.RequestUnsecure Then
                    ' Only a device the user switched to standard communications is tried again.
                    If Not Tracker.PromptForUnsecure(True).Contains(MacNum) Then Done = True
                ElseIf Result.BadPasswd Then
                    PASS_TRACK.RemoveExtraPasswdNotUsed()
                    If Not PASS_TRACK.ShowPasswordForm(False, True, 1, True, Owner) Then Done = True
                Else
                    Done = True
                End If
            Loop

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        If Result Is Nothing Then Result = New FTPResult
        Return Result
    End Function

    ''' <summary>
    ''' Gets all files of a found device and reads them into the database. Returns the scan state
    ''' the device ends in: StateLoaded when read, StateGotFiles when the files came but could not
    ''' be read, StateBadPasswd when no password worked, else the state it had. StatusMsg tells the
    ''' outcome.
    ''' </summary>
    Friend Shared Function LoadDeviceFiles(ByVal BoxRec As dbBox, ByVal Tracker As clsSecureTracker, ByVal Token As Threading.CancellationToken,
                                           ByVal Owner As Form, ByRef StatusMsg As String) As Integer
        Dim NewState As Integer = BoxRec.ScanState
        Dim NeedsUpdate As Boolean = False
        Dim TransID As String = ""

        Try
            StatusMsg = "Device files could not be retrieved."
            Dim MacNum As String = BoxRec.MacNum
            Dim UseDefaults As Boolean = BoxRec.UseDefaults
            Dim SavedItems As DEFAULT_ITEMS_SAVED = GetDefaultItemsSaved()

            Dim Result As FTPResult = RunBoxCommand(BoxRec, Tracker, Token, Owner,
                                                    Function(bf As clsBoxFTP, DevPath As String) bf.GetAllFilesFromBox(DevPath, 1, UseDefaults, SavedItems))

            If Token.IsCancellationRequested And Not Result.Success Then
                StatusMsg = "Stopped."
            ElseIf Result.Success And Result.WasVerified Then
                Dim Loaded As Boolean = False
                If dbAccess.Transaction_Begin(TransID) Then
                    Loaded = New clsFileReader().ReadAllFilesIntoDB(MacNum, GetDevicePath(MacNum), False, True, False, UseDefaults, SavedItems, NeedsUpdate)
                    If Loaded Then Loaded = dbAccess.Boxes_SetScanState(MacNum, ScanStates.StateLoaded)
                    If Loaded Then
                        Loaded = dbAccess.Transaction_Commit(TransID)
                    Else
                        dbAccess.Transaction_Rollback(TransID)
                    End If
                End If

                If Loaded Then
                    NewState = ScanStates.StateLoaded
                    StatusMsg = "Loaded."
                    If NeedsUpdate Then
                        dbAccess.Boxes_SetUpdateRequired(True, MacNum)
                        StatusMsg = "Loaded.  An update is required."
                    End If
                Else
                    NewState = ScanStates.StateGotFiles
                    dbAccess.Boxes_SetScanState(MacNum, NewState)
                    StatusMsg = "Device files could not be read."
                End If
            ElseIf Result.Success Then
                ' The factory file names another device than the one scanned at this address.
                StatusMsg = "The device at this address could not be verified."
            ElseIf Result.BadPasswd Then
                NewState = ScanStates.StateBadPasswd
                dbAccess.Boxes_SetScanState(MacNum, NewState)
                StatusMsg = "Invalid password."
            ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                StatusMsg = Result.ErrorMsg
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return NewState
    End Function

End Class
