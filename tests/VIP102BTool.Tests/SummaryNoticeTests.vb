Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The notices of the Summary page (frmSummary, loaded as the main window embeds it) for a loaded
''' device (scan state 4).
''' </summary>
<Collection("Program globals")>
Public Class SummaryNoticeTests
    Inherits ToolData

    <Fact>
    Public Sub SummaryOfLoadedDeviceWithBlankDialCodeShowsTheDialCodeNotice()
        Const Mac As String = "00-11-22-00-00-01"
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.2",
            .DevType = DeviceTypes.DevAppServer, .ScanState = ScanStates.StateLoaded, .WasVerified = True}}, False))
        Assert.True(modVIPTool.dbAccess.Channels_Add(New dbChannel With {.MacNum = Mac, .Channel = 0, .DialCode = ""}))

        Using F As New frmSummary
            ' Embedded as the main window embeds it (TopLevel False); with no tab to hold it, its
            ' handle is made here, which raises its Load, without a window on the screen.
            F.TopLevel = False
            F.MacNum = Mac
            F.Show()
            F.CreateControl()
            Assert.Contains("Dial codes must be assigned to all channels on this device before it can be updated.", F.lblMsg.Text)
        End Using
    End Sub

End Class
