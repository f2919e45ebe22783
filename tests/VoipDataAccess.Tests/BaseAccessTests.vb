Imports System.Data.SQLite
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Runs BaseAccess against a small SQLite database made here with just the tables the tested
''' methods use (the full default database, VIP102B_Default.db, is built from
''' 010_VoipDataAccess/schema).
''' </summary>
Public Class BaseAccessTests
    Implements IDisposable

    Private Const MAC As String = "00-11-22-33-44-55"

    ''' <summary>
    ''' A GUID name gives each test instance its own database file, which Dispose deletes.
    ''' </summary>
    Private ReadOnly m_Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "vda_" & Guid.NewGuid.ToString("N") & ".db")
    Private ReadOnly m_Db As BaseAccess

    Public Sub New()
        ' Each entry is the rest of a CREATE TABLE statement, holding a table name and its
        ' columns. Only the tables the tested members touch are made. Many columns have no
        ' declared type, which SQLite accepts, storing values as given.
        Dim Tables As String() = {
            "BOXES (MacNum TEXT PRIMARY KEY, IPAddress, BoxName, Model, DevType, OrigType, Channels, Inputs, Relays, Flashers, " &
                "InputChannels, InputConfig, SoftwareMajor, SoftwareMinor, SoftwareBuild, ToolVersMajor, ToolVersMinor, ScanState, " &
                "UpdateRequired, ResetRequired, JustScanned, lastupdatename, lastupdatetime, dialcodelength, StartupRev, DomainName, " &
                "HostName, WasVerified, WasReplaced, ReplaceMajor, ReplaceMinor, ReplaceBuild, ReplaceStartup, FirmSuggest, SecureStamp, " &
                "PlatformRev, PlatformTag, UseDefaults, OneWayFlag, UseSecure, AskedUnsecure, VirtRelays, FirmwareTag, TimeRev, " &
                "WasRecovered, AuxInputs, SerialPorts, HasDefaultGroup, EncryptGroup, CommState)",
            "NETWORK (MacNum TEXT PRIMARY KEY, OrigDHCP, FileDHCP, EditDHCP, FileIP, EditIP, netmask, gateway, syslogd, syslogdip, " &
                "syslogdport, syslogdtransport, v1ctlport, v1mcast, v2ctlport, v2ctlmcast, v2audioport, v2audiomcast, setupport, " &
                "secsetupport, RouterPort, setupmcast, DNS1, DNS2, TimeServer, Beacon, TOSBits, StunServer, debugport, debugsecport, " &
                "debugmcast, SIPExternIP, DHCPTimeout, DefaultIP, DefaultNM, DefaultGW, LLMNR, NtpOrder, HttpsDefault, HttpsFlag, HttpsOnly)",
            "SUBNETS (SubnetID INTEGER PRIMARY KEY, Active BOOLEAN, Subnet TEXT, Description TEXT, SeqNum TEXT, NetMask TEXT, " &
                "Gateway TEXT, DNS1 TEXT, DNS2 TEXT, CIDR INTEGER, LegacySubnet TEXT, LegacySeqNum TEXT, ScanPrimary BOOLEAN, " &
                "ScanSecondary BOOLEAN, ScanRouter BOOLEAN, UseRangePorts BOOLEAN)",
            "CODETRANS (MacNum TEXT, DialCode TEXT, Destination TEXT, PRIMARY KEY (MacNum, DialCode))",
            "DEVCONDS (CondType INTEGER, DevType INTEGER, VersMajor INTEGER, VersMinor INTEGER, VersBuild INTEGER, PRIMARY KEY (CondType, DevType))",
            "FEATURES (MacNum TEXT, FeatType INTEGER, FeatState BOOLEAN, FeatData INTEGER, FeatString TEXT, PRIMARY KEY (MacNum, FeatType))",
            "CHANNELS (MacNum TEXT, Channel INTEGER, DialCode TEXT, PRIMARY KEY (MacNum, Channel))"}
        ' The tables are created through a separate connection that is closed before BaseAccess
        ' opens the file.
        SQLiteConnection.CreateFile(m_Path)
        Using Conn As New SQLiteConnection("Data Source=" & m_Path & ";Version=3;")
            Conn.Open()
            For Each Table As String In Tables
                Using Cmd As New SQLiteCommand("CREATE TABLE " & Table, Conn)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim DevInfo As New DeviceInfo
        DevInfo.InitDeviceInfo()
        ' The password is empty because the file was created above without one.
        m_Db = New BaseAccess(m_Path, "", DevInfo)
        Assert.True(m_Db.Connect())
    End Sub

    ''' <summary>
    ''' Pooled connections are cleared before the delete, so no pooled handle keeps the file open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Db.Dispose()
        SQLiteConnection.ClearAllPools()
        IO.File.Delete(m_Path)
    End Sub

    Private Sub Execute(Sql As String, P1 As Integer, P2 As Integer)
        Using Conn As New SQLiteConnection("Data Source=" & m_Path & ";Version=3;")
            Conn.Open()
            Using Cmd As New SQLiteCommand(Sql, Conn)
                Cmd.Parameters.AddWithValue("@a", P1)
                Cmd.Parameters.AddWithValue("@b", P2)
                Cmd.Parameters.AddWithValue("@mac", MAC)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each box made here has version Major.0.0 and ScanState StateLoaded. The device condition
    ''' tests compare that version with the condition's, and treat StateLoaded boxes as initialised.
    ''' </summary>
    Private Function NewBox(MacNum As String, DevType As Integer, Major As Integer) As dbBox
        Return New dbBox With {.MacNum = MacNum, .IPAddr = "127.0.0.1", .BoxName = "Lobby", .DevType = DevType,
                               .Channels = 1, .SoftwareMajor = Major, .SoftwareMinor = 0, .SoftwareBuild = 0,
                               .ScanState = ScanStates.StateLoaded}
    End Function

    <Fact>
    Public Sub Boxes_RoundTrip()
        Assert.True(m_Db.Boxes_Add(NewBox(MAC, DeviceTypes.DevPage, 3)))

        Dim Box As dbBox = Nothing
        Assert.True(m_Db.Boxes_GetItem(Box, MAC))
        Assert.Equal("Lobby", Box.BoxName)
        Assert.Equal("127.0.0.1", Box.IPAddr)
        Assert.Equal(CInt(ScanStates.StateLoaded), CInt(Box.ScanState))
        ' The box was added as StateLoaded, so it is counted. An unknown MAC makes Boxes_GetItem
        ' return False.
        Assert.Equal(1, m_Db.Boxes_GetNumLoaded(False))
        Assert.False(m_Db.Boxes_GetItem(Box, "00-00-00-00-00-01"))
    End Sub

    <Fact>
    Public Sub NetworkAndSubnet_RoundTrip()
        Dim Net As New dbNetwork With {.MacNum = MAC, .EditDHCP = False, .EditIP = "127.0.0.1", .NetMask = "255.0.0.0",
                                       .Gateway = "127.0.0.254", .DNS1 = "127.0.0.53"}
        Assert.True(m_Db.Network_Add(Net))
        Dim NetBack As dbNetwork = Nothing
        Assert.True(m_Db.Network_GetItem(NetBack, MAC))
        Assert.Equal("255.0.0.0", NetBack.NetMask)
        Assert.Equal("127.0.0.53", NetBack.DNS1)
        Assert.False(NetBack.EditDHCP)

        Dim Subnet As New dbSubnet With {.SubnetID = 1, .Subnet = "127.0.0.0", .NetMask = "255.0.0.0", .CIDR = 8,
                                         .Description = "Loopback", .ScanRouter = True}
        ' Calling AddEdit twice with the same SubnetID updates the row instead of adding one. The
        ' description changes, ScanRouter is kept, and the count stays 1.
        Assert.True(m_Db.Subnets_AddEdit(Subnet))
        Subnet.Description = "Renamed"
        Assert.True(m_Db.Subnets_AddEdit(Subnet))
        Dim SubBack As dbSubnet = Nothing
        Assert.True(m_Db.Subnets_GetItem(SubBack, 1))
        Assert.Equal("Renamed", SubBack.Description)
        Assert.True(SubBack.ScanRouter)
        Assert.Equal(1, m_Db.Subnets_GetNum())
    End Sub

    <Fact>
    Public Sub DialCodes_RoundTrip()
        Dim Recs As New List(Of dbCodeTrans) From {
            New dbCodeTrans With {.MacNum = MAC, .DialCode = "123", .Destination = "sip:desk@127.0.0.1"},
            New dbCodeTrans With {.MacNum = MAC, .DialCode = "456", .Destination = "sip:gate@127.0.0.1"}}
        Assert.True(m_Db.CodeTrans_Add(Recs))

        Dim Back As List(Of dbCodeTrans) = Nothing
        Assert.True(m_Db.CodeTrans_GetByBox(Back, MAC))
        ' The codes come back in the order 123, 456.
        Assert.Equal({"123", "456"}, Back.Select(Function(R) R.DialCode).ToArray)
        Assert.True(m_Db.CodeTrans_CodeInUse("456"))

        ' The delete is keyed by the dial code alone, with no MAC given.
        Assert.True(m_Db.CodeTrans_Delete("456"))
        Assert.False(m_Db.CodeTrans_CodeInUse("456"))
    End Sub

    <Fact>
    Public Sub Transactions_SavepointRollsBackOnlyItsOwnWork()
        Dim Tid As String = ""
        Assert.True(m_Db.Transaction_MultiBegin())

        Assert.True(m_Db.Transaction_Begin(Tid))
        Assert.True(m_Db.Boxes_Add(NewBox(MAC, DeviceTypes.DevPage, 3)))
        Assert.True(m_Db.Transaction_Commit(Tid))

        Assert.True(m_Db.Transaction_Begin(Tid))
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-66", DeviceTypes.DevPage, 3)))
        Assert.False(m_Db.Transaction_Commit("SP_other"))          'only the active savepoint commits
        ' Rolling back the second savepoint drops only the box ...66. The first box survives
        ' MultiEnd(True), which gives a total of 1.
        Assert.True(m_Db.Transaction_Rollback(Tid))
        Assert.True(m_Db.Transaction_MultiEnd(True))
        Assert.Equal(1, m_Db.Boxes_GetNumTotal())

        ' Here box ...77 is committed to its savepoint, but MultiEnd(False) discards the whole
        ' outer transaction, so the total stays 1.
        Assert.True(m_Db.Transaction_MultiBegin())
        Assert.True(m_Db.Transaction_Begin(Tid))
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-77", DeviceTypes.DevPage, 3)))
        Assert.True(m_Db.Transaction_Commit(Tid))
        Assert.True(m_Db.Transaction_MultiEnd(False))                'released savepoints are undone with the whole
        Assert.Equal(1, m_Db.Boxes_GetNumTotal())
    End Sub

    <Fact>
    Public Sub DevCondition_MatchesTypeVersionOrFeature()
        'GPIO support: devices of type DevPage from version 2.5.0, or any device with the feature enabled
        Dim Cond As DevConditionTypes = DevConditionTypes.GPIOSupport
        ' This condition row means GPIO support for DevPage from version 2.5.0. It counts 0 while
        ' no boxes exist.
        Execute("INSERT INTO DEVCONDS VALUES (@a, @b, 2, 5, 0)", CInt(Cond), CInt(DeviceTypes.DevPage))
        Assert.Equal(0, m_Db.Boxes_GetNumForDevCondition(Cond))

        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-01", DeviceTypes.DevPage, 3)))       'newer: matches
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-02", DeviceTypes.DevPage, 2)))       '2.0.0 < 2.5.0
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-03", DeviceTypes.DevStation, 9)))    'other type
        ' Only ...01 (DevPage 3.0.0) meets both type and version.
        Assert.Equal(1, m_Db.Boxes_GetNumForDevCondition(Cond))
        Assert.True(m_Db.Boxes_ExistForDevCondition(Cond))
        ' FeatState 1 (@b) enables GPIOSupport on ...03. That box counts even though its type has
        ' no condition row, so the count rises to 2.
        Execute("INSERT INTO FEATURES VALUES ('00-11-22-33-44-03', @a, @b, 0, '')", CInt(FeatureTypes.GPIOSupport), 1)
        Assert.Equal(2, m_Db.Boxes_GetNumForDevCondition(Cond))                                 'enabled feature
        ' Built1G has no DEVCONDS row in this database, so no box matches it.
        Assert.Equal(0, m_Db.Boxes_GetNumForDevCondition(DevConditionTypes.Built1G))
    End Sub

    <Fact>
    Public Sub SetUpdateRequiredForDevCondition_MarksMatchingInitializedBoxes()
        ' Version 0.0.0 means any DevPage qualifies.
        Execute("INSERT INTO DEVCONDS VALUES (@a, @b, 0, 0, 0)", CInt(DevConditionTypes.LockdownList), CInt(DeviceTypes.DevPage))
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-01", DeviceTypes.DevPage, 3)))
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-02", DeviceTypes.DevStation, 3)))      'other type
        Dim Unset As dbBox = NewBox("00-11-22-33-44-03", DeviceTypes.DevPage, 3)
        Unset.ScanState = ScanStates.StateUnknown                                                 'not initialized
        Assert.True(m_Db.Boxes_Add(Unset))

        Dim Marked As List(Of String) = Nothing
        ' Only ...01 is marked. The box ...02 is the wrong type, and ...03 is a DevPage but
        ' StateUnknown.
        Assert.True(m_Db.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.LockdownList, Marked))
        Assert.Equal({"00-11-22-33-44-01"}, Marked.ToArray)
        Dim Box As dbBox = Nothing
        Assert.True(m_Db.Boxes_GetItem(Box, "00-11-22-33-44-01"))
        Assert.True(Box.UpdateRequired)
    End Sub

    <Fact>
    Public Sub DialCodes_CheckLengths_ReportsBlankChannelCodes()
        'A channel without a dial code is reported: Channel is the only type whose blank codes stay eligible
        Assert.True(m_Db.Boxes_Add(NewBox(MAC, DeviceTypes.DevPage, 3)))
        ' Channels 0, 1 and 2 get codes '', '12' and '123'. With a required length of 3, '' and
        ' '12' are reported, in channel order, and '123' is not.
        Execute("INSERT INTO CHANNELS VALUES (@mac, @a, '')", 0, 0)
        Execute("INSERT INTO CHANNELS VALUES (@mac, @a, '12')", 1, 0)
        Execute("INSERT INTO CHANNELS VALUES (@mac, @a, '123')", 2, 0)
        Dim Invalid As List(Of dbCodeItem) = Nothing
        m_Db.DialCodes_CheckLengths(3, Invalid)                  'False: the other code tables are absent here
        Assert.Equal({"", "12"}, Invalid.Select(Function(I) I.DialCode).ToArray)
    End Sub

    <Fact>
    Public Sub DevConds_Synchronize_BuildsRowForDeviceType()
        'Trunks take CID ringing entries, paging units do not
        Assert.True(m_Db.DevConds_Synchronize())
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-01", DeviceTypes.DevTrunk, 3)))
        Assert.True(m_Db.Boxes_Add(NewBox("00-11-22-33-44-02", DeviceTypes.DevPage, 3)))
        Assert.Equal(1, m_Db.Boxes_GetNumForDevCondition(DevConditionTypes.CIDRinging))
    End Sub

End Class
