Imports VoipDeviceInfo

Friend Class DeviceParams
    ''======================================
    'The idea of the class is to not have to maintain
    '   the same data structure among all the commands
    '   methods. If the data needed to perform
    '   each method changes, then the object class
    '   is modified to accomodate that.
    ''======================================
    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""
    Public Property DevType As Integer = 0
    Public Property VersObj As Version = Nothing


    Public Sub New()
        VersObj = VersFuncs.DefaultVersion
    End Sub

    Public Sub New(ByVal DeviceMac As String, ByVal DeviceIP As String, ByVal DeviceType As Integer, ByVal DeviceVers As Version)
        MacNum = DeviceMac
        IPAddr = DeviceIP
        DevType = DeviceType

        If DeviceVers Is Nothing Then
            VersObj = VersFuncs.DefaultVersion
        Else
            VersObj = DeviceVers
        End If
    End Sub

End Class
