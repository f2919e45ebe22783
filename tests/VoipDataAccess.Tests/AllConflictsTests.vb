Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Conflicts > View All Conflicts lists the conflict types Devices_GetAllConflicts reports and
''' opens each type's own editor, on a copy of the default database.
''' </summary>
Public Class AllConflictsTests
    Inherits DefaultDatabaseCopy

    ''' <summary>Two devices whose channels share dial code 301 are a Dial Code Conflict.</summary>
    <Fact>
    Public Sub SharedChannelDialCodeIsADialCodeConflict()
        Assert.True(m_Access.DevConds_Synchronize())
        For Each Mac As String In {"FF-FF-FF-00-00-01", "FF-FF-FF-00-00-02"}
            Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = Mac, .IPAddr = "10.25.0." & Mac.Last, .DevType = DeviceEnums.DeviceTypes.DevPage,
                                                           .Channels = 1, .SoftwareMajor = 3, .SoftwareMinor = 20, .ScanState = ScanStates.StateLoaded}))
            Assert.True(m_Access.Network_Add(New dbNetwork With {.MacNum = Mac}))
            Assert.True(m_Access.Channels_Add(New dbChannel With {.MacNum = Mac, .DialCode = "301"}))
        Next

        Dim Found As List(Of DeviceEnums.ConflictTypes) = Nothing
        Assert.True(m_Access.Devices_GetAllConflicts(3, False, False, Found))
        Assert.Contains(DeviceEnums.ConflictTypes.ConflictDialCode, Found)
        Assert.DoesNotContain(DeviceEnums.ConflictTypes.ConflictCodeTrans, Found)
    End Sub

End Class
