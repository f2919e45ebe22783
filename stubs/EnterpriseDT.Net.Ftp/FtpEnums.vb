' Stand-in for the third-party EnterpriseDT.Net.Ftp component (no registry serves it).
' The enumerations 009's job export (Contacts/JobExporter.vb, JobUploadSettings.vb) uses. The numbers
' are the ones stored in job upload settings files ("protocol=", "connectmode="), and JobExporter
' names protocol 6 (SCP) by its number.

Namespace EnterpriseDT.Net.Ftp

    Public Enum FTPTransferType
        ASCII = 1
        BINARY = 2
    End Enum

    Public Enum FTPConnectMode
        ACTIVE = 1
        PASV = 2
    End Enum

    Public Enum FileTransferProtocol
        FTP = 0
        SFTP = 3
        SCP = 6
    End Enum

    Public Enum SecureFTPServerValidationType
        'No check of the server's certificate or host key
        None = 0
    End Enum

End Namespace
