''' <summary>
''' Connection values for one of the file clients. Timeouts are in milliseconds.
''' </summary>
Public Class ClientSettings

    Public Property IPAddr As String = ""
    Public Property Port As Integer = 0
    Public Property Protocol As ShellProtocols = ShellProtocols.Undefined
    Public Property UserName As String = ""
    Public Property Password As String = ""
    Public Property ConnectTimeout As Integer = 10000
    Public Property CommandTimeout As Integer = 5000
    'FTP data connections are opened by the device (active) instead of by us (passive)
    Public Property ActiveMode As Boolean = False
    'FTP transfers in ASCII instead of binary
    Public Property AsciiMode As Boolean = False
    'Folder that relative local paths are taken from
    Public Property LocalDirectory As String = ""
    Public Property Token As CancellationToken = Nothing

End Class
