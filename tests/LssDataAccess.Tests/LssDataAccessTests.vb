Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataItemsLSS
Imports VoipDeviceInfo
Imports VoipDeviceInfo.LSSDevice
Imports Xunit

''' <summary>
''' The LSS methods of BaseAccess (BaseAccess.LSS.vb) on a copy of the default database the build
''' makes from 010_VoipDataAccess/schema/VIP102B_Default.sql.
''' </summary>
Public Class LssDataAccessTests
    Implements IDisposable

    Private Const MAC As String = "00-11-22-33-44-55"
    ''' <summary>
    ''' Each test instance gets its own temporary copy, named with a new GUID.
    ''' </summary>
    Private ReadOnly m_DbFile As String = Path.Combine(Path.GetTempPath(), "lssdb_" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly m_Access As BaseAccess

    Public Sub New()
        ' The copy comes from the built default database beside the test assembly, as in the
        ' default-database tests.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(LssDataAccessTests).Assembly.Location), "VIP102B_Default.db"), m_DbFile)
        Dim Info As DeviceInfo = Nothing
        m_Access = New BaseAccess(m_DbFile, "", Info)
        Dim Connected As Boolean = m_Access.Connect()
        ' xunit calls no Dispose when the constructor fails, so the copy is removed here.
        If Not Connected Then Dispose()
        Assert.True(Connected)
    End Sub

    ''' <summary>
    ''' The access object closes first, and the SQLite pools are cleared before the delete, so no
    ''' open connection, including those RunSql opened, keeps the file in use.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Access.Disconnect()
        m_Access.Dispose()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        File.Delete(m_DbFile)
    End Sub

    ''' <summary>Every writable property of Expected equals the one of Actual.</summary>
    Private Shared Sub AssertSameFields(Expected As Object, Actual As Object)
        Assert.NotNull(Actual)
        ' Properties of a generic type, such as lists, are left out, so only scalar fields are
        ' compared, each named in the failure message.
        For Each Prop In Expected.GetType().GetProperties().Where(Function(P) P.CanWrite AndAlso Not P.PropertyType.IsGenericType)
            Assert.True(Equals(Prop.GetValue(Expected), Prop.GetValue(Actual)), Prop.Name)
        Next
    End Sub

    ''' <summary>Runs SQL straight on the test database (rows no BaseAccess method writes, and counts).</summary>
    Private Function RunSql(SQL As String, Optional MacValue As String = MAC) As Long
        ' Each call opens and closes its own connection beside m_Access, so what it writes is
        ' already stored when the next BaseAccess call reads.
        Using Conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & m_DbFile & ";Version=3;")
            Conn.Open()
            Using Cmd As New System.Data.SQLite.SQLiteCommand(SQL, Conn)
                ' @mac is bound on every call, whether or not the SQL uses it; the value defaults
                ' to MAC.
                Cmd.Parameters.AddWithValue("@mac", MacValue)
                ' A statement that starts with upper-case SELECT runs as a scalar query whose
                ' first value becomes a Long. Any other statement returns its count of changed
                ' rows.
                If SQL.StartsWith("SELECT") Then Return CLng(Cmd.ExecuteScalar())
                Return Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub PropertiesRoundTripAndEndpointRenumbersResourceAndScenarioCodes()
        ' The box row comes first, and every LSS row below refers to it by MacNum.
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = MAC, .DevType = DeviceEnums.DeviceTypes.DevVEM}))
        Dim Props As New dbLSSProperty With {.MacNum = MAC, .PanelInterface = 3, .PanelProtocol = 2, .PanelIP = "127.0.0.1",
            .PanelPort = 8080, .PanelSerialFormat = "9600,n,8,1", .EvacAllMsgID = 4, .EvacAllAudioGrp = "0007",
            .TrackPanelSilence = True, .UseKeyDisableSwitch = True, .EndpointFunction = 1, .StopStreamOnPage = True,
            .CtrlPriority = 30, .CtrlRequestTimeout = 45, .PrimACU = "acu", .DisplayAllEvents = True}
        Dim ReadBack As dbLSSProperty = Nothing
        ' Before any properties row exists, GetItem returns False.
        Assert.False(m_Access.LssProperties_GetItem(MAC, ReadBack))
        Assert.True(m_Access.LssProperties_AddEdit(Props))
        Props.PanelPort = 9000
        Props.TrackPanelSilence = False
        ' The second AddEdit, with PanelPort 9000 and TrackPanelSilence False, must update the row
        ' the first call inserted. The read-back then holds the changed values.
        Assert.True(m_Access.LssProperties_AddEdit(Props))
        Assert.True(m_Access.LssProperties_GetItem(MAC, ReadBack))
        AssertSameFields(Props, ReadBack)

        ' The input sits on accessory 3, index 2, with no dial code; the synch step below writes
        ' one.
        Assert.True(m_Access.LssInputs_Add(New List(Of dbLSSInput) From {New dbLSSInput With {.MacNum = MAC, .AccessoryNum = 3, .ResourceIndex = 2}}))
        ' This scenario entry belongs to another box but points at MAC through ItemMac. Its source
        ' code 00010300002 is the one expected to change.
        RunSql("INSERT INTO SCENARIOENTRYS (MacNum, Scenario, EntryIndex, SourceDialCode, ItemMac) VALUES ('AA-AA-AA-AA-AA-AA', 1, 1, '00010300002', @mac)")
        Assert.True(m_Access.LssModuleNum_AddEdit(New dbLSSModuleNum With {.MacNum = MAC, .EndPointNum = 1}))
        ' The second AddEdit for the same MAC replaces endpoint 1 with 12, so GetEndpoints maps
        ' MAC to 12.
        Assert.True(m_Access.LssModuleNum_AddEdit(New dbLSSModuleNum With {.MacNum = MAC, .EndPointNum = 12}))
        Dim Endpoints As Dictionary(Of String, Integer) = Nothing
        Assert.True(m_Access.LssModuleNum_GetEndpoints(Endpoints))
        Assert.Equal(12, Endpoints(MAC))

        Dim DidUpdate As Boolean
        ' After the synch, the input's code must read 00120300002. That code differs from the
        ' scenario entry's old 00010300002 only in its first four digits, where 0001 becomes 0012.
        Assert.True(m_Access.LssModuleNum_SynchResourceCodes(MAC, DidUpdate))
        Assert.True(DidUpdate)
        Dim Input As dbLSSInput = Nothing
        Assert.True(m_Access.LssInputs_GetItem(MAC, 3, 2, Input))
        Assert.Equal("00120300002", Input.DialCode)
        Dim Changed As List(Of String) = Nothing
        ' The changed list holds the owning box of each updated entry: here only
        ' AA-AA-AA-AA-AA-AA, not MAC.
        Assert.True(m_Access.ScenarioEntrys_SynchDialCodes(MAC, Changed))
        Assert.Equal({"AA-AA-AA-AA-AA-AA"}, Changed)
        ' The count confirms the stored entry now carries the new code.
        Assert.Equal(1, RunSql("SELECT COUNT(*) FROM SCENARIOENTRYS WHERE SourceDialCode='00120300002'"))
    End Sub

    <Fact>
    Public Sub AccessoriesAndTypesRoundTripAndRemovingResourcesEmptiesTheAccessory()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = MAC, .DevType = DeviceEnums.DeviceTypes.DevVEM}))
        Dim Types As List(Of dbAccessoryType) = Nothing
        Assert.True(m_Access.AccessoryTypes_GetAll(Types))
        Dim TypeMap As Dictionary(Of Integer, dbAccessoryType) = Nothing
        ' The list overload and the overload keyed by Integer must give the same count, so no type
        ' is lost when types are keyed by number.
        Assert.True(m_Access.AccessoryTypes_GetAll(TypeMap))
        Assert.Equal(Types.Count, TypeMap.Count)
        Dim Rom8 As dbAccessoryType = Nothing
        ' The ROM8 row must have 8 relays and be an expansion type. A type number with no row,
        ' such as 999, returns False.
        Assert.True(m_Access.AccessoryTypes_GetItem(LSSDeviceInfo.LSSAccessoryTypes.ROM8, Rom8))
        Assert.Equal(8, Rom8.Relays)
        Assert.True(Rom8.IsExpansion)
        Assert.False(m_Access.AccessoryTypes_GetItem(999, Rom8))

        Dim Acc As New dbAccessory With {.MacNum = MAC, .AccessoryNum = 5, .AccessoryType = 4, .DetectedType = 0}
        Assert.True(m_Access.Accessories_AddEdit(Acc))
        Acc.AccessoryType = LSSDeviceInfo.LSSAccessoryTypes.ROM8
        Acc.DetectedType = LSSDeviceInfo.LSSAccessoryTypes.ROM8
        ' The second AddEdit of accessory 5, changing both types to ROM8, must edit the existing
        ' row and not add another.
        Assert.True(m_Access.Accessories_AddEdit(Acc))
        Assert.True(m_Access.Accessories_AddEdit(New dbAccessory With {.MacNum = MAC, .AccessoryNum = 2, .AccessoryType = 6}))
        Dim AccList As List(Of dbAccessory) = Nothing
        Assert.True(m_Access.Accessories_GetAll(MAC, AccList))
        ' Accessory 2 was added after 5, yet the list comes back ordered by AccessoryNum, as {2,
        ' 5}.
        Assert.Equal({2, 5}, AccList.Select(Function(A) A.AccessoryNum))
        ' The read-back carries the label of its type, so the expected object gets "ROM8" before
        ' AccList(1), accessory 5, is compared.
        Acc.TypeLabel = "ROM8"
        AssertSameFields(Acc, AccList(1))
        Dim AccMap As Dictionary(Of Integer, dbAccessory) = Nothing
        Assert.True(m_Access.Accessories_GetAllForBox(MAC, AccMap))
        ' The dictionary is keyed by accessory number, and accessory 2's type 6 reads with the
        ' label NOM2.
        Assert.Equal("NOM2", AccMap(2).TypeLabel)

        ' Indexes need not be continuous: the highest one counts.
        Assert.True(m_Access.LssRelays_Add(New List(Of dbLSSRelay) From {
            New dbLSSRelay With {.MacNum = MAC, .AccessoryNum = 5, .ResourceIndex = 1},
            New dbLSSRelay With {.MacNum = MAC, .AccessoryNum = 5, .ResourceIndex = 7}}))
        ' This group membership on relay 7 of accessory 5 lets the test check that removing
        ' resources also removes memberships.
        Assert.True(m_Access.LssGroupMemList_Add(New List(Of dbLSSGroupMemList) From {
            New dbLSSGroupMemList With {.MacNum = MAC, .AccessoryNum = 5, .ResourceType = LSSDeviceInfo.LSSResourceTypes.Relay, .ResourceIndex = 7, .GroupID = "0001"}}))
        Dim Needed As Dictionary(Of Integer, Integer) = Nothing
        ' The map pairs each accessory of the box with the highest relay index it holds. Accessory
        ' 5 has indexes 1 and 7, so 7; accessory 2 has no relays, so 0.
        Assert.True(m_Access.AccessoryResources_GetNeededNums(MAC, LSSDeviceInfo.LSSResourceTypes.Relay, Needed))
        Assert.Equal(7, Needed(5))
        Assert.Equal(0, Needed(2))

        ' Resources are removed before the accessory is deleted. Afterwards only accessory 2
        ' remains in the map, and no membership row is left in the whole table.
        Assert.True(m_Access.AccessoryResources_Remove(MAC, 5))
        Assert.True(m_Access.Accessories_Delete(MAC, 5))
        Assert.True(m_Access.AccessoryResources_GetNeededNums(MAC, LSSDeviceInfo.LSSResourceTypes.Relay, Needed))
        Assert.Equal({2}, Needed.Keys)
        Assert.Equal(0, RunSql("SELECT COUNT(*) FROM LSSGROUPMEMLIST"))
    End Sub

    <Fact>
    Public Sub EachResourceKindIsAddedEditedAndReadBack()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = MAC, .DevType = DeviceEnums.DeviceTypes.DevVEM}))
        Dim Input As New dbLSSInput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .DialCode = "00010100001", .Description = "Zone 1", .InputMode = 2, .AlarmZone = 12}
        Dim Relay As New dbLSSRelay With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .Description = "R", .RelayMode = 1, .ActivateScenarioID = 3, .TrackScenario = True, .PulseSecs = 5, .OffScenarioID = 4}
        Dim AudioIn As New dbLSSAudioInput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .InputType = 3, .IsManPage = True, .AntiFeedback = True, .InVol = -12, .Vox = True}
        Dim AudioOut As New dbLSSAudioOutput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .OutVol = 6, .Monitor = True}
        Dim Nac As New dbNAC With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .SyncProtocol = 2, .Pattern = 3, .AudibleDevices = True, .VisualDevices = True, .ControlMode = 1, .ActivateScenarioID = 2, .OffScenarioID = 9}
        Dim Zone As New dbZoneAnnunciator With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1, .Mode = 1, .GroupID = "0005", .MimicKey = 2, .SilenceAudibleOnly = True, .ProgMode = 3}

        ' Each kind first gets a bare row from Add. AddEdit with the full object must then update
        ' that row in place.
        Assert.True(m_Access.LssInputs_Add(New List(Of dbLSSInput) From {New dbLSSInput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1}}))
        Assert.True(m_Access.LssInputs_AddEdit(Input))
        Assert.True(m_Access.LssRelays_Add(New List(Of dbLSSRelay) From {New dbLSSRelay With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1}}))
        Assert.True(m_Access.LssRelays_AddEdit(Relay))
        Assert.True(m_Access.LssAudioInputs_Add(New List(Of dbLSSAudioInput) From {New dbLSSAudioInput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1}}))
        Assert.True(m_Access.LssAudioInputs_AddEdit(AudioIn))
        Assert.True(m_Access.LssAudioOutputs_Add(New List(Of dbLSSAudioOutput) From {New dbLSSAudioOutput With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1}}))
        Assert.True(m_Access.LssAudioOutputs_AddEdit(AudioOut))
        Assert.True(m_Access.NACS_Add(New List(Of dbNAC) From {New dbNAC With {.MacNum = MAC, .AccessoryNum = 1, .ResourceIndex = 1}}))
        Assert.True(m_Access.NACS_AddEdit(Nac))
        ' No Add before AddEdit here: AddEdit also inserts.
        Assert.True(m_Access.ZoneAnnunciators_AddEdit(Zone))

        Dim InputBack As dbLSSInput = Nothing, RelayBack As dbLSSRelay = Nothing, AudioInBack As dbLSSAudioInput = Nothing
        Dim AudioOutBack As dbLSSAudioOutput = Nothing, NacBack As dbNAC = Nothing, ZoneBack As dbZoneAnnunciator = Nothing
        ' Each kind is read back by MAC, accessory 1 and index 1 and must match every scalar field
        ' written.
        Assert.True(m_Access.LssInputs_GetItem(MAC, 1, 1, InputBack))
        AssertSameFields(Input, InputBack)
        Assert.True(m_Access.LssRelays_GetItem(MAC, 1, 1, RelayBack))
        AssertSameFields(Relay, RelayBack)
        Assert.True(m_Access.LssAudioInputs_GetItem(MAC, 1, 1, AudioInBack))
        AssertSameFields(AudioIn, AudioInBack)
        Assert.True(m_Access.LssAudioOutputs_GetItem(MAC, 1, 1, AudioOutBack))
        AssertSameFields(AudioOut, AudioOutBack)
        Assert.True(m_Access.NACS_GetItem(MAC, 1, 1, NacBack))
        AssertSameFields(Nac, NacBack)
        Assert.True(m_Access.ZoneAnnunciators_GetItem(MAC, 1, 1, ZoneBack))
        AssertSameFields(Zone, ZoneBack)
        ' Index 2 was never written, so GetItem returns False.
        Assert.False(m_Access.ZoneAnnunciators_GetItem(MAC, 1, 2, ZoneBack))

        ' ClearMonitors on accessory 1 must reset the Monitor flag set to True above.
        Assert.True(m_Access.LssAudioOutputs_ClearMonitors(MAC, 1))
        Assert.True(m_Access.LssAudioOutputs_GetItem(MAC, 1, 1, AudioOutBack))
        Assert.False(AudioOutBack.Monitor)
    End Sub

    <Fact>
    Public Sub GroupMembershipsAudioFilesAndScenariosAreReadForTheirResourceAndBox()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = MAC, .DevType = DeviceEnums.DeviceTypes.DevVEM}))
        Dim Relay As Integer = LSSDeviceInfo.LSSResourceTypes.Relay
        ' Mem builds a membership row for a relay on accessory 1 of MAC.
        Dim Mem = Function(Index As Integer, Group As String) New dbLSSGroupMemList With {.MacNum = MAC, .AccessoryNum = 1, .ResourceType = Relay, .ResourceIndex = Index, .GroupID = Group}
        Assert.True(m_Access.LssGroupMemList_Add(New List(Of dbLSSGroupMemList) From {Mem(1, "0002"), Mem(1, "0001"), Mem(2, "0003")}))
        Dim Groups As List(Of String) = Nothing
        Assert.True(m_Access.LssGroupMemList_GetMembers(MAC, 1, Relay, 1, Groups))
        ' Relay 1's groups went in as 0002 then 0001 but come back sorted, and relay 2's 0003 is
        ' not among them.
        Assert.Equal({"0001", "0002"}, Groups)
        ' Delete removes relay 1's memberships only; relay 2 still reads {"0003"}.
        Assert.True(m_Access.LssGroupMemList_Delete(MAC, 1, Relay, 1))
        Assert.True(m_Access.LssGroupMemList_GetMembers(MAC, 1, Relay, 1, Groups))
        Assert.Empty(Groups)
        Assert.True(m_Access.LssGroupMemList_GetMembers(MAC, 1, Relay, 2, Groups))
        Assert.Equal({"0003"}, Groups)

        ' MAC's two files go in with MessageIDs 2 then 1, beside a file of another box. The read
        ' must return only MAC's files, ordered 1, 2.
        RunSql("INSERT INTO AUDIOFILES (MacNum, MessageID, Filename, Description, RepeatMode, Priority) VALUES (@mac, 2, 'b.wav', 'Evacuate', 1, 5), (@mac, 1, 'a.wav', 'Alert', 0, 1), ('AA-AA-AA-AA-AA-AA', 3, 'c.wav', 'Other', 0, 0)")
        Dim Files As List(Of dbAudioFile) = Nothing
        Assert.True(m_Access.AudioFiles_GetAllForBox(MAC, Files))
        Assert.Equal({1, 2}, Files.Select(Function(F) F.MessageID))
        ' After ordering, Files(1) is message 2, compared field by field.
        AssertSameFields(New dbAudioFile With {.MacNum = MAC, .MessageID = 2, .Filename = "b.wav", .Description = "Evacuate", .RepeatMode = 1, .Priority = 5}, Files(1))

        ' Scenario 2 has an empty description, which ToString shows below as "Scenario 2".
        RunSql("INSERT INTO SCENARIOS (MacNum, ScenarioID, Description, Stateful) VALUES (@mac, 1, 'Fire', 1), (@mac, 2, '', 0)")
        RunSql("INSERT INTO SCENARIOENTRYS (MacNum, Scenario, EntryIndex, SourceDialCode, ItemMac) VALUES (@mac, 1, 2, '00010100002', @mac), (@mac, 1, 1, '00010100001', @mac)")
        Dim Scenarios As List(Of dbScenario) = Nothing
        ' With False, True, only Fire is listed and its entries stay empty.
        Assert.True(m_Access.Scenarios_GetAllForBox(MAC, False, True, Scenarios))
        Assert.Equal({"Fire"}, Scenarios.Select(Function(S) S.ToString))
        Assert.Empty(Scenarios(0).ScenarioEntrys)
        ' With True, False, both scenarios are listed, and Fire's entries are loaded ordered by
        ' EntryIndex, although they were inserted as 2 then 1.
        Assert.True(m_Access.Scenarios_GetAllForBox(MAC, True, False, Scenarios))
        Assert.Equal({"Fire", "Scenario 2"}, Scenarios.Select(Function(S) S.ToString))
        Assert.Equal({"00010100001", "00010100002"}, Scenarios(0).ScenarioEntrys.Select(Function(E) E.SourceDialCode))
    End Sub

    <Fact>
    Public Sub DeletingABoxRemovesItsLssRowsOnly()
        ' Each of these tables gets rows keyed by MacNum, and each must be cleared for the deleted
        ' box.
        Dim Tables As String() = {"ACCESSORIES", "AUDIOFILES", "LSSAUDIOINPUTS", "LSSAUDIOOUTPUTS", "LSSGROUPMEMLIST", "LSSINPUTS",
            "LSSMODULENUM", "LSSPROPERTIES", "LSSRELAYS", "NACS", "SCENARIOENTRYS", "SCENARIOS", "ZONEANNUNCIATORS"}
        Dim Other As String = "AA-AA-AA-AA-AA-AA"
        ' Both boxes get one row per table with only MacNum filled, so the check depends only on
        ' MacNum.
        For Each BoxMac As String In {MAC, Other}
            Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = BoxMac, .IPAddr = "127.0.0.1", .DevType = DeviceEnums.DeviceTypes.DevVEM}))
            For Each Table As String In Tables
                RunSql("INSERT INTO " & Table & " (MacNum) VALUES (@mac)", BoxMac)
            Next
        Next
        ' After MAC's box is deleted, every table must hold 0 rows for MAC and still exactly 1 for
        ' the other box.
        Assert.True(m_Access.Boxes_Delete(MAC))
        For Each Table As String In Tables
            ' Assert.True takes the table name as its message, so a failure names the table.
            Assert.True(0 = RunSql("SELECT COUNT(*) FROM " & Table & " WHERE MacNum=@mac"), Table)
            Assert.True(1 = RunSql("SELECT COUNT(*) FROM " & Table & " WHERE MacNum=@mac", Other), Table)
        Next
    End Sub

End Class
