''' <summary>
''' Outcome of a shell command or file transfer with a device.
''' </summary>
Public Class ShellResult

    Public Property Success As Boolean = False
    'The device refused every password given
    Public Property BadPasswd As Boolean = False
    'The password the device accepted
    Public Property PasswdUsed As String = ""
    Public Property ErrorMsg As String = ""
    'A login to the device succeeded
    Public Property Connected As Boolean = False
    'A secure device could only be reached unsecurely and the user must be asked first
    Public Property RequestUnsecure As Boolean = False
    'The connection was switched from unsecure to secure
    Public Property AutoSecured As Boolean = False
    'The connection was switched from secure to unsecure
    Public Property AutoUnsecured As Boolean = False

    Public ReadOnly Property HasMessage As Boolean
        Get
            Return Not String.IsNullOrEmpty(ErrorMsg)
        End Get
    End Property

    ''' <summary>
    ''' True when the connection switched its security during the command.
    ''' </summary>
    Public ReadOnly Property SecurityChanged As Boolean
        Get
            Return AutoSecured Or AutoUnsecured
        End Get
    End Property

    ''' <summary>
    ''' A switch of security may be kept only when the device was reached and no unsecure
    ''' connection is waiting for the user's approval.
    ''' </summary>
    Public Overridable ReadOnly Property ValidAutoSecurity As Boolean
        Get
            Return Connected And Not RequestUnsecure
        End Get
    End Property

    ''' <summary>
    ''' Puts every value back to its value from New().
    ''' </summary>
    Public Overridable Sub Reset()
        Success = False
        BadPasswd = False
        PasswdUsed = ""
        ErrorMsg = ""
        Connected = False
        RequestUnsecure = False
        AutoSecured = False
        AutoUnsecured = False
    End Sub

End Class
