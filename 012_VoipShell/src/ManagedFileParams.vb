''' <summary>
''' Command of a managed-file script on the device.
''' </summary>
Public Enum ManagedFileCmds
    Undefined
    UPLOAD
End Enum

''' <summary>
''' Result code of a managed-file script: the exit status of the script.
''' </summary>
Public Enum ManagedFileCodes
    NONE
    UPLOAD_FAILED
End Enum

''' <summary>
''' Values for one run of a managed-file script (certificates and other managed files).
''' </summary>
Public Class ManagedFileParams

    'DeviceEnums.ManagedFileTypes value of the file
    Public Property ManagedFileType As Integer = 0
    Public Property CmdType As ManagedFileCmds = ManagedFileCmds.Undefined
    'Script on the device that handles the file
    Public Property Script As String = ""
    'Name the file is kept under on the device
    Public Property DestFile As String = ""
    'Local file sent to the device
    Public Property LocalFile As String = ""
    'Device folder and file name of the uploaded copy
    Public Property UploadPath As String = ""
    Public Property UploadFile As String = ""
    Public Property ResultCode As ManagedFileCodes = ManagedFileCodes.NONE

End Class
