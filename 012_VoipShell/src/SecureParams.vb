''' <summary>
''' Security choices for one device: whether to connect securely (SSH/SCP) and whether the other
''' protocol may be tried when the chosen one does not answer.
''' </summary>
Public Class SecureParams

    'Connect over SSH/SCP rather than FTP/Telnet
    Public Property UseSecure As Boolean = False
    'An unsecure connection may be tried when a secure one fails
    Public Property CheckNormal As Boolean = False
    'A secure connection may be tried when an unsecure one fails
    Public Property CheckSecure As Boolean = False
    'Ask the user before a secure device is reached unsecurely
    Public Property AskToUnsecure As Boolean = False

    Public Function Clone() As SecureParams
        Return DirectCast(Me.MemberwiseClone(), SecureParams)
    End Function

End Class
