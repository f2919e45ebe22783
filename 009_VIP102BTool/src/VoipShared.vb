' Builds the application's folder and database paths into shared module fields and answers whether
' a given file is one of those reserved databases. InitApplicationPaths must run first: until then
' every path field is empty, so IsReservedDatabase matches nothing. Current database names come
' from the provider branch chosen in InitApplicationPaths, while the OLD_ fields always hold the
' Access file names so older files are still recognised. InitDBPassword separately fills DB_PASSWD
' through clsSimpleCrypto.
Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataCommon
Imports Nortavio.Common

Module VoipShared

    Public Const ALLOW_SECURITY As Boolean = False

    Public Enum DBFileTypes
        None = 0
        Legacy = 1
        Current = 2
    End Enum

    Private Const SQLITE_DEFAULT_DATABASE As String = "VIP102B_Default.db"
    Private Const SQLITE_SYSTEM_DATABASE As String = "VIP102B_System.db"
    Private Const SQLITE_DEBUG_DATABASE As String = "VIP102B_DEBUG.db"
    Private Const SQLITE_BACKUP_DATABASE As String = "AutoBackup.db"

    Private Const ACCESS_DEFAULT_DATABASE As String = "VIP102BDefault.mdb"
    Private Const ACCESS_SYSTEM_DATABASE As String = "VIP102Sys.mdb"
    Private Const ACCESS_DEBUG_DATABASE As String = "VIP102SysDEBUG.mdb"
    Private Const ACCESS_BACKUP_DATABASE As String = "AutoBackup.mdb"
    Private Const ACCESS_CONVERT_DATABASE As String = "VIP102SysOLD.mdb"

    ''' <summary>
    ''' Filled by InitDBPassword; if decryption throws, it keeps its previous value.
    ''' </summary>
    Public DB_PASSWD As String = ""
    Public PATH_APP As String = ""
    Public PATH_DATA As String = ""
    Public PATH_DOCS As String = ""
    Public DEFAULT_DB As String = ""
    Public SYSTEM_DB As String = ""
    Public BACKUP_DB As String = ""

    ''' <summary>
    ''' These point at the Access file names whichever provider supplies the current names, so a
    ''' file in the older format is still treated as reserved.
    ''' </summary>
    Public OLD_DEFAULT_DB As String = ""
    Public OLD_SYSTEM_DB As String = ""
    Public OLD_BACKUP_DB As String = ""
    Public OLD_CONVERT_DB As String = ""

    Public Const MAX_LOG_FILE_COUNT As Integer = 10
    Public Const MAX_LOG_FILE_LENGTH As Long = 2000000

    ''' <summary>
    ''' Returns False if any step throws or if no provider branch sets the names; paths assigned
    ''' before the failure stay set. CreatePaths only matters on the per-user data branch, where the
    ''' folder is created if missing.
    ''' </summary>
    Public Function InitApplicationPaths(ByVal CreatePaths As Boolean) As Boolean
        Try
            Dim IsSuccess As Boolean = True

            PATH_APP = FileControl.FixPath(My.Application.Info.DirectoryPath)
            PATH_DOCS = FileControl.FixPath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments))
            PATH_DOCS = Path.Combine(PATH_DOCS, "Nortavio\VIP-102\")

            ' Win32Windows and Win32S keep data beside the executable; every other platform stores
            ' it in a fixed subfolder of the user's local application data.
            Select Case System.Environment.OSVersion.Platform
                Case PlatformID.Win32Windows, PlatformID.Win32S
                    PATH_DATA = PATH_APP
                Case Else
                    PATH_DATA = FileControl.FixPath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData))
                    PATH_DATA = Path.Combine(PATH_DATA, "Nortavio\VIP-102B\")
                    If (CreatePaths) Then
                        If (Not Directory.Exists(PATH_DATA)) Then
                            Directory.CreateDirectory(PATH_DATA)
                        End If
                    End If
            End Select

            OLD_SYSTEM_DB = Path.Combine(PATH_DATA, ACCESS_SYSTEM_DATABASE)

            ' The selector is the constant DataProviders.SQLite, so this and the next Select take
            ' the SQLite branch; the Access and Else branches run only if the selector changes.
            Select Case DataProviders.SQLite
                Case DataProviders.MSAccess
                    SYSTEM_DB = Path.Combine(PATH_DATA, ACCESS_SYSTEM_DATABASE)
                Case DataProviders.SQLite
                    SYSTEM_DB = Path.Combine(PATH_DATA, SQLITE_SYSTEM_DATABASE)
                Case Else
                    IsSuccess = False
            End Select

            Select Case DataProviders.SQLite
                Case DataProviders.MSAccess
                    DEFAULT_DB = Path.Combine(PATH_APP, ACCESS_DEFAULT_DATABASE)
                    BACKUP_DB = Path.Combine(PATH_DATA, ACCESS_BACKUP_DATABASE)
                Case DataProviders.SQLite
                    DEFAULT_DB = Path.Combine(PATH_APP, SQLITE_DEFAULT_DATABASE)
                    BACKUP_DB = Path.Combine(PATH_DATA, SQLITE_BACKUP_DATABASE)
                Case Else
                    IsSuccess = False
            End Select

            OLD_DEFAULT_DB = Path.Combine(PATH_APP, ACCESS_DEFAULT_DATABASE)
            OLD_BACKUP_DB = Path.Combine(PATH_DATA, ACCESS_BACKUP_DATABASE)
            OLD_CONVERT_DB = Path.Combine(PATH_DATA, ACCESS_CONVERT_DATABASE)

            Return IsSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function InitDBPassword() As Boolean
        Try
            DB_PASSWD = New clsSimpleCrypto().Decrypt("")
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function IsReservedDatabase(ByVal FileName As String) As Boolean
        Return IsReservedDatabase(FileName, False)
    End Function

    ''' <summary>
    ''' The trimmed name is compared exactly with the stored full paths, so a relative path or
    ''' another spelling of the same file does not match. ForLoad True removes the backup and
    ''' conversion files from the reserved set: BACKUP_DB gives False with ForLoad True and True
    ''' with ForLoad False. The default and system databases, current and old, are reserved either
    ''' way.
    ''' </summary>
    Public Function IsReservedDatabase(ByVal FileName As String, ByVal ForLoad As Boolean) As Boolean
        ' A blank name is never reserved, which also stops an empty path field from matching
        ' before InitApplicationPaths has run.
        If (FileName Is Nothing) Then
            Return False
        End If
        Dim sPath As String = FileName.Trim
        If (sPath.Length <= 0) Then
            Return False
        End If
        If (sPath = DEFAULT_DB) Or (sPath = SYSTEM_DB) Then
            Return True
        ElseIf (sPath = OLD_DEFAULT_DB) Or (sPath = OLD_SYSTEM_DB) Then
            Return True
        ElseIf (Not ForLoad) Then
            If (sPath = BACKUP_DB) Or (sPath = OLD_BACKUP_DB) Or (sPath = OLD_CONVERT_DB) Then
                Return True
            End If
        End If
        Return False
    End Function

End Module
