Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' A test class's data folder of its own holding a copy of the default database, opened on
''' dbAccess and DEVINFO as the program's start opens them (My.Application Startup).
''' </summary>
Public MustInherit Class ToolData
    Implements IDisposable

    Private ReadOnly m_Home As String = Path.Combine(Path.GetTempPath(), "viptool_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_OldHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")

    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", m_Home)
        Assert.True(modVIPTool.InitSysOptions())
        Assert.True(VoipShared.InitApplicationPaths(True))
        VoipShared.DEFAULT_DB = Path.Combine(Path.GetDirectoryName(GetType(ToolData).Assembly.Location), "VIP102B_Default.db")
        Assert.True(VoipShared.InitDBPassword())
        modRegSettings.InitRegistryValues()
        modVIPTool.DEVINFO = New DeviceInfo
        Assert.True(modVIPTool.DEVINFO.InitDeviceInfo())
        File.Copy(VoipShared.DEFAULT_DB, VoipShared.SYSTEM_DB)
        modVIPTool.dbAccess = New BaseAccess(VoipShared.SYSTEM_DB, VoipShared.DB_PASSWD, modVIPTool.DEVINFO, False)
        Assert.True(modVIPTool.dbAccess.Connect())
        modVIPTool.CURRENT_CODE_LENGTH = 3
        Assert.True(CBool(GetType(Global.VIP102BTool.My.MyApplication).GetMethod("InitSystemDatabase", BindingFlags.Instance Or BindingFlags.NonPublic) _
                          .Invoke(New Global.VIP102BTool.My.MyApplication, Nothing)))
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        modVIPTool.dbAccess.Disconnect(True)
        modVIPTool.dbAccess.Dispose()
        modVIPTool.dbAccess = Nothing
        SQLiteConnection.ClearAllPools()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", m_OldHome)
        If Directory.Exists(m_Home) Then Directory.Delete(m_Home, True)
    End Sub

    ''' <summary>
    ''' Adds Count sample devices of DevType (named Sample N, at 127.0.0.N, version 5.0) with the
    ''' BaseAccess calls of frmAddSampleDevices.AddSingleDevice and returns their MACs. Its read of
    ''' the device default files (not in the repository) is left out; Network_Add stands for the
    ''' network row that read makes. (Its batch add needs DEVTYPES rows, which the database lacks.)
    ''' </summary>
    Public Shared Function AddSamples(DevType As DeviceTypes, Count As Integer) As List(Of String)
        Dim Macs As HashSet(Of String) = Nothing
        Dim Added As New List(Of String)
        Assert.True(modVIPTool.dbAccess.Boxes_GetMacs(Macs, New BoxConditions With {.IncludeIgnored = True}))
        For N As Integer = Macs.Count + 1 To Macs.Count + Count
            Dim BoxRec As New dbBox With {.MacNum = "FF-FF-FF-00-00-" & N.ToString("X2"), .IPAddr = "127.0.0." & N, .BoxName = "Sample " & N,
                .DevType = DevType, .OrigType = DevType, .ScanState = ScanStates.StateGotFiles, .SoftwareMajor = 5, .ReplaceMajor = 5,
                .Channels = 2, .Inputs = 2, .InputConfig = 255, .StartupRev = "1.00", .ReplaceStartup = "1.00", .LastUpdateName = "local",
                .DialCodeLength = modVIPTool.CURRENT_CODE_LENGTH, .ToolVersMajor = modVIPTool.WhoAmIVers.Major, .ToolVersMinor = modVIPTool.WhoAmIVers.Minor}
            Assert.True(modVIPTool.dbAccess.Boxes_Add(BoxRec))
            Assert.True(modVIPTool.dbAccess.Features_SetForDevice(modVIPTool.DEVINFO(DevType).KnownSet.Clone, BoxRec.MacNum, Nothing))
            Assert.True(modVIPTool.dbAccess.Network_Add(New dbNetwork With {.MacNum = BoxRec.MacNum, .FileIP = BoxRec.IPAddr, .EditIP = BoxRec.IPAddr, .NetMask = "255.255.255.0"}))
            Assert.True(modVIPTool.dbAccess.Boxes_SetScanState(BoxRec.MacNum, ScanStates.StateLoaded))
            Added.Add(BoxRec.MacNum)
        Next
        Return Added
    End Function

    ''' <summary>Runs Sql on DbFile with Values as its parameters @p0, @p1, ...</summary>
    Public Shared Sub RunSql(DbFile As String, Sql As String, ParamArray Values As Object())
        Using Conn As New SQLiteConnection("Data Source=" & DbFile)
            Conn.Open()
            Using Cmd As New SQLiteCommand(Sql, Conn)
                For i As Integer = 0 To Values.Length - 1
                    Cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Serves Dir over FTP on Address:Port (Debian's python3-pyftpdlib) to User with Passwd and
    ''' returns once the server answers. The caller kills the returned server.
    ''' </summary>
    Public Shared Function StartFtpServer(Address As String, Port As Integer, Dir As String, User As String, Passwd As String) As Process
        Dim Info As New ProcessStartInfo("/usr/bin/python3", String.Format("-m pyftpdlib -i {0} -p {1} -w -d ""{2}"" -u {3} -P {4}", Address, Port, Dir, User, Passwd))
        Info.UseShellExecute = False
        Info.RedirectStandardError = True
        Info.RedirectStandardOutput = True
        Dim Server As Process = Process.Start(Info)
        Server.BeginErrorReadLine()
        Server.BeginOutputReadLine()
        Dim Limit As DateTime = DateTime.Now.AddSeconds(10)
        Do
            Try
                Using Client As New Net.Sockets.TcpClient(Address, Port)
                End Using
                Exit Do
            Catch ex As Net.Sockets.SocketException
                If DateTime.Now > Limit Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
        Return Server
    End Function

    ''' <summary>
    ''' Serves the device folder Dir (data/, tmp/, …) over FTP on port 21 of Address with the user
    ''' of DevType and the password Passwd, which the tool is given as the user's extra password.
    ''' The caller kills the returned server.
    ''' </summary>
    Public Shared Function ServeDevice(Address As String, Dir As String, DevType As DeviceTypes, Passwd As String) As Process
        Dim Server As Process = StartFtpServer(Address, 21, Dir, modVIPTool.DEVINFO(DevType).CommSettings.UserName, Passwd)
        modVIPTool.PASS_TRACK = New clsPassTrack(modVIPTool.DEVINFO.GetAllDefaultPasswords())
        modVIPTool.PASS_TRACK.AddExtraPasswd(Passwd)
        Return Server
    End Function

End Class

''' <summary>
''' The picks of the device operations (frmScan, frmReset, frmUpdate) over the stored devices, and
''' how frmVerify reports a device that differs from the tool's records.
''' </summary>
<Collection("Program globals")>
Public Class DeviceOperationTests
    Inherits ToolData

    Private ReadOnly m_Sample As String = ToolData.AddSamples(DeviceTypes.DevPage, 1)(0)

    ''' <summary>Stores a found device as the scan stores it (Boxes_AddEdit) and returns it.</summary>
    Private Shared Function Store(Mac As String, State As ScanStates, Optional Verified As Boolean = True,
                                  Optional ResetRequired As Boolean = False, Optional UpdateRequired As Boolean = False) As dbBox
        Dim BoxRec As New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.1", .DevType = DeviceTypes.DevPage,
                                      .ScanState = State, .WasVerified = Verified, .ResetRequired = ResetRequired, .UpdateRequired = UpdateRequired}
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {BoxRec}, False))
        Return BoxRec
    End Function

    Private Shared Function MacsOf(Boxes As IEnumerable(Of dbBox)) As String()
        Return Boxes.Select(Function(b) b.MacNum).OrderBy(Function(m) m).ToArray()
    End Function

    <Fact>
    Public Sub ScanMissingLoadsTheDevicesNotLoadedAndMarksThoseThatDidNotAnswer()
        Dim Loaded As dbBox = Store("00-11-22-00-00-01", ScanStates.StateLoaded)
        Dim Unknown As dbBox = Store("00-11-22-00-00-02", ScanStates.StateUnknown)
        Dim Ignored As dbBox = Store("00-11-22-00-00-03", ScanStates.StateIgnored)
        Store("00-11-22-00-00-04", ScanStates.StateBadPasswd)
        Dim Known As Dictionary(Of String, dbBox) = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetAll(Known, New BoxConditions With {.IncludeIgnored = True}))

        ' Answering: the loaded, the unknown and the ignored device, a new one and the sample.
        Dim Found As New Dictionary(Of String, dbBox)
        For Each BoxRec As dbBox In {Loaded, Unknown, Ignored, New dbBox With {.MacNum = "00-11-22-00-00-05"}, New dbBox With {.MacNum = m_Sample}}
            Found.Add(BoxRec.MacNum, BoxRec)
        Next

        Assert.Equal({"00-11-22-00-00-02", "00-11-22-00-00-05"}, MacsOf(frmScan.PickBoxesToLoad(frmScan.ScanModes.Missing, Found, Known, Nothing)))
        Assert.Equal({"00-11-22-00-00-04"}, frmScan.PickLostMacs(frmScan.ScanModes.Missing, Found, Known, Nothing).ToArray())
        ' A scan of all devices loads the loaded one again; a selected scan only the selection.
        Assert.Equal(3, frmScan.PickBoxesToLoad(frmScan.ScanModes.All, Found, Known, Nothing).Count)
        Assert.Equal({"00-11-22-00-00-01"}, MacsOf(frmScan.PickBoxesToLoad(frmScan.ScanModes.Selected, Found, Known, New HashSet(Of String) From {"00-11-22-00-00-01", "00-11-22-00-00-04"})))
    End Sub

    <Fact>
    Public Sub ResetUpdatedListsTheVerifiedDevicesWhoseResetIsRequired()
        Store("00-11-22-00-00-01", ScanStates.StateLoaded, ResetRequired:=True)
        Store("00-11-22-00-00-02", ScanStates.StateLoaded)
        Store("00-11-22-00-00-03", ScanStates.StateLoaded, Verified:=False, ResetRequired:=True)
        Assert.True(modVIPTool.dbAccess.Boxes_SetResetRequired(True, m_Sample))
        Assert.True(modVIPTool.dbAccess.Boxes_SetWasVerified(m_Sample, True))

        Dim BoxRecs As List(Of dbBox) = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetAll(BoxRecs, frmReset.BuildResetConditions(frmReset.ResetModes.Updated, Nothing)))
        Assert.Equal({"00-11-22-00-00-01"}, MacsOf(BoxRecs))
        Assert.True(modVIPTool.dbAccess.Boxes_GetAll(BoxRecs, frmReset.BuildResetConditions(frmReset.ResetModes.Selected, New HashSet(Of String))))
        Assert.Empty(BoxRecs)
    End Sub

    <Fact>
    Public Sub UpdateChangedSendsToTheVerifiedDevicesWhoseUpdateIsRequired()
        Store("00-11-22-00-00-01", ScanStates.StateLoaded, UpdateRequired:=True)
        Store("00-11-22-00-00-02", ScanStates.StateLoaded)
        Store("00-11-22-00-00-03", ScanStates.StateLoaded, Verified:=False, UpdateRequired:=True)
        Assert.True(modVIPTool.dbAccess.Boxes_SetUpdateRequired(True, m_Sample))
        Assert.True(modVIPTool.dbAccess.Boxes_SetWasVerified(m_Sample, True))

        Dim BoxRecs As List(Of dbBox) = Nothing
        Assert.True(frmUpdate.GetUpdateDevices(VerifyTypes.UpdateChanged, Nothing, BoxRecs))
        Assert.Equal({"00-11-22-00-00-01"}, MacsOf(BoxRecs))
        Assert.True(frmUpdate.GetUpdateDevices(VerifyTypes.UpdateSelected, New HashSet(Of String), BoxRecs))
        Assert.Empty(BoxRecs)
    End Sub

    <Fact>
    Public Sub VerifyReportsADeviceChangedElsewhereOrWithOtherNetworkSettings()
        Dim BoxRec As dbBox = Nothing
        Dim ToolNet As dbNetwork = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetItem(BoxRec, m_Sample))
        Assert.True(modVIPTool.dbAccess.Network_GetItem(ToolNet, m_Sample))
        Dim Device As New dbVerifyInfo With {.LastUpdateName = BoxRec.LastUpdateName, .LastUpdateTime = BoxRec.LastUpdateTime, .NetVals = ToolNet.Clone()}
        Dim ResolveAll, ResolveNet As Boolean

        Assert.False(frmVerify.CompareWithDevice(BoxRec, ToolNet, Device, False, False, ResolveAll, ResolveNet))

        Device.NetVals.DNS1 = "127.0.0.53"
        Assert.True(frmVerify.CompareWithDevice(BoxRec, ToolNet, Device, False, False, ResolveAll, ResolveNet))
        Assert.False(ResolveAll)
        Assert.True(ResolveNet)
        ' A type that ignores DNS, or has a fixed network, is not compared on it.
        Assert.False(frmVerify.CompareWithDevice(BoxRec, ToolNet, Device, False, True, ResolveAll, ResolveNet))
        Assert.False(frmVerify.CompareWithDevice(BoxRec, ToolNet, Device, True, False, ResolveAll, ResolveNet))

        Device.LastUpdateName = "another tool"
        Assert.True(frmVerify.CompareWithDevice(BoxRec, ToolNet, Device, True, False, ResolveAll, ResolveNet))
        Assert.True(ResolveAll)
        Assert.False(ResolveNet)
    End Sub

End Class
