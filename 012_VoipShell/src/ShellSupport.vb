''' <summary>
''' Names and descriptions shared by the shell, the file clients and the protocol tests.
''' </summary>
Public Module ShellSupport

    ''' <summary>
    ''' Protocols a device can be reached with. Insecure and Secure are the two connection choices of
    ''' the file transfers: Insecure is plain FTP on port 21 (Telnet for the shell), Secure is SCP
    ''' over SSH on port 22. SecureFTP is SFTP, TcpFTP the device's own TCP file protocol.
    ''' </summary>
    Public Enum ShellProtocols
        Undefined
        None
        FTP
        SFTP
        SCP
        SSH
        SSH2
        Telnet
        TcpFTP
        SecureFTP
        Secure
        Insecure
    End Enum

    'Default ports of the device services
    Friend Const FTP_PORT As Integer = 21
    Friend Const SSH_PORT As Integer = 22
    Friend Const TELNET_PORT As Integer = 23
    Friend Const TCP_FTP_PORT As Integer = 4120

    ''' <summary>
    ''' Short text for a protocol, as shown in logs and on the forms.
    ''' </summary>
    Public Function GetProtocolDesc(ByVal Protocol As ShellProtocols) As String

        Select Case Protocol
            Case ShellProtocols.FTP, ShellProtocols.Insecure
                Return "FTP"
            Case ShellProtocols.SFTP, ShellProtocols.SecureFTP
                Return "SFTP"
            Case ShellProtocols.SCP, ShellProtocols.Secure
                Return "SCP"
            Case ShellProtocols.SSH
                Return "SSH"
            Case ShellProtocols.SSH2
                Return "SSH2"
            Case ShellProtocols.Telnet
                Return "Telnet"
            Case ShellProtocols.TcpFTP
                Return "TCP FTP"
            Case ShellProtocols.None
                Return "None"
            Case Else
                Return "Undefined"
        End Select

    End Function

End Module

''' <summary>
''' Outcome of a connect and login attempt. Failed means the device answered and refused the
''' password; TimeOut means no session could be opened at all (no answer, refused port or timeout).
''' </summary>
Public Enum ConnectResults
    Undefined
    Okay
    Failed
    TimeOut
End Enum
