Imports System.Windows.Forms
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The devices Programming > Assign IP Addresses offers (frmAssignIP's list, both for all devices
''' and for the one chosen in the tree): verified devices whose scan state allows a new address.
''' </summary>
<Collection("Program globals")>
Public Class AssignIPTests
    Inherits ToolData

    <Fact>
    Public Sub AssignIPListsTheScannedAndVerifiedDevices()
        Dim States As ScanStates() = {ScanStates.StateLoaded, ScanStates.StateGotFiles, ScanStates.StateIPConflict,
                                      ScanStates.StateVersOK, ScanStates.StateNeedsFirmware, ScanStates.StateUnknown}
        For N As Integer = 0 To States.Length - 1
            Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {New dbBox With {.MacNum = "00-11-22-00-00-0" & N,
                .IPAddr = "127.0.0." & (N + 2), .DevType = DeviceTypes.DevPage, .ScanState = States(N), .WasVerified = True}}, False))
        Next

        Using F As New frmAssignIP
            F.Show()
            Assert.Equal({"00-11-22-00-00-00", "00-11-22-00-00-01", "00-11-22-00-00-02"},
                         F.lv1.Items.Cast(Of ListViewItem).Select(Function(i) i.Name).OrderBy(Function(m) m).ToArray())
        End Using
        Using F As New frmAssignIP
            F.SetAssignByMac("00-11-22-00-00-00")
            F.Show()
            Assert.Equal("00-11-22-00-00-00", F.lv1.Items.Cast(Of ListViewItem).Single().Name)
        End Using
    End Sub

End Class
