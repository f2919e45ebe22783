Imports System.Collections.ObjectModel
Imports System.Data.SQLite
Imports System.IO
Imports System.Threading
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' The conversion 003 VoipDataConverter runs (DBConvert through BeginConvertDB/EndConvertDB) and
''' its -c flag rules. Sources are copies of the default database the build puts beside the tests.
''' </summary>
Public Class DBConvertTests
    Implements IDisposable

    ''' <summary>
    ''' Only the source is created in the constructor; the destination path is left for the
    ''' conversion to write.
    ''' </summary>
    Private ReadOnly m_Src As String = TempName()
    Private ReadOnly m_Dst As String = TempName()
    ''' <summary>
    ''' The default database is used twice: it is copied as the source, and it is passed as
    ''' BeginConvertDB's fourth argument.
    ''' </summary>
    Private ReadOnly m_Default As String = Path.Combine(Path.GetDirectoryName(GetType(DBConvertTests).Assembly.Location), "VIP102B_Default.db")

    Public Sub New()
        File.Copy(m_Default, m_Src)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the pools releases file handles still held by pooled connections, so both files
        ' can be deleted; File.Delete does not throw when the destination was never written.
        SQLiteConnection.ClearAllPools()
        File.Delete(m_Src)
        File.Delete(m_Dst)
    End Sub

    Private Shared Function TempName() As String
        Return Path.Combine(Path.GetTempPath(), "dbconv_" & Guid.NewGuid().ToString("N") & ".db")
    End Function

    ''' <summary>
    ''' Each call opens a new connection and binds Values to the ? placeholders in order through
    ''' unnamed parameters. It returns ExecuteScalar's first column of the first row, or Nothing
    ''' when there are no rows, and is also used for statements whose result is ignored.
    ''' </summary>
    Private Shared Function Query(DbFile As String, Sql As String, ParamArray Values As Object()) As Object
        Using Conn As New SQLiteConnection("Data Source=" & DbFile & ";Version=3;")
            Conn.Open()
            Using Cmd As New SQLiteCommand(Sql, Conn)
                For Each Value As Object In Values
                    Cmd.Parameters.AddWithValue(Nothing, Value)
                Next
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Starts the asynchronous conversion with an empty DataFlags set (the same set -c0 gives,
    ''' meaning all data) and no cancellation. It then waits up to 60000 ms on the handle, so a hung
    ''' conversion fails the test instead of blocking, and EndConvertDB reports the result and fills
    ''' ErrorMsg.
    ''' </summary>
    Private Function Convert(ByRef ErrorMsg As String) As Boolean
        Dim Info As New DeviceInfo
        Assert.True(Info.InitDeviceInfo())
        Using Converter As New DBConvert(Info, False)
            Dim Status As IAsyncResult = Converter.BeginConvertDB(m_Src, DataCommon.DataProviders.SQLite, m_Dst, m_Default, "",
                                                                  New HashSet(Of DBConvert.DataFlags), CancellationToken.None, Nothing)
            Assert.True(Status.AsyncWaitHandle.WaitOne(60000))
            Return Converter.EndConvertDB(ErrorMsg, Status)
        End Using
    End Function

    <Fact>
    Public Sub ConvertingACurrentDatabaseKeepsItsBoxesBoxListAndSubnets()
        ' Lobby's model carries the "VIP-" prefix and a VirtRelays value, so the checks below can
        ' show the prefix stripped and the other column copied unchanged.
        Query(m_Src, "INSERT INTO BOXES (MacNum, BoxName, DevType, OrigType, Model, VirtRelays) VALUES (?, ?, 0, 0, ?, 2)", "00-11-22-33-44-55", "Lobby", "VIP-102B")
        Query(m_Src, "INSERT INTO BOXES (MacNum, BoxName, DevType, OrigType) VALUES (?, ?, 1, 1)", "00-11-22-33-44-66", "Hall")
        Query(m_Src, "INSERT INTO BOXLIST (MacNum, ItemMac, BoxName, IPAddr) VALUES (?, ?, ?, ?)", "00-11-22-33-44-55", "00-11-22-33-44-66", "Hall", "127.0.0.2")
        Query(m_Src, "INSERT INTO SUBNETS (SubnetID, Active, CIDR, Description, Subnet, NetMask) VALUES (1, 1, 24, ?, ?, ?)", "Office", "127.0.0.0", "255.255.255.0")

        Dim ErrorMsg As String = Nothing
        Assert.True(Convert(ErrorMsg), ErrorMsg)

        ' SQLite returns COUNT(*) as a 64-bit integer, hence 2L; Assert.Equal compares the values
        ' as Objects, so a boxed Integer 2 would not match.
        Assert.Equal(2L, Query(m_Dst, "SELECT COUNT(*) FROM BOXES"))
        ' "VIP-" is stripped from the model; columns without a known first version are copied.
        Assert.Equal("102B", Query(m_Dst, "SELECT Model FROM BOXES WHERE BoxName = ?", "Lobby"))
        Assert.Equal(2L, Query(m_Dst, "SELECT VirtRelays FROM BOXES WHERE BoxName = ?", "Lobby"))
        Assert.Equal("127.0.0.2", Query(m_Dst, "SELECT IPAddr FROM BOXLIST WHERE ItemMac = ?", "00-11-22-33-44-66"))
        Assert.Equal("Office", Query(m_Dst, "SELECT Description FROM SUBNETS WHERE SubnetID = 1"))
    End Sub

    <Fact>
    Public Sub AClockTableWithoutTheDynamicNtpColumnIsConverted()
        ' Databases from before the dynamic NTP setting (v5.1.23) have no DynNtpSetting column.
        Query(m_Src, "DROP TABLE CLOCKINFO")
        ' The recreated table has the older column set, ending with ServerMode, so the converter
        ' must supply DynNtpSetting itself; the last assertion expects it to read back as False.
        Query(m_Src, "CREATE TABLE CLOCKINFO (MacNum TEXT PRIMARY KEY, MCastCtlAddr TEXT, MCastCtlPort INTEGER, MonitorAddr TEXT, MonitorPort INTEGER, NTPErrorRate INTEGER, NTPRate INTEGER, ServerMode BOOLEAN)")
        Query(m_Src, "INSERT INTO BOXES (MacNum, BoxName, DevType, OrigType) VALUES (?, ?, 0, 0)", "00-11-22-33-44-55", "Lobby")
        Query(m_Src, "INSERT INTO CLOCKINFO VALUES (?, ?, 4100, '', 0, 5, 60, 1)", "00-11-22-33-44-55", "239.1.1.1")

        Dim ErrorMsg As String = Nothing
        Assert.True(Convert(ErrorMsg), ErrorMsg)

        Assert.Equal(60L, Query(m_Dst, "SELECT NTPRate FROM CLOCKINFO WHERE MacNum = ?", "00-11-22-33-44-55"))
        Assert.False(CBool(Query(m_Dst, "SELECT DynNtpSetting FROM CLOCKINFO WHERE MacNum = ?", "00-11-22-33-44-55")))
    End Sub

    <Fact>
    Public Sub ASourceNewerThan271IsRefusedAndNoDestinationWritten()
        ' DBVersion 272 is one past the accepted 271, so the converter refuses the source; the
        ' message quotes ToolVers "9.9", and no destination may be created.
        Query(m_Src, "UPDATE DBVERSION SET DBVersion = 272, ToolVers = ?", "9.9")

        Dim ErrorMsg As String = Nothing
        Assert.False(Convert(ErrorMsg))
        Assert.Equal("The file was created with a newer version of the tool - (9.9)", ErrorMsg)
        Assert.False(File.Exists(m_Dst))
    End Sub

    ''' <summary>modCommand.GetLoadItems of the program, the private rule behind its -c flags.</summary>
    Private Shared Function LoadItems(ParamArray Args As String()) As HashSet(Of DBConvert.DataFlags)
        ' Reflection reaches the private shared GetLoadItems in the VoipDataConverter assembly; if
        ' the name or binding flags stop matching, Method is Nothing and the Invoke call throws.
        Dim Method As Reflection.MethodInfo = Reflection.Assembly.Load("VoipDataConverter").GetType("VoipDataConverter.modCommand").GetMethod("GetLoadItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Return CType(Method.Invoke(Nothing, {New ReadOnlyCollection(Of String)(Args)}), HashSet(Of DBConvert.DataFlags))
    End Function

    <Fact>
    Public Sub CommandLineFlagsSelectTableGroups()
        ' -cN selects that one group; device data also brings the scope definitions and groups.
        Assert.Equal(New HashSet(Of DBConvert.DataFlags) From {DBConvert.DataFlags.Subnets}, LoadItems("-s", "a.db", "-c2"))
        Assert.Equal(New HashSet(Of DBConvert.DataFlags) From {DBConvert.DataFlags.Devices, DBConvert.DataFlags.ScopeDefs}, LoadItems("-c5"))
        ' Unknown is refused, and -c0 means all data (an empty set).
        Assert.Empty(LoadItems("-c" & CInt(DBConvert.DataFlags.Unknown)))
        ' "-c0" followed by "-c2" still gives an empty set, so the all-data choice wins even when
        ' a specific group comes after it.
        Assert.Empty(LoadItems("-c0", "-c2"))
    End Sub

End Class
