Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' frmSystemProps, the System Properties tab of a hybrid sample device: an applied value is read
''' back by a new tab, Defaults shows the code's defaults without saving them, Cancel drops them.
''' </summary>
<Collection("Program globals")>
Public Class SystemPropsTests
    Inherits ToolData

    Private ReadOnly m_Mac As String = ToolData.AddSamples(DeviceTypes.DevVCSHybrid, 1)(0)

    Private Function ShowTab() As frmSystemProps
        Dim F As New frmSystemProps With {.MacNum = m_Mac}
        F.Show()
        Return F
    End Function

    <Fact>
    Public Sub AppliedValueIsReadBackAndDefaultsRestoreTheCodesDefaults()
        Using F As frmSystemProps = ShowTab()
            Assert.Equal("325", F.txtSilencePeriod.Text)
            F.txtSilencePeriod.Text = "400"
            F.cmdApply.PerformClick()
        End Using

        Using F As frmSystemProps = ShowTab()
            Assert.Equal("400", F.txtSilencePeriod.Text)
            Assert.False(F.cmdApply.Enabled)

            F.cmdDefaults.PerformClick()
            Assert.Equal("325", F.txtSilencePeriod.Text)
            Assert.True(F.cmdApply.Enabled)
            F.cmdCancel.PerformClick()
            Assert.Equal("400", F.txtSilencePeriod.Text)
        End Using
    End Sub

End Class
