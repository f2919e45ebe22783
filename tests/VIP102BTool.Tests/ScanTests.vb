Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' A scan (frmScan.PerformScan) readies the stored devices for its kind, stores the devices found
''' and reads the files it fetched of each (LoadDeviceFiles), so a device loaded before loads again.
''' </summary>
<Collection("Program globals")>
Public Class ScanTests
    Inherits ToolData

    <Fact>
    Public Sub ScanLoadsADeviceLoadedBefore()
        ' The files of the stand-in's lobby device, as a scan fetches them into the device folder.
        Const Mac As String = "00-1A-2B-3C-00-02"
        Dim DevPath As String = CopyLobbyFiles(Mac)
        Dim Found As New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.2", .DevType = DeviceTypes.DevPage, .ScanState = ScanStates.StateVersOK, .SoftwareMajor = 5, .SoftwareMinor = 2}

        ' Loaded by a scan of all devices, then scanned again on its own.
        For Each Mode As frmScan.ScanModes In {frmScan.ScanModes.All, frmScan.ScanModes.Selected}
            Assert.True(frmScan.PrepareForScan(Mode, New HashSet(Of String) From {Mac}))
            Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {Found}, False))
            Assert.True(New clsFileReader().ReadAllFilesIntoDB(Mac, DevPath, False, True, False, False, Nothing, False))
            Assert.True(modVIPTool.dbAccess.Boxes_SetScanState(Mac, ScanStates.StateLoaded))
        Next

        Dim BoxRec As dbBox = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetItem(BoxRec, Mac))
        Assert.Equal(ScanStates.StateLoaded, CType(BoxRec.ScanState, ScanStates))
        Assert.Equal("Lobby Paging", BoxRec.BoxName)
    End Sub

    <Fact>
    Public Sub ScanLoadsAnInformaCastDeviceWhoseRtpTimeoutIsNoNumber()
        ' The lobby device's files as an InformaCast paging device whose RTP timeout is no number.
        Const Mac As String = "00-1A-2B-3C-00-02"
        Dim DevPath As String = CopyLobbyFiles(Mac)
        File.WriteAllText(DevPath & "informacast.ini", "enabled=1" & vbLf & "rtptimeout=off" & vbLf & "slpsrvr0=10.0.0.5" & vbLf)
        Dim Found As New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.2", .DevType = DeviceTypes.DevPageIC, .ScanState = ScanStates.StateVersOK, .SoftwareMajor = 5, .SoftwareMinor = 2}
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {Found}, False))

        Assert.True(New clsFileReader().ReadAllFilesIntoDB(Mac, DevPath, False, True, False, False, Nothing, False))

        Dim MainRec As dbICMain = Nothing
        Assert.True(modVIPTool.dbAccess.ICMain_GetItem(Mac, MainRec))
        Assert.True(MainRec.ICEnabled)
        Assert.Equal("10.0.0.5", MainRec.SlpSrvr)
    End Sub

    ''' <summary>Copies the files of the stand-in's lobby device into the device folder, as a scan fetches them.</summary>
    Private Shared Function CopyLobbyFiles(Mac As String) As String
        Dim DevPath As String = frmScan.GetDevicePath(Mac)
        Dim Devices As String = Path.Combine(Path.GetDirectoryName(GetType(ScanTests).Assembly.Location), "..", "..", "..", "..", "stubs", "DeviceStandIn", "devices")
        For Each FileName As String In Directory.GetFiles(Path.Combine(Devices, "lobby", "data"))
            File.Copy(FileName, DevPath & Path.GetFileName(FileName))
        Next
        Return DevPath
    End Function

End Class
