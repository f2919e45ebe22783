Imports System.Data.SQLite
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' Device Cleanup lists the rows that the lists hold for a device Remove Devices flagged for
''' deletion (Boxes_SetIgnored), through the Missing-records functions, on a copy of the default
''' database.
''' </summary>
Public Class DeviceCleanupTests
    Inherits DefaultDatabaseCopy

    ''' <summary>
    ''' LOBBY is the device whose lists are filled; HALLWAY is the one flagged for removal.
    ''' </summary>
    Private Const LOBBY As String = "00-11-22-33-44-01"
    Private Const HALLWAY As String = "00-11-22-33-44-02"

    <Fact>
    Public Sub RemovedDeviceRowsAreMissingInEveryList()
        For Each Mac As String In {LOBBY, HALLWAY}
            ' Both devices are added as loaded page devices, so only the ignored flag on HALLWAY
            ' sets them apart.
            Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = Mac, .DevType = DeviceEnums.DeviceTypes.DevPage, .ScanState = ScanStates.StateLoaded}))
        Next
        ' Flagging only HALLWAY makes it the one device whose list rows count as missing; LOBBY's
        ' rows naming itself must not be reported.
        Assert.True(m_Access.Boxes_SetIgnored(HALLWAY))
        ' Lobby's lists still name both devices; each device has its SECUREBOXES row.
        For Each Mac As String In {LOBBY, HALLWAY}
            RunSql("INSERT INTO SECUREBOXES (MacNum) VALUES (@p0)", Mac)
            For Each Table As String In {"BOXLIST", "CODELIST", "LOCKDOWN", "EXTSUPERLIST", "SIPADDRESSLIST", "GROUPMEMLIST"}
                ' Each list gets two rows under LOBBY, one naming LOBBY and one naming HALLWAY, so
                ' every Missing query must return exactly one row, the HALLWAY one.
                RunSql("INSERT INTO " & Table & " (MacNum, ItemMac) VALUES (@p0, @p1)", LOBBY, Mac)
            Next
        Next

        ' Each list starts as Nothing and is filled through the ByRef argument of its call;
        ' Assert.Single then fails on zero rows or on more than one.
        Dim BoxRecs As List(Of dbBoxList) = Nothing
        Dim SecRecs As List(Of dbSecureBox) = Nothing
        Dim CodeRecs As List(Of dbCodeList) = Nothing
        Dim LockRecs As List(Of dbLockdown) = Nothing
        Dim ExtRecs As List(Of dbExtSuperList) = Nothing
        Dim SipRecs As List(Of dbSIPAddressList) = Nothing
        Dim MemRecs As List(Of dbGroupMember) = Nothing
        Assert.True(m_Access.BoxList_GetMissingRecs("", BoxRecs))
        Assert.Equal(HALLWAY, Assert.Single(BoxRecs).ItemMac)
        Assert.True(m_Access.SecureBoxes_GetMissingRecs("", SecRecs))
        ' SECUREBOXES rows carry only MacNum, so the missing row is identified by MacNum rather
        ' than ItemMac.
        Assert.Equal(HALLWAY, Assert.Single(SecRecs).MacNum)
        Assert.True(m_Access.CodeList_GetMissingRecs("", CodeRecs))
        Assert.Equal(HALLWAY, Assert.Single(CodeRecs).ItemMac)
        Assert.True(m_Access.Lockdown_GetMissingRecs("", LockRecs))
        Assert.Equal(HALLWAY, Assert.Single(LockRecs).ItemMac)
        Assert.True(m_Access.ExtSuperList_GetMissingRecs("", ExtRecs))
        Assert.Equal(HALLWAY, Assert.Single(ExtRecs).ItemMac)
        Assert.True(m_Access.SIPAddressList_GetMissingRecs("", SipRecs))
        Assert.Equal(HALLWAY, Assert.Single(SipRecs).ItemMac)
        ' Group members use the GetMissingBaseRecs variant, but its result is checked the same way
        ' as the other lists.
        Assert.True(m_Access.GroupMemList_GetMissingBaseRecs("", MemRecs))
        Assert.Equal(HALLWAY, Assert.Single(MemRecs).ItemMac)
        ' The start-up "cleanup needed" check asks each list the same question.
        Assert.True(m_Access.BoxList_MissingRecsExist())
        Assert.True(m_Access.SecureBoxes_MissingRecsExist())
        Assert.True(m_Access.Lockdown_MissingRecsExist())
        Assert.True(m_Access.ExtSuperList_MissingRecsExist())
        Assert.True(m_Access.GroupMemList_MissingRecsExist())
    End Sub

    Private Sub RunSql(Sql As String, ParamArray Values As Object())
        Using Conn As New SQLiteConnection("Data Source=" & m_Access.DatabasePath)
            Conn.Open()
            Using Cmd As New SQLiteCommand(Sql, Conn)
                For i As Integer = 0 To Values.Length - 1
                    Cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
