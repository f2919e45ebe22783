Friend Class FirmResultParams
    ''======================================
    'This class lets us track and return the results of checking for improper
    'scripts in the upgrade process.
    ''======================================
    Public Property RemoteFile As String = ""
    Public Property HasBadTag As Boolean = False
    Public Property BadTagValue As String = ""
    Public Property HasBadScript As Boolean = False
    Public Property UpgradeScript As String = ""

    Public Sub New()
    End Sub

End Class
