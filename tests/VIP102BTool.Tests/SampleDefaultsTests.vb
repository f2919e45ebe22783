Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' A sample device is loaded from the default setting files shipped in the program's Defaults
''' folder, with the reader call of frmAddSampleDevices.AddSingleDevice.
''' </summary>
<Collection("Program globals")>
Public Class SampleDefaultsTests
    Inherits ToolData

    Private ReadOnly m_OldApp As String = VoipShared.PATH_APP

    Public Sub New()
        ' The program's folder, as PATH_APP is when the program runs (here it is the runner's).
        VoipShared.PATH_APP = Path.GetDirectoryName(GetType(clsFileReader).Assembly.Location) & "\"
    End Sub

    Public Overrides Sub Dispose()
        VoipShared.PATH_APP = m_OldApp
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub SamplePageReadsTheShippedDefaults()
        ' The box as Add Sample Devices makes it from the default database's type and model rows.
        Dim TypeRec As dbDevType = Nothing
        Dim Models As List(Of dbModelInfo) = Nothing
        Assert.True(modVIPTool.dbAccess.DevTypes_GetItem(DeviceTypes.DevPage, TypeRec))
        Assert.True(modVIPTool.dbAccess.ModelInfo_GetAll(Models))
        Dim Model As dbModelInfo = Models.First(Function(M) M.DevType = DeviceTypes.DevPage)
        Dim Mac As String = "FF-FF-FF-00-00-01"
        Assert.True(modVIPTool.dbAccess.Boxes_Add(New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.1", .DevType = DeviceTypes.DevPage,
            .OrigType = DeviceTypes.DevPage, .ScanState = 3, .SoftwareMajor = TypeRec.CurrVersMajor, .SoftwareMinor = TypeRec.CurrVersMinor,
            .Channels = Model.Channels, .Inputs = Model.Inputs, .Relays = Model.Relays, .VirtRelays = Model.VirtRelays,
            .AuxInputs = Model.AuxInputs, .InputConfig = 255, .StartupRev = "1.00", .LastUpdateName = "local"}))
        Assert.True(modVIPTool.dbAccess.Features_SetForDevice(modVIPTool.DEVINFO(DeviceTypes.DevPage).KnownSet.Clone, Mac, Nothing))

        Dim NeedsUpdate As Boolean
        Dim FilesPath As String = DataFiles.GetDefaultsDir(VoipShared.PATH_APP, DeviceTypes.DevPage)
        Assert.True(New clsFileReader().ReadAllFilesIntoDB(Mac, FilesPath, False, False, True, True, Nothing, NeedsUpdate))

        ' chan1.ini and sip1.ini hold the values the code defaults to where a key is read as given.
        Dim Chan As dbChannel = Nothing
        Dim Sip As dbSIPChannel = Nothing
        Assert.True(modVIPTool.dbAccess.Channels_GetItem(Chan, Mac, 0))
        Assert.Equal(4, Chan.NumRings)
        Assert.True(modVIPTool.dbAccess.SIPChannels_GetItem(Sip, Mac, 0))
        Assert.Equal({5060, 5060, 20000}, {Sip.ProxyPort, Sip.SIPPort, Sip.RTPPort})
    End Sub

End Class
