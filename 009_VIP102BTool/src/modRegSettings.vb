' Persists the tool's settings with the VB GetSetting/SaveSetting calls, always under the
' application title and the single "Settings" section, so every entry is addressed only by its key
' name. The REG_KEY_ constants name the entries and the REG_DEF_ constants hold the defaults that
' callers pass to the getters. Booleans are stored as the strings "0" and "1", and strings and
' paths are trimmed on read. Each accessor catches exceptions, traces them, and falls back to the
' default on reads or returns False on writes, so failures reach callers as return values.
' InitRegistryValues is meant to run once at startup before the other settings are used.
Option Strict On
Option Explicit On

Imports System.IO
Imports Nortavio.Common

Module modRegSettings

    ''' <summary>
    ''' This is the section name passed to every GetSetting and SaveSetting call, not the name of a
    ''' value; the constants below are the entry names within it.
    ''' </summary>
    Public Const REG_KEY_SETTINGS As String = "Settings"
    Public Const REG_KEY_MAIN_LEFT As String = "MainLeftNET"
    Public Const REG_KEY_MAIN_TOP As String = "MainTopNET"
    Public Const REG_KEY_MAIN_WIDTH As String = "MainWidthNET"
    Public Const REG_KEY_MAIN_HEIGHT As String = "MainHeightNET"
    Public Const REG_KEY_MAIN_STATE As String = "MainWinStateNET"
    Public Const REG_KEY_MAIN_SPLIT_DIST As String = "MainSplitDist"
    Public Const REG_KEY_MAIN_SCALE_WIDTH As String = "MainScaleDimWidth"
    Public Const REG_KEY_MAIN_SCALE_HEIGHT As String = "MainScaleDimHeight"
    Public Const REG_KEY_NETDIAG_LEFT As String = "NetDiagLeft"
    Public Const REG_KEY_NETDIAG_TOP As String = "NetDiagTop"
    Public Const REG_KEY_NETDIAG_WIDTH As String = "NetDiagWidth"
    Public Const REG_KEY_NETDIAG_HEIGHT As String = "NetDiagHeight"
    Public Const REG_KEY_NETDIAG_STATE As String = "NetDiagWinState"
    Public Const REG_KEY_NETDIAG_ADDR As String = "NetDiagCustAddr"
    Public Const REG_KEY_NETDIAG_PORT As String = "NetDiagCustPort"
    Public Const REG_KEY_COMM_STATUS As String = "CommProtoStatus"
    Public Const REG_KEY_COMM_SUMMARY As String = "CommProtoSummary"
    Public Const REG_KEY_COMM_REQUIRED As String = "CommProtoRequired"
    Public Const REG_KEY_COMM_IGNORE_UNCHANGE As String = "CommProtoIgnoreUnchange"
    Public Const REG_KEY_COMM_IGNORE_INDETER As String = "CommProtoIgnoreIndeter"
    Public Const REG_KEY_ADDRESS_BOOK_PATH As String = "AddressBookPath"
    Public Const REG_KEY_ASK_TO_UNSECURE As String = "AskToUnsecureComm"
    Public Const REG_KEY_AUTO_ADD_CONTACTS As String = "AutoAddContacts"
    Public Const REG_KEY_AUTO_SECURE As String = "AutoSecureComm"
    Public Const REG_KEY_AUTO_SAVE_CSR As String = "AutoSaveCSR"
    Public Const REG_KEY_CLEAR_CSR As String = "AutoClearCSR"
    Public Const REG_KEY_CLEAR_FILTERS As String = "AutoClearFilters"
    Public Const REG_KEY_CLEAR_IGNORE As String = "AutoClearIgnoreList"
    Public Const REG_KEY_CLEAR_JOB_INFO As String = "AutoClearJobInfo"
    Public Const REG_KEY_CLEAR_NETWORKS As String = "AutoClearNetworks"
    Public Const REG_KEY_CLEAR_TOOL_SETTINGS As String = "AutoClearToolSettings"
    Public Const REG_KEY_CSR_PATH As String = "CSRPath"
    Public Const REG_KEY_DATA_UPDATE_SECS As String = "DataUpdateSecs"
    Public Const REG_KEY_FEATURE_CONFLICTS As String = "FeatureConflicts"
    Public Const REG_KEY_FILTER_SCAN_NAME As String = "FilterScanName"
    Public Const REG_KEY_FILTER_SCAN_ADDR As String = "FilterScanAddr"
    Public Const REG_KEY_FILTER_SCAN_TYPE As String = "FilterScanType"
    Public Const REG_KEY_FILTER_SCAN_ACTIVE As String = "FilterScanActive"
    Public Const REG_KEY_FILTER_DIAG_NAME As String = "FilterDiagName"
    Public Const REG_KEY_FILTER_DIAG_ADDR As String = "FilterDiagAddr"
    Public Const REG_KEY_FILTER_DIAG_TYPE As String = "FilterDiagType"
    Public Const REG_KEY_FILTER_DIAG_ACTIVE As String = "FilterDiagActive"
    Public Const REG_KEY_FIRM_KEEP_ALIVE As String = "FirmwareKeepAlive"
    Public Const REG_KEY_FIRM_PATH As String = "FirmwarePath"
    Public Const REG_KEY_FULL_SHELL As String = "UseFullShell"
    Public Const REG_KEY_HIDE_PASSWD As String = "HideBadPasswd"
    Public Const REG_KEY_JOB_EXPORT_PATH As String = "JobExportPath"
    Public Const REG_KEY_JOB_STATUS_BAR As String = "ViewJobStatusBar"
    Public Const REG_KEY_LEGACY_COMM As String = "LegacyComm"
    Public Const REG_KEY_LEGEND_STATE As String = "LegendVisible"
    Public Const REG_KEY_MRU_ENTRIES As String = "MRUEntries"
    Public Const REG_KEY_NETWORK_INTERFACE As String = "NetworkInterfaceID"
    Public Const REG_KEY_PAGE_IGNORE_DUPS As String = "PageDiagIgnoreDups"
    Public Const REG_KEY_PAGE_LOG_PATH As String = "PageLogPath"
    Public Const REG_KEY_PASSWD_REM_FLAG As String = "AskRememberPasswd"
    Public Const REG_KEY_PRINT_HEAD As String = "PrintHeader"
    Public Const REG_KEY_RECOVERY_TIMEOUT As String = "RecoveryTimeout"
    Public Const REG_KEY_RECOVERY_UNSECURE As String = "RecoveryUnsecure"
    Public Const REG_KEY_RELAY_SCHEDULE_24 As String = "RelaySchedule24Hour"
    Public Const REG_KEY_RESET_CONFIRM As String = "ResetConfirm"
    Public Const REG_KEY_SAMPLE_FILE As String = "SampleAudioFile"
    Public Const REG_KEY_SAMPLE_GROUP As String = "SampleAudioGroup"
    Public Const REG_KEY_SAMPLE_PAGE_MODE As String = "SamplePageMode"
    Public Const REG_KEY_SAMPLE_REPEAT_INTERVAL As String = "SampleRepeatInterval"
    Public Const REG_KEY_SAMPLE_TEXT_MSG As String = "SampleTextMsg"
    Public Const REG_KEY_SAMPLE_SEND_AUDIO As String = "SampleSendAudio"
    Public Const REG_KEY_SAMPLE_SEND_TEXT As String = "SampleSendText"
    Public Const REG_KEY_SCAN_CONFIRM As String = "ScanConfirm"
    Public Const REG_KEY_SCAN_CONFLICTS As String = "ScanConflicts"
    Public Const REG_KEY_SCAN_PROMPT As String = "ScanPrompt"
    Public Const REG_KEY_SCAN_PROMPT_IGNORE As String = "ScanPromptIgnore"
    Public Const REG_KEY_SEARCH_NUM_RESULTS As String = "SearchNumResults"
    Public Const REG_KEY_SECURE_COMM As String = "RequireSecureComm"
    Public Const REG_KEY_SNAP_PATH As String = "SnapshotPath"
    Public Const REG_KEY_STARTSCREEN As String = "StartScreen"
    Public Const REG_KEY_STACK As String = "WriteStack"
    Public Const REG_KEY_SUBNET_SORT As String = "SubnetSort"
    Public Const REG_KEY_TAR_DATA_UPDATES As String = "TarDataUpdates"
    Public Const REG_KEY_TIME_ADJUST_24 As String = "TimeAdjust24Hour"
    Public Const REG_KEY_TOOL_USER_ID As String = "ToolUserID"
    Public Const REG_KEY_TOOL_VERSION As String = "ToolVersion"
    Public Const REG_KEY_UPDATE_CONFIRM As String = "UpdateConfirm"
    Public Const REG_KEY_UPDATE_CONFLICTS As String = "UpdateConflicts"
    Public Const REG_KEY_VIEW_SUBNETS As String = "ViewSubnets"
    Public Const REG_KEY_VOL_SELECT_MODE As String = "VolSelectMode"
    Public Const REG_KEY_WAIT_FOR_RESET As String = "WaitForReset"
    Public Const REG_KEY_DEF_SAVE_BOXNAME As String = "DefaultSaveBoxName"
    Public Const REG_KEY_DEF_SAVE_HOSTNAME As String = "DefaultSaveHostName"
    Public Const REG_KEY_DEF_SAVE_DNS As String = "DefaultSaveDNS"
    Public Const REG_KEY_DEF_SAVE_SETUP As String = "DefaultSaveSetup"
    Public Const REG_KEY_DEF_SAVE_SECURITY As String = "DefaultSaveSecurity"

    ''' <summary>
    ''' Boolean defaults are handed to GetBoolFromReg, which turns them into "1" or "0" before the
    ''' read, so a missing entry is parsed the same way as a stored one.
    ''' </summary>
    Public Const REG_DEF_COMM_STATUS As Boolean = True
    Public Const REG_DEF_COMM_SUMMARY As Boolean = True
    Public Const REG_DEF_COMM_REQUIRED As Boolean = False
    Public Const REG_DEF_COMM_IGNORE_UNCHANGE As Boolean = False
    Public Const REG_DEF_COMM_IGNORE_INDETER As Boolean = False
    Public Const REG_DEF_ASK_TO_UNSECURE As Boolean = True
    Public Const REG_DEF_AUTO_ADD_CONTACTS As Boolean = True
    Public Const REG_DEF_AUTO_SECURE As Boolean = True
    Public Const REG_DEF_AUTO_SAVE_CSR As Boolean = True
    Public Const REG_DEF_CLEAR_CSR As Boolean = False
    Public Const REG_DEF_CLEAR_FILTERS As Boolean = True
    Public Const REG_DEF_CLEAR_IGNORE As Boolean = True
    Public Const REG_DEF_CLEAR_JOB_INFO As Boolean = False
    Public Const REG_DEF_CLEAR_NETWORKS As Boolean = False
    Public Const REG_DEF_CLEAR_TOOL_SETTINGS As Boolean = False
    ''' <summary>
    ''' The Integer defaults have no numeric accessor in this module; GetStringFromReg returns text
    ''' only.
    ''' </summary>
    Public Const REG_DEF_DATA_UPDATE_SECS As Integer = 30
    Public Const REG_DEF_FEATURE_CONFLICTS As Boolean = False
    Public Const REG_DEF_FIRM_KEEP_ALIVE As Boolean = True
    Public Const REG_DEF_FULL_SHELL As Boolean = False
    Public Const REG_DEF_HIDE_PASSWD As Boolean = False
    Public Const REG_DEF_JOB_STATUS_BAR As Boolean = True
    Public Const REG_DEF_LEGACY_COMM As Boolean = False
    Public Const REG_DEF_LEGEND_STATE As Boolean = True
    Public Const REG_DEF_PAGE_IGNORE_DUPS As Boolean = False
    Public Const REG_DEF_PASSWD_REM_FLAG As Boolean = True
    Public Const REG_DEF_RECOVERY_TIMEOUT As Integer = 10
    Public Const REG_DEF_RECOVERY_UNSECURE As Boolean = True
    Public Const REG_DEF_RESET_CONFIRM As Boolean = True
    Public Const REG_DEF_RELAY_SCHEDULE_24 As Boolean = False
    Public Const REG_DEF_SCAN_CONFIRM As Boolean = True
    Public Const REG_DEF_SCAN_CONFLICTS As Boolean = True
    Public Const REG_DEF_SCAN_PROMPT As Boolean = True
    Public Const REG_DEF_SCAN_PROMPT_IGNORE As Boolean = True
    Public Const REG_DEF_SCAN_SAVE_BASIC As Boolean = True
    Public Const REG_DEF_SCAN_SAVE_SECURITY As Boolean = False
    Public Const REG_DEF_SECURE_COMM As Boolean = False
    Public Const REG_DEF_STARTSCREEN As Boolean = True
    Public Const REG_DEF_STACK As Boolean = False
    Public Const REG_DEF_SUBNET_SORT As Integer = 1
    Public Const REG_DEF_TAR_DATA_UPDATES As Boolean = True
    Public Const REG_DEF_TIME_ADJUST_24 As Boolean = False
    Public Const REG_DEF_UPDATE_CONFIRM As Boolean = True
    Public Const REG_DEF_UPDATE_CONFLICTS As Boolean = True
    Public Const REG_DEF_VIEW_SUBNETS As Boolean = True
    Public Const REG_DEF_VOL_SELECT_MODE As Integer = 0
    Public Const REG_DEF_SAMPLE_PAGE_MODE As Integer = 0
    Public Const REG_DEF_WAIT_FOR_RESET As Boolean = True


    'Start with this function to init all of the registry values at start up, if necessary
    Public Function InitRegistryValues() As Boolean

        ' RetValue is set True once the Try begins, and any failing step below clears it.
        Dim RetValue As Boolean = False
        ' TmpNum receives the HadErrors flag from GetStringFromReg, not a number.
        Dim TmpNum As Boolean = False
        Dim RetStr As String = ""

        Try
            RetValue = True
            ' Reads the previously stored version with an empty default, so an empty RetStr means
            ' no version entry was found, or one that was blank after trimming.
            RetStr = GetStringFromReg(REG_KEY_TOOL_VERSION, "", TmpNum)

            'Save the current version; if no version was stored yet, save the default scan prompt value.
            If TmpNum Then
                ' If the read failed, nothing is written, so a broken store is not overwritten
                ' with a fresh version.
                RetValue = False
            ElseIf Not SaveStringToReg(REG_KEY_TOOL_VERSION, My.Application.Info.Version.ToString) Then
                RetValue = False
            ElseIf (Len(RetStr) = 0) AndAlso (Not SaveBoolToReg(REG_KEY_SCAN_PROMPT, REG_DEF_SCAN_PROMPT)) Then
                RetValue = False
            End If
            ' This loads on every call, whatever the version steps returned. The two-argument
            ' GetBoolFromReg catches its own errors, so it falls back to REG_DEF_SECURE_COMM
            ' instead of throwing.
            USE_SECURE_COMM = GetBoolFromReg(REG_KEY_SECURE_COMM, REG_DEF_SECURE_COMM)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Any unexpected exception in the sequence reports failure to the startup caller.
            RetValue = False
        End Try

        Return RetValue

    End Function


    'Get a boolean value from the registry
    Public Function GetBoolFromReg(ByVal KeyName As String, ByVal DefaultVal As Boolean) As Boolean

        Dim RetValue As Boolean = False
        Dim TmpNum As Boolean = False

        Try
            ' Delegates to the three-argument overload and discards its error flag. The Catch here
            ' is only a second guard, since that overload already returns DefaultVal on failure.
            RetValue = GetBoolFromReg(KeyName, DefaultVal, TmpNum)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetValue = DefaultVal
        End Try

        Return RetValue

    End Function

    'Get a boolean value from the registry
    Public Function GetBoolFromReg(ByVal KeyName As String, ByVal DefaultVal As Boolean, _
            ByRef HadErrors As Boolean) As Boolean

        Dim RetValue As Boolean

        Try
            ' HadErrors is ByRef, so it is cleared first to keep a caller's earlier value from
            ' surviving a successful read.
            HadErrors = False

            ' The default is encoded exactly as SaveBoolToReg stores values, so the parse below
            ' treats a missing entry and a stored one alike.
            Dim DefStr As String = "0"
            If DefaultVal Then DefStr = "1"

            ' Val parses the leading number of the trimmed text, and only a result of exactly 1
            ' counts as True. For example "1" and " 1 " give True, "1.0" gives 1 and so True,
            ' while "2" gives 2 and "True" gives 0, both False.
            RetValue = (Val(Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefStr))) = 1)

        Catch ex As Exception
            ' On failure the flag is set and DefaultVal is returned as given.
            HadErrors = True
            Trace.WriteLine(ex.ToString)
            RetValue = DefaultVal
        End Try

        Return RetValue

    End Function


    Public Function GetStringFromReg(ByVal KeyName As String, ByVal DefaultStr As String) As String

        Dim RetStr As String

        Try
            ' GetSetting returns DefaultStr when the entry is missing, and that result is trimmed
            ' too. Only the Catch path returns DefaultStr untrimmed.
            RetStr = Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefaultStr))

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetStr = DefaultStr
        End Try

        Return RetStr

    End Function


    ''' <summary>
    ''' Same read as the two-argument overload, but it also reports through HadErrors whether an
    ''' exception occurred. InitRegistryValues relies on this to tell a failed read from an empty
    ''' value.
    ''' </summary>
    Public Function GetStringFromReg(ByVal KeyName As String, ByVal DefaultStr As String, _
            ByRef HadErrors As Boolean) As String

        Dim RetStr As String

        Try
            ' Cleared up front because the flag is ByRef and may hold a stale True from the
            ' caller.
            HadErrors = False
            RetStr = Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefaultStr))

        Catch ex As Exception
            ' An empty or missing entry is not an error here; only an exception sets the flag.
            HadErrors = True
            Trace.WriteLine(ex.ToString)
            RetStr = DefaultStr
        End Try

        Return RetStr

    End Function


    'Return a path or an empty string if something is wrong
    Public Function GetFilePathFromReg(ByVal PathKey As String, ByVal DefaultPath As String) As String

        ' The work has two stages: first validate the stored path, then fall back to DefaultPath.
        ' Each stage has its own Try so a failure in the first still allows the fallback.
        Dim TmpPath As String = ""
        Dim RetValue As String

        Try
            ' The empty default makes a missing entry and a blank stored value look the same, and
            ' both lead to the fallback.
            TmpPath = Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, PathKey, ""))
            If Len(TmpPath) > 0 Then
                ' A stored path is kept only if that directory exists right now. Otherwise it is
                ' discarded, for example after the folder was deleted.
                If Directory.Exists(TmpPath) = True Then
                    TmpPath = FileControl.FixPath(TmpPath)
                Else
                    TmpPath = ""
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            TmpPath = ""
        End Try

        Try
            ' The fallback runs only when no usable stored path remains and a default was
            ' supplied. With both empty the result is "". The default is not written back to the
            ' registry, so the next call repeats this check.
            If (Len(TmpPath) = 0 And Len(DefaultPath) > 0) Then
                TmpPath = FileControl.FixPath(DefaultPath)
                ' The default is returned only if FileControl.EnsurePathExists reports True;
                ' otherwise the caller gets "" and should treat the path as unusable.
                If FileControl.EnsurePathExists(TmpPath) Then
                    RetValue = TmpPath
                Else
                    RetValue = ""
                End If
            Else
                ' This branch returns the validated stored path. It also returns "" when both the
                ' stored path and DefaultPath are empty.
                RetValue = TmpPath
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetValue = ""
        End Try

        Return RetValue

    End Function


    Public Function SaveBoolToReg(ByVal KeyName As String, ByVal ItemValue As Boolean) As Boolean

        Dim RetValue As Boolean

        Try
            ' Uses the same "1"/"0" encoding that GetBoolFromReg parses with Val.
            Dim TmpStr As String = "0"
            If ItemValue Then TmpStr = "1"

            ' SaveSetting creates the entry if it is missing and overwrites it if it exists.
            SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, TmpStr)
            RetValue = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetValue = False
        End Try

        Return RetValue

    End Function


    Public Function SaveStringToReg(ByVal KeyName As String, ByVal ItemStr As String) As Boolean

        Dim RetValue As Boolean

        Try
            ' The string is stored untrimmed, but the readers trim it, so surrounding spaces do
            ' not survive a round trip.
            SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, ItemStr)
            RetValue = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetValue = False
        End Try

        Return RetValue

    End Function

    'If a file name is passed in, this path of the file will be saved to the reg
    Public Function SaveFilePathToReg(ByVal PathKey As String, ByVal FileName As String) As Boolean

        Dim RetValue As Boolean

        Try
            ' An empty FileName writes nothing and still returns True, so True only means no
            ' exception occurred.
            If Len(FileName) > 0 Then
                Dim TmpStr As String
                ' InStrRev is 1-based and returns 0 when there is no backslash. Only a backslash
                ' counts as a separator, so a name such as "dir/file" saves nothing.
                Dim TmpLoc As Integer = InStrRev(FileName, "\")

                If TmpLoc > 0 Then
                    ' Mid$ keeps everything up to and including the last backslash. For
                    ' "C:\Data\job.csv", TmpLoc is 8 and the saved value is "C:\Data\".
                    ' GetFilePathFromReg later accepts it only if that directory still exists.
                    TmpStr = Mid$(FileName, 1, TmpLoc)
                    SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, PathKey, TmpStr)
                End If
            End If

            ' Reached also when no backslash was found and nothing was saved.
            RetValue = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetValue = False
        End Try

        Return RetValue

    End Function

End Module
