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

    <Fact>
    Public Sub TheSilenceTimeoutShowsTheSecondsOfTheSilenceFlag()
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevStnPgCtl, 1)(0)
        Dim HWRec As New dbHWSettings
        InitDefaults(HWRec)
        HWRec.MacNum = Mac : HWRec.AbsoluteTimeout = 0 : HWRec.SilenceTimeout = 3
        Assert.True(modVIPTool.dbAccess.HWSettings_AddEdit(HWRec))
        Dim Rec As New dbUPIProps
        InitDefaults(Rec)
        Rec.MacNum = Mac : Rec.SilenceTimeout = 30
        Assert.True(modVIPTool.dbAccess.UPIProps_AddEdit(Rec))

        Using F As New frmUPIProps With {.MacNum = Mac}
            F.Show()
            Assert.Equal("128", F.txtAbsoluteTimeout.Text)
            Assert.Equal("30", F.txtSilenceTimeout.Text)
        End Using
    End Sub

End Class
