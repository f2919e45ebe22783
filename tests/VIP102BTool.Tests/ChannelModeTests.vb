Imports System.Reflection
Imports System.Windows.Forms
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The Channels tab's mode buttons: a clicked mode is stored so that the tab shows it again when
''' it is opened anew.
''' </summary>
<Collection("Program globals")>
Public Class ChannelModeTests
    Inherits ToolData

    ''' <summary>A sample device of DevType with its first channel.</summary>
    Private Shared Function AddWithChannel(DevType As DeviceTypes) As String
        Dim Mac As String = ToolData.AddSamples(DevType, 1)(0)
        Dim Chan As New dbChannel
        modDefaultVIP.InitDefaults(Chan, DevType)
        Chan.MacNum = Mac : Chan.Channel = 0
        Assert.True(modVIPTool.dbAccess.Channels_Add(Chan))
        Return Mac
    End Function

    Private Shared Function Shown(Mac As String) As frmChannels
        Dim F As New frmChannels With {.MacNum = Mac}
        F.Show()
        Return F
    End Function

    ''' <summary>A left click on a mode button, as the user gives it.</summary>
    Private Shared Sub Click(Button As RadioButton)
        GetType(RadioButton).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic) _
            .Invoke(Button, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    <Fact>
    Public Sub EachModeButtonIsShownAgainAfterItIsClicked()
        ' A Speaker Plus switches between talkback and one-way.
        Dim Speaker As String = AddWithChannel(DeviceTypes.DevSpkrPlus)
        Using F As frmChannels = Shown(Speaker)
            Assert.True(F.rbTalkback.Checked)
            Click(F.rbOneWay)
        End Using
        Using F As frmChannels = Shown(Speaker)
            Assert.True(F.rbOneWay.Checked)
            Click(F.rbTalkback)
        End Using
        Using F As frmChannels = Shown(Speaker)
            Assert.True(F.rbTalkback.Checked)
        End Using

        ' A paging device that declares the line-out toggle switches to line out.
        Dim Paging As String = AddWithChannel(DeviceTypes.DevPage)
        Dim Feats As FeatureSet = modVIPTool.DEVINFO(DeviceTypes.DevPage).KnownSet.Clone
        Feats.Locked = False
        Feats.Add(FeatureTypes.GB_LineOutToggle)
        Assert.True(modVIPTool.dbAccess.Features_SetForDevice(Feats, Paging, Nothing))
        Using F As frmChannels = Shown(Paging)
            Assert.True(F.rbTalkback.Checked)
            Click(F.rbLineOut)
        End Using
        Using F As frmChannels = Shown(Paging)
            Assert.True(F.rbLineOut.Checked)
        End Using
    End Sub

End Class
