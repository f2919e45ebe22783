Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports Xunit

' The program keeps its state in modules (paths, DEVINFO, dbAccess), so its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start's database rules (My.Application Startup), through the functions the start calls:
''' a fresh data folder gets a copy of the default database, an older database is converted, a
''' newer one is refused unless it is replaced by the default, and a clean shutdown clears the
''' tool-active flag. Each test works in a data folder of its own.
''' </summary>
Public Class StartupTests
    Implements IDisposable

    Private ReadOnly m_DataHome As String = Path.Combine(Path.GetTempPath(), "vipstart_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_OldDataHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
    Private ReadOnly m_App As New Global.VIP102BTool.My.MyApplication

    Public Sub New()
        ' The start puts its data folder under LocalApplicationData, which Mono takes from
        ' XDG_DATA_HOME. The default database stands beside the program: here that is the test
        ' output, not the runner's folder that My.Application.Info names.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", m_DataHome)
        Assert.True(VoipShared.InitApplicationPaths(True))
        VoipShared.DEFAULT_DB = Path.Combine(Path.GetDirectoryName(GetType(StartupTests).Assembly.Location), "VIP102B_Default.db")
        Assert.True(VoipShared.InitDBPassword())
        modVIPTool.DEVINFO = New DeviceInfo
        Assert.True(modVIPTool.DEVINFO.InitDeviceInfo())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_App.DestoryDataConnection(True)
        SQLiteConnection.ClearAllPools()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", m_OldDataHome)
        If Directory.Exists(m_DataHome) Then Directory.Delete(m_DataHome, True)
    End Sub

    ''' <summary>Calls one of the start's own (private) steps.</summary>
    Private Function CallStart(Name As String, Args As Object()) As Object
        Dim Method As MethodInfo = GetType(Global.VIP102BTool.My.MyApplication).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Return Method.Invoke(m_App, Args)
    End Function

    ''' <summary>Opens the system database as the start does and returns its version.</summary>
    Private Shared Function OpenSystemDB() As BaseAccess
        Dim Access As New BaseAccess(VoipShared.SYSTEM_DB, VoipShared.DB_PASSWD, modVIPTool.DEVINFO, False)
        Assert.True(Access.Connect())
        Return Access
    End Function

    Private Shared Function ReadVersion() As Integer
        Dim Vers As Integer = -1
        Using Access As BaseAccess = OpenSystemDB()
            Assert.True(Access.DBVersion_GetDBVersion(Vers))
            Access.Disconnect()
        End Using
        Return Vers
    End Function

    Private Shared Sub InstallSystemDB(Version As Integer)
        File.Copy(VoipShared.DEFAULT_DB, VoipShared.SYSTEM_DB)
        ToolData.RunSql(VoipShared.SYSTEM_DB, "UPDATE DBVERSION SET DBVersion = @p0", Version)
    End Sub

    <Fact>
    Public Sub FreshDataFolderGetsACopyOfTheDefaultDatabase()
        Assert.True(Directory.Exists(VoipShared.PATH_DATA))
        Assert.False(File.Exists(VoipShared.SYSTEM_DB))

        Dim Args As Object() = {Nothing}
        Assert.True(CBool(CallStart("CreateDefaultDatabase", Args)))
        Assert.Equal("", CStr(Args(0)))
        Assert.Equal(271, ReadVersion())

        ' Without the default database beside the program the start cannot go on.
        File.Delete(VoipShared.SYSTEM_DB)
        VoipShared.DEFAULT_DB = Path.Combine(m_DataHome, "missing.db")
        Assert.False(CBool(CallStart("CreateDefaultDatabase", Args)))
        Assert.Equal("MISSING FILE : " & VoipShared.DEFAULT_DB, CStr(Args(0)))
        Assert.False(File.Exists(VoipShared.SYSTEM_DB))
    End Sub

    <Fact>
    Public Sub OlderDatabaseIsConvertedKeepingItsNetworks()
        InstallSystemDB(270)
        ToolData.RunSql(VoipShared.SYSTEM_DB, "INSERT INTO SUBNETS (SubnetID, Active, CIDR, Subnet, NetMask, Description) VALUES (1, 1, 24, @p0, @p1, @p2)",
               "10.1.2.0", "255.255.255.0", "old network")
        Assert.Equal(270, ReadVersion())

        Assert.True(CBool(CallStart("ConvertSystemDatabase", {VoipShared.DBFileTypes.Current, modVIPTool.GetLocalToolLoadItems()})))

        Assert.Equal(271, ReadVersion())
        Using Access As BaseAccess = OpenSystemDB()
            Dim Subnets As List(Of DataItems.dbSubnet) = Nothing
            Assert.True(Access.Subnets_GetAllForLookup(Subnets, False))
            Assert.Equal("old network", Assert.Single(Subnets).Description)
            Access.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub NewerDatabaseIsRefusedUnlessReplacedByTheDefault()
        InstallSystemDB(272)
        ToolData.RunSql(VoipShared.SYSTEM_DB, "INSERT INTO SUBNETS (SubnetID, Subnet, Description) VALUES (1, @p0, @p1)", "10.1.2.0", "newer network")

        ' Read as the start reads it: above 271, which the start only accepts by replacing it.
        Assert.Equal(272, ReadVersion())

        Dim Args As Object() = {VoipShared.DBFileTypes.Current, Nothing}
        Assert.True(CBool(CallStart("ReplaceSysDatabaseWithDefault", Args)))
        Assert.Equal("", CStr(Args(1)))
        Assert.Equal(271, ReadVersion())
        Using Access As BaseAccess = OpenSystemDB()
            Assert.Equal(0, Access.Subnets_GetNum())
            Access.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub ShutdownClearsTheToolActiveFlag()
        InstallSystemDB(271)

        ' The start marks the database active on its main connection ...
        modVIPTool.dbAccess = OpenSystemDB()
        Assert.True(modVIPTool.dbAccess.DBInfo_SetToolActive(True))
        Using Access As BaseAccess = OpenSystemDB()
            Assert.True(Access.DBInfo_GetToolActive())
            Access.Disconnect()
        End Using

        ' ... and Shutdown clears the flag, so the next start does not repair the database.
        CallStart("MyApplication_Shutdown", {m_App, EventArgs.Empty})
        Assert.Null(modVIPTool.dbAccess)
        Using Access As BaseAccess = OpenSystemDB()
            Assert.False(Access.DBInfo_GetToolActive())
            Access.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub StartReadsBackTheRequireSecureCommSetting()
        ' Manage Secure Communications stores the option; the next start puts it in force.
        Dim Saved As Boolean = modRegSettings.GetBoolFromReg(modRegSettings.REG_KEY_SECURE_COMM, False)
        Try
            Assert.True(modRegSettings.SaveBoolToReg(modRegSettings.REG_KEY_SECURE_COMM, True))
            modVIPTool.USE_SECURE_COMM = False
            modRegSettings.InitRegistryValues()
            Assert.True(modVIPTool.USE_SECURE_COMM)
        Finally
            modRegSettings.SaveBoolToReg(modRegSettings.REG_KEY_SECURE_COMM, Saved)
            modVIPTool.USE_SECURE_COMM = False
        End Try
    End Sub

End Class
