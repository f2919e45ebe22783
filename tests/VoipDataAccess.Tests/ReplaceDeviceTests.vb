Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Replace Devices ("Replace local data only") hands the old MAC and the spare's record to
''' Devices_ReplaceDevice. The test runs it on a copy of the default database.
''' </summary>
Public Class ReplaceDeviceTests
    Inherits DefaultDatabaseCopy

    Private Const OLD_MAC As String = "00-11-22-33-44-01"
    Private Const NEW_MAC As String = "00-11-22-33-44-02"

    <Fact>
    Public Sub ReplacedDeviceSettingsAreFoundUnderTheNewMac()
        Dim DevType As Integer = DeviceEnums.DeviceTypes.DevStation
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = OLD_MAC, .BoxName = "Lobby", .DevType = DevType, .ScanState = DeviceEnums.ScanStates.StateLoaded}))
        Assert.True(m_Access.Network_Add(New dbNetwork With {.MacNum = OLD_MAC, .TimeServer = "ntp.lobby.local"}))
        Assert.True(m_Access.Channels_Add(New dbChannel With {.MacNum = OLD_MAC, .Channel = 0, .DialCode = "4321"}))
        ' The spare was scanned and loaded with its own settings.
        Dim Spare As New dbBox With {.MacNum = NEW_MAC, .DevType = DevType, .ScanState = DeviceEnums.ScanStates.StateLoaded}
        Assert.True(m_Access.Boxes_Add(Spare))
        Assert.True(m_Access.Network_Add(New dbNetwork With {.MacNum = NEW_MAC, .TimeServer = "ntp.spare.local"}))

        Dim SecureCleaned As Boolean
        Assert.True(m_Access.Devices_ReplaceDevice(OLD_MAC, Spare, Nothing, False, SecureCleaned))

        Dim Net As dbNetwork = Nothing
        Dim Chan As dbChannel = Nothing
        Assert.True(m_Access.Network_GetItem(Net, NEW_MAC))
        Assert.Equal("ntp.lobby.local", Net.TimeServer)
        Assert.True(m_Access.Channels_GetItem(Chan, NEW_MAC, 0))
        Assert.Equal("4321", Chan.DialCode)
        Assert.False(m_Access.Network_GetItem(Net, OLD_MAC))
    End Sub

End Class
