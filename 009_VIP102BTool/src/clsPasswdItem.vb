''' <summary>
''' One password to try when logging in to a device (clsBoxFTP tries them in list order).
''' IsDefault tells that it is a factory default password, so a login with it is recorded as such.
''' </summary>
Friend Class clsPasswdItem

    Public Sub New(ByVal PasswdStr As String, ByVal DefaultFlag As Boolean)
        Passwd = PasswdStr
        IsDefault = DefaultFlag
    End Sub

    Public Property Passwd As String = ""
    Public Property IsDefault As Boolean = False

End Class
