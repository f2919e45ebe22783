Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The UPI Properties form lets the absolute and silence timeouts be edited only when the device's
''' hardware flag says "Use Absolute Timeout" (3); the other flags (0=Base, 1=Ext8, 2=Ext4) give
''' fixed timeouts (dbUPIProps.AbsoluteSecs/SilenceSecs).
''' </summary>
<Collection("Program globals")>
Public Class UPITimeoutEditTests
    Inherits ToolData

    <Fact>
    Public Sub OnlyTheUseAbsoluteTimeoutFlagLetsATimeoutBeEdited()
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevStnPgCtl, 1)(0)
        Dim HWRec As New dbHWSettings
        InitDefaults(HWRec)
        HWRec.MacNum = Mac : HWRec.AbsoluteTimeout = 3 : HWRec.SilenceTimeout = 1
        Assert.True(modVIPTool.dbAccess.HWSettings_AddEdit(HWRec))

        Using F As New frmUPIProps With {.MacNum = Mac}
            F.Show()
            Assert.True(F.txtAbsoluteTimeout.Enabled)
            Assert.False(F.txtSilenceTimeout.Enabled)
        End Using
    End Sub

End Class
