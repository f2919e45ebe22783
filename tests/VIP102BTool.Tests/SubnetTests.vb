Imports VoipDataAccess.DataItems
Imports Xunit

''' <summary>
''' A new subnet defined in frmSubnet as a user does it: address typed, mask chosen, a range added,
''' OK. The usable range is computed when the address field is left or a mask is chosen.
''' </summary>
<Collection("Program globals")>
Public Class SubnetTests
    Inherits ToolData

    <Fact>
    Public Sub NewSubnetGetsItsRangeAndIsSaved()
        Dim Ranges As List(Of dbIPRange) = Nothing
        Using F As New frmSubnet With {.SubnetID = 0}
            F.Show()
            ' The program takes no loopback network (ValidSubnet): no range, Add stays off.
            F.txtAddress.Text = "127.0.0.0"
            F.cboNetMask.SelectedIndex = 22
            Assert.Equal("Max Range : Unknown - ( 0 Addresses )", F.lblMaxRange.Text)
            Assert.False(F.cmdAdd.Enabled)

            F.txtAddress.Text = "10.1.2.0"
            F.cboNetMask.SelectedIndex = 23
            Assert.Equal("Max Range : 10.1.2.1 - 10.1.2.254 - ( 254 Addresses )", F.lblMaxRange.Text)
            F.txtLower.Text = "10"
            F.txtUpper.Text = "2.20"
            F.cmdAdd.PerformClick()
            F.cmdOK.PerformClick()
            Assert.Equal({"10.1.2.0", "255.255.255.0"}, {F.ResultObj.Subnet, F.ResultObj.NetMask})
            Assert.True(modVIPTool.dbAccess.IPRanges_GetAll(F.ResultObj.SubnetID, Ranges))
            Assert.Equal({"10.1.2.10", "10.1.2.20"}, {Nortavio.Common.IPSupport.UInt32ToIPString(Ranges(0).MinAddress), Nortavio.Common.IPSupport.UInt32ToIPString(Ranges(0).MaxAddress)})
        End Using
    End Sub

End Class
