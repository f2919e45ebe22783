' Works out where the converter's files live and which database file names count as the
' application's own, and keeps them in public fields that other modules read. InitApplicationPaths
' must run first: it fills the folder fields and the current and legacy database paths, and
' IsReservedDatabase compares against those fields. CURRENT_DATA_PROVIDER decides whether the
' current names are the SQLite or the Access ones. The OLD_ names are always the Access ones.
' InitDBPassword fills DB_PASSWD separately through clsSimpleCrypto.
Imports Nortavio.Common
Friend Module VoipShared

#Region "Enumerations"
    Public Enum DBFileTypes
        None
        Legacy
        Current
    End Enum
#End Region

#Region "Private"
    ''' <summary>
    ''' SQLite names are used only when SQLite is the active provider. The default template sits in
    ''' the application folder, and the system and backup files sit in the data folder.
    ''' </summary>
    Private Const SQLITE_DEFAULT_DATABASE As String = "VIP102B_Default.db"
    Private Const SQLITE_SYSTEM_DATABASE As String = "VIP102B_System.db"
    Private Const SQLITE_DEBUG_DATABASE As String = "VIP102B_DEBUG.db"
    Private Const SQLITE_BACKUP_DATABASE As String = "AutoBackup.db"

    ''' <summary>
    ''' Access names serve two purposes: they are the current names when Access is the provider, and
    ''' they are always the OLD_ names.
    ''' </summary>
    Private Const ACCESS_DEFAULT_DATABASE As String = "VIP102BDefault.mdb"
    Private Const ACCESS_SYSTEM_DATABASE As String = "VIP102Sys.mdb"
    Private Const ACCESS_DEBUG_DATABASE As String = "VIP102SysDEBUG.mdb"
    Private Const ACCESS_BACKUP_DATABASE As String = "AutoBackup.mdb"
    Private Const ACCESS_CONVERT_DATABASE As String = "VIP102SysOLD.mdb"
#End Region

#Region "Shared/Global Constants"
    Public Const ALLOW_SECURITY As Boolean = False

    ''' <summary>
    ''' Passed by InitializeLogFile in modCommand as the size limit and file count for the rotating
    ''' log stream.
    ''' </summary>
    Public Const MAX_LOG_FILE_COUNT As Integer = 10
    Public Const MAX_LOG_FILE_LENGTH As Long = 2000000    '2,000,000 bytes = ~ 2 MB

#End Region

#Region "Shared/Global Variables"
    ''' <summary>
    ''' All of these stay empty until InitApplicationPaths and InitDBPassword run. Until then
    ''' IsReservedDatabase never matches a non-empty name.
    ''' </summary>
    Public DB_PASSWD As String = ""
    Public PATH_APP As String = ""
    Public PATH_DATA As String = ""
    Public PATH_DOCS As String = ""

    Public DEFAULT_DB As String = ""
    Public SYSTEM_DB As String = ""
    Public BACKUP_DB As String = ""

    Public OLD_DEFAULT_DB As String = ""
    Public OLD_SYSTEM_DB As String = ""
    Public OLD_BACKUP_DB As String = ""
    Public OLD_CONVERT_DB As String = ""
#End Region

#Region "Shared Subroutines"
    ''' <summary>
    ''' Returns False if the provider is unsupported or anything throws. Fields assigned before that
    ''' point keep their new values. CreatePaths only matters on the non-legacy branch, and only for
    ''' the data folder.
    ''' </summary>
    Public Function InitApplicationPaths(ByVal CreatePaths As Boolean) As Boolean
        Dim ReturnValue As Boolean
        Try
            Const WINNT5 As Integer = 5
            Const WINNT6 As Integer = 6

            ReturnValue = True

            'PATH_APP will be the application path
            PATH_APP = FileControl.FixPath(My.Application.Info.DirectoryPath)

            'Defaults are those from the previous version1.10.11
            PATH_DOCS = FileControl.FixPath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments))
            PATH_DOCS = IO.Path.Combine(PATH_DOCS, "Nortavio\VIP-102\") 'Leave it as is

            'Platform dependent path
            Select Case System.Environment.OSVersion.Platform
                ' On the old 9x-family platforms, data stays beside the executable and no folder
                ' is created.
                Case PlatformID.Win32S,
                     PlatformID.Win32Windows
                    'At this point, we do not support these older OSes. Still in here for reference
                    PATH_DATA = PATH_APP

                ' Every other platform uses a fixed subfolder of the per-user local application
                ' data folder.
                Case Else
                    'we want to see if we are Vista, Win7, OR Win10+
                    'Vista = platform "5", Win7 = platform "6" etc
                    PATH_DATA = FileControl.FixPath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData))
                    PATH_DATA = IO.Path.Combine(PATH_DATA, "Nortavio\VIP-102B\") '<--change this to be different for new version

                    ' CreateDirectory also creates any missing parent folders.
                    If CreatePaths Then
                        If Not IO.Directory.Exists(PATH_DATA) Then
                            IO.Directory.CreateDirectory(PATH_DATA)
                        End If
                    End If

            End Select

            'create the default database names here
            'for the data path, add an old and new name, so we can test whether
            'we have transistioned to sqlite from access
            OLD_SYSTEM_DB = IO.Path.Combine(PATH_DATA, ACCESS_SYSTEM_DATABASE)
            ' An unknown provider marks failure but does not stop the method, so the OLD_ paths
            ' below are still filled.
            Select Case VoipDataAccess.DataCommon.CURRENT_DATA_PROVIDER
                Case VoipDataAccess.DataCommon.DataProviders.MSAccess
                    SYSTEM_DB = IO.Path.Combine(PATH_DATA, ACCESS_SYSTEM_DATABASE)

                Case VoipDataAccess.DataCommon.DataProviders.SQLite
                    SYSTEM_DB = IO.Path.Combine(PATH_DATA, SQLITE_SYSTEM_DATABASE)

                Case Else
                    ReturnValue = False

            End Select

            ' The default template is read from the install folder, while the backup is written to
            ' the per-user data folder.
            Select Case VoipDataAccess.DataCommon.CURRENT_DATA_PROVIDER
                Case VoipDataAccess.DataCommon.DataProviders.MSAccess
                    DEFAULT_DB = IO.Path.Combine(PATH_APP, ACCESS_DEFAULT_DATABASE)
                    BACKUP_DB = IO.Path.Combine(PATH_DATA, ACCESS_BACKUP_DATABASE)
                Case VoipDataAccess.DataCommon.DataProviders.SQLite
                    DEFAULT_DB = IO.Path.Combine(PATH_APP, SQLITE_DEFAULT_DATABASE)
                    BACKUP_DB = IO.Path.Combine(PATH_DATA, SQLITE_BACKUP_DATABASE)
                Case Else
                    ReturnValue = False
            End Select

            ' These ignore the provider. When Access is active, OLD_DEFAULT_DB therefore equals
            ' DEFAULT_DB, and OLD_BACKUP_DB equals BACKUP_DB.
            OLD_DEFAULT_DB = IO.Path.Combine(PATH_APP, ACCESS_DEFAULT_DATABASE)
            OLD_BACKUP_DB = IO.Path.Combine(PATH_DATA, ACCESS_BACKUP_DATABASE)
            OLD_CONVERT_DB = IO.Path.Combine(PATH_DATA, ACCESS_CONVERT_DATABASE)

        Catch ex As Exception
            ' The exception text goes to the Trace listeners, which may still be the defaults if
            ' logging is not set up yet.
            ReturnValue = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns False if decoding throws, for example on input that is not valid Base64. In that
    ''' case DB_PASSWD keeps its previous value.
    ''' </summary>
    Public Function InitDBPassword() As Boolean
        Dim ReturnValue As Boolean
        Try
            Dim Crypto As New clsSimpleCrypto
            DB_PASSWD = Crypto.Decrypt("")
            ReturnValue = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReturnValue = False
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Passes ForLoad = False, so the backup and convert names also count as reserved.
    ''' </summary>
    Public Function IsReservedDatabase(ByVal FileName As String) As Boolean
        Return IsReservedDatabase(FileName, False)
    End Function

    ''' <summary>
    ''' The name is trimmed and then compared with the stored full paths as plain strings, with no
    ''' path normalisation, so callers must pass full paths. Nothing, empty or all-blank input gives
    ''' False. With ForLoad = True, only the default and system names (current and old) are
    ''' reserved.
    ''' </summary>
    Public Function IsReservedDatabase(ByVal FileName As String, ByVal ForLoad As Boolean) As Boolean
        If FileName IsNot Nothing Then
            Dim DBFile As String = FileName.Trim
            If DBFile.Length > 0 Then
                ' For example, with SQLite active, the application folder plus VIP102B_Default.db
                ' matches here. A name that matches nothing falls through and returns the default
                ' False.
                If DBFile = DEFAULT_DB Or DBFile = SYSTEM_DB Or DBFile = OLD_DEFAULT_DB Or DBFile = OLD_SYSTEM_DB Then
                    Return True
                ElseIf Not ForLoad AndAlso (DBFile = BACKUP_DB Or DBFile = OLD_BACKUP_DB Or DBFile = OLD_CONVERT_DB) Then
                    Return True
                End If
            End If
        End If
    End Function

#End Region
End Module
