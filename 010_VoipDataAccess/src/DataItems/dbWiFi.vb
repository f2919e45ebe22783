Option Explicit On
Option Strict On
Option Compare Binary

Imports VoipDeviceInfo

Namespace DataItems
    Public Class dbWiFi

        Public Sub New()
        End Sub

        ' foreign key to dbDevices
        Public Property MacNum As String = ""

        ' WiFi
        Public Property IntfConfig As Integer = 0           ' WiFi Enable  0=Disabled, 1=Enabled
        Public Property WiFiAuth As Integer = 0             ' Authentication Type: 0=WPA2-PSK, 1=EAP-PEAP
        Public Property WiFiSSID As String = ""             ' Wi-Fi Name
        Public Property WiFiPasswd As String = ""           ' Network Key

        ' WiFi Access Point
        Public Property APEnabled As Boolean = False        ' WiFi Access mode
        Public Property APSSID As String = ""               ' Access Point Name
        Public Property APPasswd As String = ""             ' Access Point Password

        ' reset the access point
        Public Sub ResetAP()
            ' This reset leaves the access point enabled, with an empty name and password.
            APEnabled = True
            APSSID = String.Empty
            APPasswd = String.Empty
        End Sub

        ' reset the wifi
        Public Sub ResetWiFi()
            ' IntfConfig is not touched, so the Wi-Fi enable state survives a reset; auth returns
            ' to 0, which the property comment lists as WPA2-PSK.
            WiFiAuth = 0
            WiFiSSID = String.Empty
            WiFiPasswd = String.Empty
        End Sub

        ''' <summary>
        ''' Nothing compares as not equal. Enable state and password are always compared, and the
        ''' SSID only when CheckSSID is True.
        ''' </summary>
        Public Function AccessPointIsEqual(obj As dbWiFi, CheckSSID As Boolean) As Boolean
            Try
                ' see if we have a valid object
                If (obj Is Nothing) Then Return False

                ' check enable state
                If (Me.APEnabled <> obj.APEnabled) Then Return False

                ' check password
                If (StrComp(Me.APPasswd, obj.APPasswd, CompareMethod.Binary) <> 0) Then Return False

                ' check ssid if required
                If (CheckSSID) Then

                    ' Binary StrComp is case-sensitive. StrComp treats Nothing as an empty string,
                    ' so Nothing and "" compare equal.
                    If (StrComp(Me.APSSID, obj.APSSID, CompareMethod.Binary) <> 0) Then Return False

                End If

                ' nothing tested differently
                Return (True)

            Catch ex As Exception
                ' Any exception is logged and reported as a difference, never as a match.
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Only the main Wi-Fi fields are compared, case-sensitively; access point settings are
        ''' ignored.
        ''' </summary>
        Public Function MainWiFiIsEqual(obj As dbWiFi) As Boolean
            Try
                ' see if we have a valid object
                If (obj Is Nothing) Then Return False

                ' check enable state
                If (Me.IntfConfig <> obj.IntfConfig) Then Return False

                ' check authentication type
                If (Me.WiFiAuth <> obj.WiFiAuth) Then Return False

                ' ssid
                If (StrComp(Me.WiFiSSID, obj.WiFiSSID, CompareMethod.Binary) <> 0) Then Return False

                ' check network key
                If (StrComp(Me.WiFiPasswd, obj.WiFiPasswd, CompareMethod.Binary) <> 0) Then Return False

                ' nothing tested differently
                Return (True)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

    End Class
End Namespace
