Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Reading a device's files and applying the Inputs tab re-synchronise its inputs with
''' Inputs_SynchConfiguration. The test runs it on a copy of the default database.
''' </summary>
Public Class InputsSynchConfigurationTests
    Inherits DefaultDatabaseCopy

    Private Const MAC As String = "00-11-22-33-44-01"

    ''' <summary>
    ''' A box with InputConfig 254 takes its configuration from its properties (here four normal
    ''' inputs): all four inputs keep their functions, the External Supervision input its
    ''' destination and syslog message, the Strobe Timer input its duration and cancel setting.
    ''' </summary>
    <Fact>
    Public Sub InputsOfAConfigTakenFromThePropertiesKeepTheirSettings()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = MAC, .DevType = DeviceEnums.DeviceTypes.DevStrobe, .Channels = 1, .Inputs = 4,
                                                       .InputConfig = 254, .SoftwareMajor = 3, .SoftwareMinor = 20, .ScanState = DeviceEnums.ScanStates.StateLoaded}))
        Assert.True(m_Access.Properties_Add(New dbProperties With {.MacNum = MAC, .InputConfig = DeviceEnums.InputConfigs.FourNormal}))
        Dim Funcs() As Integer = {DeviceEnums.InputFuncsStnd.ExtSupervision, DeviceEnums.InputFuncsStnd.StrobeTimer,
                                  DeviceEnums.InputFuncsStnd.PushToStrobe, DeviceEnums.InputFuncsStnd.ToggleStrobe}
        For InputNum As Integer = 0 To 3
            Assert.True(m_Access.Inputs_Add(New dbInput With {.MacNum = MAC, .InputNum = InputNum, .InputType = DeviceEnums.InputTypes.Normal,
                                                              .InputFunction = Funcs(InputNum), .Led = InputNum + 1, .ToolFlag = 255,
                                                              .DestCode = If(InputNum = 0, "4401", ""), .SyslogMsg = If(InputNum = 0, "door open", ""),
                                                              .StrobeDuration = If(InputNum = 1, 30, 0), .AllowCancel = (InputNum = 1)}))
        Next
        Dim NeedsUpdate As Boolean

        Assert.True(m_Access.Inputs_SynchConfiguration(MAC, Nothing, NeedsUpdate))

        Dim Recs As List(Of dbInput) = Nothing
        Assert.True(m_Access.Inputs_GetAll(MAC, Recs))
        Assert.Equal(Funcs, Recs.Select(Function(R) R.InputFunction).ToArray())
        Assert.Equal("4401", Recs(0).DestCode)
        Assert.Equal("door open", Recs(0).SyslogMsg)
        Assert.Equal(30, Recs(1).StrobeDuration)
        Assert.True(Recs(1).AllowCancel)
    End Sub

End Class
