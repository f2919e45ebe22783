Imports System.IO
Imports System.Text.RegularExpressions
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Tests of the default database the build makes from 010_VoipDataAccess/schema/VIP102B_Default.sql.
''' Each test works on its own copy of the built file.
''' </summary>
Public Class DefaultDatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID per instance, in "N" form without hyphens, gives each test its own file name, so
    ''' tests never share or overwrite a database.
    ''' </summary>
    Private ReadOnly m_DbFile As String = Path.Combine(Path.GetTempPath(), "defdb_" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly m_Access As BaseAccess

    Public Sub New()
        ' The built default database must lie beside the test assembly. The copy goes to m_DbFile,
        ' which is new, so File.Copy never needs to overwrite.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(DefaultDatabaseTests).Assembly.Location), "VIP102B_Default.db"), m_DbFile)
        Dim Info As DeviceInfo = Nothing
        ' BaseAccess gets the copy's path, an empty string and a DeviceInfo left as Nothing. Only
        ' a True result from Connect lets the test go on.
        m_Access = New BaseAccess(m_DbFile, "", Info)
        Dim Connected As Boolean = m_Access.Connect()
        ' xunit calls no Dispose when the constructor fails, so the copy is removed here.
        If Not Connected Then Dispose()
        Assert.True(Connected)
    End Sub

    ''' <summary>
    ''' The order matters. The access object closes first, then ClearAllPools closes any pooled
    ''' SQLite connection still holding the file, including the one the table check opens. Only
    ''' after that can File.Delete remove the file without finding it in use.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Access.Disconnect()
        m_Access.Dispose()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        File.Delete(m_DbFile)
    End Sub

    <Fact>
    Public Sub FreshDatabaseOpensAtVersion271WithDefaultNetOptions()
        Dim Vers As Integer
        ' A database freshly built from the script must report version 271.
        Assert.True(m_Access.DBVersion_GetDBVersion(Vers))
        Assert.Equal(271, Vers)

        Dim NetRec As dbNetOption = Nothing
        ' The NetOptions row inserted by the default script must carry these ports, multicast
        ' addresses and the scan flag.
        Assert.True(m_Access.NetOptions_GetOptions(NetRec))
        Assert.Equal(4097, NetRec.NetworkPort)
        Assert.Equal("239.1.1.2", NetRec.ControlAddress)
        Assert.Equal("239.1.1.5", NetRec.DebugMcast)
        Assert.Equal(4121, NetRec.DebugPort)
        Assert.True(NetRec.MulticastScan)
    End Sub

    <Fact>
    Public Sub EveryTableAndViewTheDataAccessSqlNamesExists()
        ' Names that follow FROM/JOIN/INTO/UPDATE in the string literals of 010's sources. The
        ' code makes TEMPCODES and TEMPMACS itself; CODELISTENTRY and STATICENTRY are read only
        ' from old databases being converted.
        Dim NotInDefault As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "TEMPCODES", "TEMPMACS", "CODELISTENTRY", "STATICENTRY", "SELECT"}
        ' The set is sorted and ignores case, so a name spelled differently in several sources
        ' counts once, and a failure lists the missing names in order.
        Dim Named As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each SrcFile As String In Directory.GetFiles(FindSourceFolder(), "*.vb", SearchOption.AllDirectories)
            For Each Line As String In File.ReadAllLines(SrcFile)
                Dim Trimmed As String = Line.Trim()
                ' Only whole-line comments and preprocessor lines are skipped. Literals in the
                ' code part of a line are all scanned.
                If Trimmed.StartsWith("'") OrElse Trimmed.StartsWith("#") Then Continue For
                ' The pattern matches a VB string literal in which a doubled quote stands for one
                ' quote. Group 1 is the text inside, e.g. SELECT * FROM BOXES for "SELECT * FROM
                ' BOXES".
                For Each Lit As Match In Regex.Matches(Line, """((?:[^""]|"""")*)""")
                    ' The keywords match in upper case only. Open parentheses and an opening
                    ' bracket may come before the name. For example, INSERT INTO [BOXES] ( yields
                    ' BOXES, while FROM (SELECT yields SELECT, which is why SELECT is in the
                    ' excluded set.
                    For Each Name As Match In Regex.Matches(Lit.Groups(1).Value, "\b(?:FROM|JOIN|INTO|UPDATE)\s+\(*\s*\[?([A-Za-z_]\w*)")
                        If Not NotInDefault.Contains(Name.Groups(1).Value) Then Named.Add(Name.Groups(1).Value)
                    Next
                Next
            Next
        Next
        ' The floor keeps the test from passing when the scan finds almost nothing, e.g. from a
        ' wrong folder or a changed way of writing SQL. An empty Named would make the final check
        ' pass.
        Assert.True(Named.Count > 100)

        Dim Existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using Conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & m_DbFile & ";Version=3;")
            Conn.Open()
            ' sqlite_master is read on a separate connection to the same copy and lists every
            ' table and view it holds.
            Using Cmd As New System.Data.SQLite.SQLiteCommand("SELECT name FROM sqlite_master WHERE type IN ('table','view')", Conn)
                Using Reader = Cmd.ExecuteReader()
                    While Reader.Read()
                        Existing.Add(Reader.GetString(0))
                    End While
                End Using
            End Using
        End Using
        ' Assert.Empty receives the missing names themselves, so a failure shows which ones are
        ' absent.
        Assert.Empty(Named.Where(Function(N) Not Existing.Contains(N)))
    End Sub

    <Fact>
    Public Sub BoxWrittenAndReadBackKeepsItsFields()
        ' Every writable field gets a value different from its default, so a column the add or the
        ' read skips cannot pass by chance. The apostrophe in BoxName checks that quotes in text
        ' survive the round trip.
        Dim Box As New dbBox With {
            .MacNum = "00-11-22-33-44-55", .IPAddr = "127.0.0.1", .BoxName = "Lobby's box", .HostName = "host",
            .DomainName = "example.local", .Model = "M1", .DevType = 3, .OrigType = 2, .Channels = 4, .Inputs = 5,
            .Relays = 6, .VirtRelays = 7, .AuxInputs = 8, .SerialPorts = 9, .Flashers = 10, .InputChannels = 11,
            .InputConfig = 12, .SoftwareMajor = 13, .SoftwareMinor = 14, .SoftwareBuild = 15, .ReplaceMajor = 16,
            .ReplaceMinor = 17, .ReplaceBuild = 18, .ToolVersMajor = 19, .ToolVersMinor = 20, .ScanState = 4,
            .WasVerified = True, .WasReplaced = True, .WasRecovered = True, .UpdateRequired = True,
            .ResetRequired = True, .FirmSuggest = True, .JustScanned = True, .UseDefaults = True,
            .LastUpdateName = "tester", .LastUpdateTime = "2026-01-02 03:04:05", .SecureStamp = "stamp",
            .DialCodeLength = 4, .StartupRev = "s1", .ReplaceStartup = "s2", .PlatformRev = "p1", .PlatformTag = "p2",
            .FirmwareTag = "0123", .OneWayFlag = True, .UseSecure = True, .AskedUnsecure = True, .TimeRev = "t1",
            .HasDefaultGroup = True, .EncryptGroup = "0042", .CommState = 21}
        Assert.True(m_Access.Boxes_Add(Box))

        Dim ReadBack As dbBox = Nothing
        Assert.True(m_Access.Boxes_GetItem(ReadBack, Box.MacNum))
        ' Reflection compares every writable property, with the property's name as the failure
        ' message. Shared Equals(Object, Object) compares boxed values by value and treats two
        ' Nothing values as equal.
        For Each Prop In GetType(dbBox).GetProperties().Where(Function(P) P.CanWrite)
            Assert.True(Equals(Prop.GetValue(Box), Prop.GetValue(ReadBack)), Prop.Name)
        Next
    End Sub

    ''' <summary>010_VoipDataAccess/src, found upwards from the test's output folder.</summary>
    Private Shared Function FindSourceFolder() As String
        ' The search climbs parent folders from the test output folder until one holds
        ' 010_VoipDataAccess/src. If it reaches the root without a match, it throws.
        Dim Dir As DirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(GetType(DefaultDatabaseTests).Assembly.Location))
        Do While Dir IsNot Nothing
            Dim Candidate As String = Path.Combine(Dir.FullName, "010_VoipDataAccess", "src")
            If Directory.Exists(Candidate) Then Return Candidate
            Dir = Dir.Parent
        Loop
        Throw New DirectoryNotFoundException("010_VoipDataAccess/src")
    End Function

End Class
