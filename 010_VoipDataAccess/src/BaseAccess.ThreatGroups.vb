' Reads and removes THREATGROUPS rows, each linking one GroupID to an item index under a MacNum.
' Each query is built as SQL text: string values pass through MiscSupport.FixString and integers
' are joined in directly. The queries run through PerformCommand, ExecuteIntQuery or
' FillDataTable. The delete methods report two separate things: the return value is False only
' when an exception is caught and traced, and RecsChanged says whether any rows were removed. The
' read methods group rows by ItemIndex, into lists or into code sets, or return one index's rows
' as a list.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Deletes the selected Threat Group Item.
    ''' </summary>
    Public Function ThreatGroups_Delete(MacNum As String, ItemIndex As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try

            ' Cleared first, so the caller never sees a stale True when the command throws or
            ' matches nothing.
            RecsChanged = False

            Dim sSql As String = "DELETE FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex=" & ItemIndex & ")"

            ' A positive count from PerformCommand means at least one row matched the MacNum and
            ' ItemIndex pair. A count of zero leaves RecsChanged False, but the method still
            ' returns True.
            If PerformCommand(sSql) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes one GroupID's links for the MacNum across every ItemIndex. ThreatGroups_Delete
    ''' instead removes all links for a single item index.
    ''' </summary>
    Public Function ThreatGroups_DeleteBoxGroup(MacNum As String, GroupID As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim sSql As String = "DELETE FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (GroupID='" & MiscSupport.FixString(GroupID) & "')"

            If PerformCommand(sSql) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Trims links for items at or beyond NumTLI. With NumTLI = 4, rows at ItemIndex 4, 5 and
    ''' upward are deleted, and rows at 3 and below stay.
    ''' </summary>
    Public Function ThreatGroups_DeleteExtra(MacNum As String, NumTLI As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try

            RecsChanged = False

            Dim sSql As String = "DELETE FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex >= " & NumTLI & ")"

            If PerformCommand(sSql) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks to see if a ThreatGroup exists
    ''' </summary>
    Public Function ThreatGroups_Exists(MacNum As String, ItemIndex As Integer, GroupID As String) As Boolean

        Try

            Dim sSql As String = "SELECT COUNT(*) FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex=" & ItemIndex & ")" &
                                 " AND (GroupID='" & MiscSupport.FixString(GroupID) & "')"
            ' The count covers the exact MacNum, ItemIndex and GroupID triple. When the count is
            ' zero or the query throws, control runs past End Try and the function returns its
            ' default False.
            Dim Count As Integer = ExecuteIntQuery(sSql)
            If Count > 0 Then
                Return True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    Public Function ThreatGroups_GetAll(MacNum As String, ByRef Recs As Dictionary(Of Integer, List(Of dbThreatGroup))) As Boolean

        Try

            ' Success is assumed here and set to False only in the Catch. Recs is replaced before
            ' the query, so a MacNum with no rows yields an empty dictionary and True.
            ThreatGroups_GetAll = True
            Recs = New Dictionary(Of Integer, List(Of dbThreatGroup))

            Dim sSql As String = "SELECT * FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " ORDER BY ItemIndex, GroupID"

            Dim dt As DataTable = FillDataTable("THREATGROUPS", sSql)
            Using (dt)

                For Each dbRow As DataRow In dt.Rows

                    ' Rows arrive ordered by ItemIndex, then GroupID, so each list is built in
                    ' GroupID order. For example, stored rows (2,'B') and (2,'A') give Recs(2) =
                    ' [A, B].
                    Dim Index As Integer = dbRow.Item("ItemIndex")
                    Dim GroupID As String = dbRow.Item("GroupID")

                    If Not Recs.ContainsKey(Index) Then
                        Recs.Add(Index, New List(Of dbThreatGroup))
                    End If

                    Dim dbRec As New dbThreatGroup
                    ' MacNum comes from the argument rather than the row, because the WHERE clause
                    ' already fixes it.
                    dbRec.MacNum = MacNum
                    dbRec.ItemIndex = Index
                    dbRec.GroupID = GroupID

                    Recs(Index).Add(dbRec)

                Next

            End Using

        Catch ex As Exception
            ThreatGroups_GetAll = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    Public Function ThreatGroups_GetAll(MacNum As String, ItemIndex As Integer,
                                        ByRef Recs As List(Of dbThreatGroup)) As Boolean

        Try

            ThreatGroups_GetAll = True
            Recs = New List(Of dbThreatGroup)

            Dim sSql As String = "SELECT * FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex=" & ItemIndex & ")" &
                                 " ORDER BY GroupID"

            Dim dt As DataTable = FillDataTable("THREATGROUPS", sSql)
            Using dt
                For Each dbRow As DataRow In dt.Rows
                    Dim dbRec As New dbThreatGroup
                    ' Unlike the dictionary overload, this one reads MacNum from the row itself
                    ' and returns a single item index's links, sorted by GroupID.
                    dbRec.MacNum = dbRow.Item("MacNum")
                    dbRec.ItemIndex = dbRow.Item("ItemIndex")
                    dbRec.GroupID = dbRow.Item("GroupID")
                    Recs.Add(dbRec)
                Next
            End Using

        Catch ex As Exception
            ThreatGroups_GetAll = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    Public Function ThreatGroups_GetCodes(MacNum As String, ByRef AllCodes As Dictionary(Of Integer, HashSet(Of String))) As Boolean

        Try

            ThreatGroups_GetCodes = True
            AllCodes = New Dictionary(Of Integer, HashSet(Of String))

            Dim sSql As String = "SELECT * FROM THREATGROUPS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " ORDER BY ItemIndex, GroupID"

            Dim dt As DataTable = FillDataTable("THREATGROUPS", sSql)
            Using (dt)

                For Each row As DataRow In dt.Rows
                    ' Groups the same way as the dictionary overload of ThreatGroups_GetAll, but
                    ' keeps only the GroupID strings. The HashSet drops any GroupID repeated under
                    ' one index.
                    Dim Index As Integer = row("ItemIndex")
                    Dim GroupID As String = row("GroupID")
                    If Not AllCodes.ContainsKey(Index) Then
                        AllCodes.Add(Index, New HashSet(Of String))
                    End If
                    AllCodes(Index).Add(GroupID)
                Next
            End Using

        Catch ex As Exception
            ThreatGroups_GetCodes = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

End Class
