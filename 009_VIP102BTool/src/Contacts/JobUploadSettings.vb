' Holds the server connection settings for job uploads. Each validated setter ignores a rejected
' value and keeps the previous one, so the defaults below stay in force until a valid value is
' set. ValidSettingsFile checks the tag, ValidSettingsRev checks the revision, and
' HasRequiredSettings checks that the address, user name and password are all present.
Imports EnterpriseDT.Net.Ftp

Namespace Contacts
Class JobUploadSettings
    ''' <summary>
    ''' ValidSettingsRev accepts this revision or any later one: a FileRev of 1 fails, while 2 or 3
    ''' passes.
    ''' </summary>
    Private Const FILE_REV = 2
   
    ''' <summary>
    ''' The Tag is a way to verify the validity of the file.
    '''  This is a sanity check to see if the file is for this device.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const FILE_TAG = "VIP102BJobUploadSettings"


    Private Const MIN_CONNECT_TIMEOUT = 1
    ''' <summary>
    ''' These bounds are used only by the ConnectTimeout setter, which drops any value outside 1 to
    ''' 120000.
    ''' </summary>
    Private Const MAX_CONNECT_TIMEOUT = 120000
    Public Const DEFAULT_PORT = 22
    Public Const DEFAULT_CONNECT_TIMEOUT = 30000
    Public Const DEFAULT_MODE As FTPConnectMode = FTPConnectMode.PASV
    Public Const DEFAULT_PROTOCOL As FileTransferProtocol = FileTransferProtocol.SFTP

    Private m_ServerPort As Integer = DEFAULT_PORT
    Private m_ConnectTimeout As Integer = DEFAULT_CONNECT_TIMEOUT
    Private m_ConnectMode As FTPConnectMode = DEFAULT_MODE
    Private m_Protocol As FileTransferProtocol = DEFAULT_PROTOCOL

    Public Sub New()
        ' A fresh instance has FileRev 0 and an empty tag, so it fails both ValidSettingsRev and
        ' ValidSettingsFile until those are assigned. The empty strings also keep the Length
        ' checks in HasRequiredSettings from failing on Nothing.
        FileRev = 0
        FileTag = ""
        ServerAddress = ""
        UserName = ""
        Password = ""
        WorkingDir = ""
    End Sub
    Public Property FileRev As Integer

    Public Property FileTag As String
    Public Property ServerAddress As String
    Public Property UserName As String
    Public Property Password As String
    Public Property WorkingDir As String
    Public Property ServerPort As Integer
        Get
            Return m_ServerPort
        End Get
        Set(ByVal Value As Integer)
            ' A value outside the range is ignored rather than clamped, so setting 0 leaves the
            ' port at 22.
            If Value >= 1 And Value <= PORT_MAX Then
                m_ServerPort = Value
            End If
        End Set
    End Property

    Public Property ConnectTimeout As Integer
        Get
            Return m_ConnectTimeout
        End Get
        Set(ByVal value As Integer)
            If value >= MIN_CONNECT_TIMEOUT And value <= MAX_CONNECT_TIMEOUT Then
                m_ConnectTimeout = value
            End If
        End Set
    End Property

    Public Property ConnectMode As FTPConnectMode
        Get
            Return m_ConnectMode
        End Get
        Set(ByVal value As FTPConnectMode)
            ' Only these two modes are stored; any other FTPConnectMode value is ignored.
            If value = FTPConnectMode.PASV Or value = FTPConnectMode.ACTIVE Then
                m_ConnectMode = value
            End If
        End Set
    End Property

    Public Property Protocol As FileTransferProtocol
        Get
            Return m_Protocol
        End Get
        Set(ByVal value As FileTransferProtocol)
            ' Integers cast to the enum that match no named member are rejected here.
            If [Enum].IsDefined(GetType(FileTransferProtocol), value) Then
                m_Protocol = value
            End If
        End Set
    End Property

    Public Function HasRequiredSettings() As Boolean
        Try
            HasRequiredSettings = True

            ' If any of these strings was set to Nothing, Length throws and the catch returns
            ' False.
            If ServerAddress.Length = 0 Then
                HasRequiredSettings = False
            ElseIf UserName.Length = 0 Then
                HasRequiredSettings = False
            ElseIf Password.Length = 0 Then
                HasRequiredSettings = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            HasRequiredSettings = False
        End Try
    End Function

    Public Function ValidSettingsFile() As Boolean
        Try
            ValidSettingsFile = False

            ' StrComp returns 0 only on a match, and it treats Nothing as an empty string, so a
            ' missing tag yields False.
            If StrComp(FileTag, FILE_TAG) = 0 Then
                ValidSettingsFile = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ValidSettingsFile
        End Try
    End Function

    Public Function ValidSettingsRev() As Boolean
        Try
            ValidSettingsRev = False

            If FileRev >= FILE_REV Then
                ValidSettingsRev = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ValidSettingsRev
        End Try
    End Function

End Class

End Namespace
