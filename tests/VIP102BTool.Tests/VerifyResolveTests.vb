Imports System.IO
Imports System.Reflection
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' Verify Devices with "Use All Device Settings" (frmVerify.ResolveDifference) reads the files of
''' a device loaded before in again. The device is the stand-in's lobby, served over FTP on port 21
''' of its address (Debian's python3-pyftpdlib, started by the test).
''' </summary>
<Collection("Program globals")>
Public Class VerifyResolveTests
    Inherits ToolData

    Private Const Mac As String = "00-1A-2B-3C-00-02"
    Private Const Address As String = "127.0.0.33"
    Private Const Passwd As String = "standin"
    Private ReadOnly m_DeviceDir As String = Path.Combine(Path.GetTempPath(), "vipdevice_" & Guid.NewGuid().ToString("N"))
    Private m_Server As Process

    Public Overrides Sub Dispose()
        If m_Server IsNot Nothing AndAlso Not m_Server.HasExited Then m_Server.Kill()
        If Directory.Exists(m_DeviceDir) Then Directory.Delete(m_DeviceDir, True)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub UseAllDeviceSettingsLoadsTheRenamedDeviceLoadedBefore()
        ' Loaded before from the stand-in's lobby files, as a scan reads them (ScanTests).
        Dim Lobby As String = Path.Combine(Path.GetDirectoryName(GetType(VerifyResolveTests).Assembly.Location), "..", "..", "..", "..", "stubs", "DeviceStandIn", "devices", "lobby", "data")
        Dim DevPath As String = frmScan.GetDevicePath(Mac)
        For Each FileName As String In Directory.GetFiles(Lobby)
            File.Copy(FileName, DevPath & Path.GetFileName(FileName))
        Next
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {New dbBox With {.MacNum = Mac, .IPAddr = Address, .DevType = DeviceTypes.DevPage,
                                                                                               .ScanState = ScanStates.StateVersOK, .SoftwareMajor = 5, .SoftwareMinor = 2}}, False))
        Assert.True(New clsFileReader().ReadAllFilesIntoDB(Mac, DevPath, False, True, False, False, Nothing, False))
        Assert.True(modVIPTool.dbAccess.Boxes_SetScanState(Mac, ScanStates.StateLoaded))

        ' Renamed on the device since; it takes the password the user gave the tool.
        For Each SubDir As String In {"data", "tmp", "var", "etc"}
            Directory.CreateDirectory(Path.Combine(m_DeviceDir, SubDir))
        Next
        For Each FileName As String In Directory.GetFiles(Lobby)
            File.Copy(FileName, Path.Combine(m_DeviceDir, "data", Path.GetFileName(FileName)))
        Next
        File.WriteAllText(Path.Combine(m_DeviceDir, "data", "system.ini"), File.ReadAllText(Path.Combine(Lobby, "system.ini")).Replace("boxname=Lobby Paging", "boxname=Lobby Renamed"))
        m_Server = ToolData.ServeDevice(Address, m_DeviceDir, DeviceTypes.DevPage, Passwd)

        ' OK in Verify Settings with "Use All Device Settings" marked.
        Dim BoxRec As dbBox = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetItem(BoxRec, Mac))
        Dim VerData As New frmVerifyData.clsVerifyData With {.MacNum = Mac, .UseAllDevice = True, .ResolveAll = True,
                                                             .VerifyRec = New dbVerifyInfo With {.LastUpdateName = "vm", .LastUpdateTime = "12/16/2026 09:00:00"}}
        Using Verify As New frmVerify
            Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
            GetType(frmVerify).GetField("m_SecureTracker", Flags).SetValue(Verify, New clsSecureTracker(modVIPTool.USE_SECURE_COMM, Verify))
            GetType(frmVerify).GetField("m_Token", Flags).SetValue(Verify, New Threading.CancellationTokenSource)
            Assert.True(CBool(GetType(frmVerify).GetMethod("ResolveDifference", Flags).Invoke(Verify, New Object() {BoxRec, VerData})))
        End Using

        Assert.True(modVIPTool.dbAccess.Boxes_GetItem(BoxRec, Mac))
        Assert.Equal("Lobby Renamed", BoxRec.BoxName)
        Assert.True(BoxRec.WasVerified)
        Assert.Equal(ScanStates.StateLoaded, CType(BoxRec.ScanState, ScanStates))
    End Sub

End Class
