Imports System.IO
Imports System.Threading
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' A scan (frmScan.LoadDeviceFiles, clsBoxFTP.GetAllFilesFromBox) fetches the properties file of
''' a device whose type has one, here a Clock GW's vccg.ini, from its FTP server.
''' </summary>
<Collection("Program globals")>
Public Class ScanPropertiesFileTests
    Inherits ToolData

    Private Const DEVICE_IP As String = "127.0.54.2"
    Private ReadOnly m_Device As String = Path.Combine(Path.GetTempPath(), "clockgw_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Stays Nothing until the test starts the server, which is why Dispose checks it before
    ''' stopping it.
    ''' </summary>
    Private m_Server As Process

    Public Overrides Sub Dispose()
        ' Dispose may run after a failed test, so each step is guarded: the server is stopped only
        ' if it was started, and the folder is deleted only if it exists.
        If m_Server IsNot Nothing AndAlso Not m_Server.HasExited Then m_Server.Kill()
        If m_Server IsNot Nothing Then m_Server.WaitForExit()
        If Directory.Exists(m_Device) Then Directory.Delete(m_Device, True)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub ScanOfAClockGWFetchesItsPropertiesFile()
        ' The lobby device's files, as a Clock GW with its properties file, served over FTP.
        Const Mac As String = "00-1A-2B-3C-00-54"
        Dim StandIn As String = Path.Combine(Path.GetDirectoryName(GetType(ScanPropertiesFileTests).Assembly.Location), "..", "..", "..", "..", "stubs", "DeviceStandIn")
        Directory.CreateDirectory(Path.Combine(m_Device, "data"))
        For Each FileName As String In Directory.GetFiles(Path.Combine(StandIn, "devices", "lobby", "data"))
            File.Copy(FileName, Path.Combine(m_Device, "data", Path.GetFileName(FileName)))
        Next
        ' factory.ini gives the same MAC as the box record, written with colons; vccg.ini is the
        ' properties file the scan must fetch.
        File.WriteAllText(Path.Combine(m_Device, "data", "factory.ini"), "macaddr=00:1A:2B:3C:00:54" & vbLf)
        File.WriteAllText(Path.Combine(m_Device, "data", "vccg.ini"), "ntpDaemon_enable=1" & vbLf & "location=Clock Room" & vbLf)
        m_Server = ToolData.ServeDevice(DEVICE_IP, m_Device, DeviceTypes.DevClockGW, "standin")
        ' The box is stored before the scan so LoadDeviceFiles works from a database record of a
        ' Clock GW at the served address.
        Dim BoxRec As New dbBox With {.MacNum = Mac, .IPAddr = DEVICE_IP, .DevType = DeviceTypes.DevClockGW, .ScanState = ScanStates.StateVersOK, .SoftwareMajor = 5, .SoftwareMinor = 2}
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {BoxRec}, False))

        Dim StatusMsg As String = ""
        ' Whatever LoadDeviceFiles leaves in StatusMsg becomes the message shown if the assertion
        ' below fails.
        frmScan.LoadDeviceFiles(BoxRec, New clsSecureTracker(False, Nothing), CancellationToken.None, Nothing, StatusMsg)

        ' The file name is appended directly to GetDevicePath's result, the device folder the scan
        ' fetches into.
        Assert.True(File.Exists(frmScan.GetDevicePath(Mac) & "vccg.ini"), StatusMsg)
    End Sub

End Class
