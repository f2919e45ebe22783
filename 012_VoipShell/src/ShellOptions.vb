''' <summary>
''' Program-wide choices for device communication, read from the program's settings.
''' </summary>
Public Class ShellOptions

    'SCP transfers go through the EdtFileClient instead of the ScpFileClient
    Public Property UseLegacyComm As Boolean = False
    'SSH commands run in an interactive shell (with a terminal) instead of a command channel
    Public Property UseFullShell As Boolean = False

    Public Function Clone() As ShellOptions
        Return DirectCast(Me.MemberwiseClone(), ShellOptions)
    End Function

End Class
