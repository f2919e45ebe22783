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
    Implements IDisposable

    Private ReadOnly m_DbFile As String = Path.Combine(Path.GetTempPath(), "allconf_" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly m_Access As BaseAccess

    Public Sub New()
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(AllConflictsTests).Assembly.Location), "VIP102B_Default.db"), m_DbFile)
        Dim Info As New DeviceInfo
        Info.InitDeviceInfo()
        m_Access = New BaseAccess(m_DbFile, "", Info)
        Dim Connected As Boolean = m_Access.Connect()
        If Not Connected Then Dispose()
        Assert.True(Connected)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Access.Disconnect()
        m_Access.Dispose()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        File.Delete(m_DbFile)
    End Sub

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
