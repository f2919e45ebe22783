' Holds one device's web interface settings: login values and HTTPS certificate data, linked to
' the device by MacNum. Two read-only checks report whether usable login values are present and
' whether HTTPS counts as configured.
Option Explicit On
Option Strict On
Option Compare Binary

Imports VoipDeviceInfo

Namespace DataItems
    Public Class dbWebInterface

        Public Sub New()
        End Sub

        ' foreign key to dbDevices
        Public Property MacNum As String = ""

        ' web interface login values
        Public Property WebEnabled As Boolean = False
        Public Property WebLoginDur As Integer = 0
        Public Property WebUserName As String = ""
        Public Property WebPassword As String = ""
        Public Property WebPassHash As String = ""

        ' certificates
        Public Property HttpsFlag As Boolean = False
        Public Property HttpsOnly As Boolean = False
        Public Property HttpsCert As String = ""

        ' has username and password
        Public ReadOnly Property HasLoginValues As Boolean
            Get
                ' A user name or password that is only whitespace counts as missing. So "admin"
                ' with password "   " gives False, and both values need visible text.
                If String.IsNullOrWhiteSpace(WebUserName) Then
                    Return False
                ElseIf String.IsNullOrWhiteSpace(WebPassword) Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ' returns true if HTTPS certificate is configured
        Public ReadOnly Property HttpsConfigured As Boolean
            Get
                ' HttpsFlag alone is enough, even when HttpsCert is empty. Without the flag, any
                ' non-blank certificate string makes this True.
                If HttpsFlag Then Return True
                If String.IsNullOrWhiteSpace(HttpsCert) Then Return False
                Return True
            End Get
        End Property

    End Class
End Namespace
