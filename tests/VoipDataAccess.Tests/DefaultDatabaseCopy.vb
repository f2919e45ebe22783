Imports System.IO
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' A test class's own copy of the default database, opened through BaseAccess and deleted after
''' each test.
''' </summary>
Public MustInherit Class DefaultDatabaseCopy
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp file named from a new GUID, so tests never share a database.
    ''' </summary>
    Private ReadOnly m_DbFile As String = Path.Combine(Path.GetTempPath(), "vdatest_" & Guid.NewGuid().ToString("N") & ".db")
    Protected ReadOnly m_Access As BaseAccess

    Protected Sub New()
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(DefaultDatabaseCopy).Assembly.Location), "VIP102B_Default.db"), m_DbFile)
        Dim Info As New DeviceInfo
        Info.InitDeviceInfo()
        m_Access = New BaseAccess(m_DbFile, "", Info)
        Dim Connected As Boolean = m_Access.Connect()
        ' xUnit skips Dispose when a constructor throws, so a failed connect releases the access
        ' object and the file here, before the assertion fails.
        If Not Connected Then Dispose()
        Assert.True(Connected)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Access.Disconnect()
        m_Access.Dispose()
        ' Pooled SQLite connections can keep the file open, which would make File.Delete fail.
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        File.Delete(m_DbFile)
    End Sub

End Class
