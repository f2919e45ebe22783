''' <summary>
''' Owner and key of the FTP component licence, passed on as given.
''' </summary>
Public Class LicenseInfo

    Public Property LicenseOwner As String = ""
    Public Property LicenseKey As String = ""

    Public Sub New(ByVal Owner As String, ByVal Key As String)
        LicenseOwner = Owner
        LicenseKey = Key
    End Sub

End Class
