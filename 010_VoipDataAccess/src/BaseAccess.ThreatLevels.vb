' Maps THREATLEVELS rows to dbThreatLevel records and back, and offers insert, insert-or-update,
' selective copy, delete and read operations keyed by MacNum and ItemIndex. The private helpers
' ThreatLevels_GetRowValues and ThreatLevels_SetRowValues hold the nine-column mapping shared by
' the readers and ThreatLevels_AddEdit. A new column must therefore be added to both helpers and
' to the INSERT in ThreatLevels_Add. Edits load the row through a DbDataAdapter with its source
' schema, change the DataRow, and let a DbCommandBuilder generate the statement passed to
' PerformUpdate. Failures are traced and returned as False instead of being thrown.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Copies the nine columns into Rec by implicit conversion, and returns False when either
    ''' argument is Nothing. A value that will not convert, such as a database null into a String,
    ''' throws; the exception is traced and the method returns False, leaving Rec partly filled.
    ''' </summary>
    Private Function ThreatLevels_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbThreatLevel) As Boolean

        Dim RetVal As Boolean = False

        Try

            If Not dbRow Is Nothing And Not Rec Is Nothing Then
                Rec.MacNum = dbRow("MacNum")
                Rec.ItemIndex = dbRow("ItemIndex")
                Rec.Description = dbRow("Description")
                Rec.MinPriority = dbRow("MinPriority")
                Rec.MaxPriority = dbRow("MaxPriority")
                Rec.UseAudio = dbRow("UseAudio")
                Rec.UseText = dbRow("UseText")
                Rec.ClearGroup = dbRow("ClearGroup")
                Rec.Blink = dbRow("Blink")
                RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Mirrors ThreatLevels_GetRowValues in the other direction. Each column name must exist in the
    ''' row's table, or the indexer throws and the method returns False.
    ''' </summary>
    Private Function ThreatLevels_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbThreatLevel) As Boolean

        Dim RetVal As Boolean = False

        Try

            If Not dbRow Is Nothing And Not Rec Is Nothing Then
                dbRow("MacNum") = Rec.MacNum
                dbRow("ItemIndex") = Rec.ItemIndex
                dbRow("Description") = Rec.Description
                dbRow("MinPriority") = Rec.MinPriority
                dbRow("MaxPriority") = Rec.MaxPriority
                dbRow("UseAudio") = Rec.UseAudio
                dbRow("UseText") = Rec.UseText
                dbRow("ClearGroup") = Rec.ClearGroup
                dbRow("Blink") = Rec.Blink
                RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    Public Function ThreatLevels_Add(Recs As List(Of dbThreatLevel)) As Boolean

        Try

            Dim sSql As String
            Dim RetVal As Boolean = True

            ' A Nothing or empty list inserts nothing and still returns True.
            If Not Recs Is Nothing AndAlso Recs.Count > 0 Then

                sSql = "INSERT INTO THREATLEVELS ([MacNum], [ItemIndex], [Description], " &
                       "[MinPriority], [MaxPriority], [UseAudio], [UseText], [ClearGroup], [Blink])" &
                       " VALUES (?,?,?,?,?,?,?,?,?)"

                ' One command serves the whole batch; only its parameters change for each record.
                Using dbCommand As DbCommand = GetDbCommand(sSql)

                    For Each Rec As dbThreatLevel In Recs

                        ' Clearing is required because the same command object still carries the
                        ' previous record's nine parameters.
                        dbCommand.Parameters.Clear()

                        ' The placeholders are positional, so parameters must be added in the same
                        ' order as the column list above.
                        dbCommand.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                        dbCommand.Parameters.Add(GetDbParameter("@ItemIndex", Rec.ItemIndex))
                        dbCommand.Parameters.Add(GetDbParameter("@Description", Rec.Description))
                        dbCommand.Parameters.Add(GetDbParameter("@MinPriority", Rec.MinPriority))
                        dbCommand.Parameters.Add(GetDbParameter("@MaxPriority", Rec.MaxPriority))
                        dbCommand.Parameters.Add(GetDbParameter("@UseAudio", Rec.UseAudio))
                        dbCommand.Parameters.Add(GetDbParameter("@UseText", Rec.UseText))
                        dbCommand.Parameters.Add(GetDbParameter("@ClearGroup", Rec.ClearGroup))
                        dbCommand.Parameters.Add(GetDbParameter("@Blink", Rec.Blink))

                        ' Any insert that does not report exactly one row marks the batch as
                        ' failed. The loop carries on regardless, so the other records are still
                        ' inserted.
                        If PerformCommand(dbCommand) <> 1 Then
                            RetVal = False
                        End If

                    Next

                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function ThreatLevels_AddEdit(Rec As dbThreatLevel) As Boolean

        Try

            Dim NewRec As Boolean
            Dim RetVal As Boolean = True

            ' A record with no MacNum is refused before any database access.
            If Len(Rec.MacNum) = 0 Then
                RetVal = False
            Else

                Dim sSql As String = "SELECT * FROM THREATLEVELS" &
                                     " WHERE (MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')" &
                                     " AND (ItemIndex=" & Rec.ItemIndex & ")"

                Using dt As New DataTable("THREATLEVELS")

                    Using adapt As DbDataAdapter = GetDbDataAdapter(sSql)

                        ' FillSchema loads key information so the command builder can generate
                        ' statements that locate the row by its key. Without a primary key,
                        ' GetUpdateCommand throws.
                        adapt.FillSchema(dt, SchemaType.Source)

                        adapt.Fill(dt)

                        Dim dbRow As DataRow

                        ' When no row matches, this is an add. A new row is built from the loaded
                        ' schema and joins the table only after its values are set.
                        If dt.Rows.Count = 0 Then
                            NewRec = True
                            dbRow = dt.NewRow()
                        Else
                            dbRow = dt.Rows(0)
                        End If

                        If Not ThreatLevels_SetRowValues(dbRow, Rec) Then
                            RetVal = False
                        Else

                            Using cmdBuilder As DbCommandBuilder = GetDbCommandBuilder(adapt)
                                If NewRec Then
                                    ' Adding the row gives it the Added state, which the adapter
                                    ' turns into the generated INSERT. An existing row edited in
                                    ' place is Modified and uses the UPDATE instead.
                                    dt.Rows.Add(dbRow)
                                    adapt.InsertCommand = cmdBuilder.GetInsertCommand()
                                Else
                                    adapt.UpdateCommand = cmdBuilder.GetUpdateCommand()
                                End If
                                PerformUpdate(adapt, dt)
                            End Using
                        End If

                    End Using

                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies only the fields named in CopyItems from MainRec onto the existing level at DestItem's
    ''' MacNum and ItemNum. It never creates a destination row.
    ''' </summary>
    Public Function ThreatLevels_CopySettings(MainRec As dbThreatLevel,
                                              DestItem As CopyDestItem, CopyItems As HashSet(Of ItemsToCopy), ByRef RecsChanged As Boolean) As Boolean

        Try

            ' RetVal will be set to False if any fail!
            Dim RetVal As Boolean = True
            Dim RecChanged As Boolean

            ' RecsChanged ends True only when at least one selected field actually differed, and
            ' only then is the row written back.
            RecsChanged = False

            Dim sMacNum As String = DestItem.MacNum
            Dim ItemNum As Integer = DestItem.ItemNum

            '----- Verify the input values are OK ------------------------------------------------

            If RetVal Then
                ' A missing MainRec, a missing set or an empty set each fail before any database
                ' access.
                If MainRec Is Nothing Then
                    RetVal = False
                ElseIf CopyItems Is Nothing Then
                    RetVal = False
                ElseIf CopyItems.Count = 0 Then
                    RetVal = False
                End If
            End If

            '-------------------------------------------------------------------------------------


            If RetVal = True Then

                Dim sSql As String = "SELECT * FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(sMacNum) & "')" &
                                 " AND (ItemIndex=" & ItemNum & ")"

                Using dt As New DataTable("THREATLEVELS")

                    Using adapt As DbDataAdapter = GetDbDataAdapter(sSql)

                        adapt.FillSchema(dt, SchemaType.Source)

                        adapt.Fill(dt)

                        Dim dbRow As DataRow

                        If dt.Rows.Count = 0 Then
                            ' A destination with no level row counts as a failure, not as an add.
                            RetVal = False
                        Else
                            dbRow = dt.Rows(0)

                            If CopyItems.Contains(ItemsToCopy.TLI_Desc) Then
                                ' Description and ClearGroup compare as text with StrComp; Blink
                                ' and the priorities compare with <>. For example, CopyItems =
                                ' {TLI_Blink} with equal Blink values leaves RecsChanged False,
                                ' skips the update and still returns True.
                                If StrComp(dbRow("Description"), MainRec.Description) <> 0 Then
                                    dbRow("Description") = MainRec.Description
                                    RecsChanged = True
                                End If
                            End If


                            If CopyItems.Contains(ItemsToCopy.TLI_Blink) Then
                                If dbRow("Blink") <> MainRec.Blink Then
                                    dbRow("Blink") = MainRec.Blink
                                    RecsChanged = True
                                End If
                            End If


                            ' TLI_Priority copies MinPriority and MaxPriority together, keeping
                            ' the range as a pair.
                            If CopyItems.Contains(ItemsToCopy.TLI_Priority) Then
                                If dbRow("MinPriority") <> MainRec.MinPriority Then
                                    dbRow("MinPriority") = MainRec.MinPriority
                                    RecsChanged = True
                                End If
                                If dbRow("MaxPriority") <> MainRec.MaxPriority Then
                                    dbRow("MaxPriority") = MainRec.MaxPriority
                                    RecsChanged = True
                                End If
                            End If


                            If CopyItems.Contains(ItemsToCopy.TLI_ClearGroup) Then
                                If StrComp(dbRow("ClearGroup"), MainRec.ClearGroup) <> 0 Then
                                    dbRow("ClearGroup") = MainRec.ClearGroup
                                    RecsChanged = True
                                End If
                            End If

                            If RecsChanged = True Then
                                ' Only an UPDATE is generated, because the row was loaded from the
                                ' table and is never new here.
                                Using cmdBuilder As DbCommandBuilder = GetDbCommandBuilder(adapt)
                                    adapt.UpdateCommand = cmdBuilder.GetUpdateCommand()
                                    PerformUpdate(adapt, dt)
                                End Using
                            End If

                        End If

                    End Using

                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes every threat level stored for the MacNum; THREATGROUPS rows are left as they are.
    ''' </summary>
    Public Function ThreatLevels_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try

            RecsChanged = False

            Dim sSql As String = "DELETE FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"

            Dim NumRecs As Integer = PerformCommand(sSql)

            If NumRecs > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Follows the same trimming rule as the groups table. With NumTLI = 3, levels at ItemIndex 3
    ''' and above are removed.
    ''' </summary>
    Public Function ThreatLevels_DeleteExtra(MacNum As String, NumTLI As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try

            RecsChanged = False

            Dim sSql As String = "DELETE FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex >= " & NumTLI & ")"

            Dim NumRecs As Integer = PerformCommand(sSql)

            If NumRecs > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function ThreatLevels_GetAll(MacNum As String, ByRef Recs As Dictionary(Of Integer, dbThreatLevel)) As Boolean

        Try

            Dim RetVal As Boolean = True
            ' Recs is replaced before the query, so a MacNum with no rows yields an empty
            ' dictionary and True.
            Recs = New Dictionary(Of Integer, dbThreatLevel)

            Dim sSql As String = "SELECT * FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " ORDER BY ItemIndex"

            Dim dt As DataTable = FillDataTable("THREATLEVELS", sSql)
            Using dt

                For Each dbRow As DataRow In dt.Rows

                    Dim Index As Integer = dbRow("ItemIndex")

                    Dim dbRec As New dbThreatLevel
                    ' A row that cannot be mapped is left out and the result becomes False, but
                    ' the remaining rows are still read. A repeated ItemIndex makes Dictionary.Add
                    ' throw, which ends the read with False and Recs partly filled.
                    If ThreatLevels_GetRowValues(dbRow, dbRec) Then
                        Recs.Add(Index, dbRec)
                    Else
                        RetVal = False
                    End If

                Next

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function ThreatLevels_GetAll(MacNum As String, ByRef Recs As List(Of dbThreatLevel)) As Boolean

        Try

            Dim RetVal As Boolean = True
            Recs = New List(Of dbThreatLevel)

            Dim sSql As String = "SELECT * FROM THREATLEVELS "
            ' A blank or whitespace MacNum reads every device's levels, ordered by MacNum then
            ' ItemIndex. Otherwise, only that MacNum's levels are read, in ItemIndex order.
            If String.IsNullOrWhiteSpace(MacNum) Then
                sSql &= "ORDER BY MacNum, ItemIndex"
            Else
                sSql &= "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'" &
                        " ORDER BY ItemIndex"
            End If

            Dim dt As DataTable = FillDataTable("THREATLEVELS", sSql)
            Using dt

                For Each dbRow As DataRow In dt.Rows
                    Dim Index As Integer = dbRow("ItemIndex")
                    Dim dbRec As New dbThreatLevel
                    If ThreatLevels_GetRowValues(dbRow, dbRec) Then
                        Recs.Add(dbRec)
                    Else
                        RetVal = False
                    End If
                Next

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Gets the ClearGroup for a threat level
    ''' </summary>
    Public Function ThreatLevels_GetClearGroup(MacNum As String, ItemIndex As Integer) As String

        Dim RetVal As String = ""

        Try
            Dim sSql As String = "SELECT ClearGroup FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex=" & ItemIndex & ")"
            ' The empty string is returned only when the query throws. For a missing row, the
            ' result is whatever ExecuteStrQuery yields.
            RetVal = ExecuteStrQuery(sSql)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal

    End Function

    Public Function ThreatLevels_GetItem(MacNum As String, ItemIndex As Integer, ByRef Rec As dbThreatLevel) As Boolean

        Dim RetVal As Boolean

        Try
            Dim sSql As String = "SELECT * FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " AND (ItemIndex=" & ItemIndex & ")"
            Dim dt As DataTable = FillDataTable("THREATLEVELS", sSql)
            Using dt
                If dt.Rows.Count > 0 Then
                    Dim dbRow As DataRow = dt.Rows(0)
                    ' Rec is replaced only when a row exists. With no match, it keeps what the
                    ' caller passed and the method returns False.
                    Rec = New dbThreatLevel
                    If ThreatLevels_GetRowValues(dbRow, Rec) Then
                        RetVal = True
                    End If
                End If
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    Public Function ThreatLevels_GetLoadedNums(MacNum As String, ByRef IndexVals As HashSet(Of Integer)) As Boolean

        Try
            ' Collects which ItemIndex values have a stored level. For example, rows 0, 1 and 3
            ' give {0, 1, 3}, and no rows give an empty set with True.
            IndexVals = New HashSet(Of Integer)
            Dim sSql As String = "SELECT ItemIndex FROM THREATLEVELS" &
                                 " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')" &
                                 " ORDER BY ItemIndex"
            Dim dt As DataTable = FillDataTable("THREATLEVELS", sSql)
            Using dt
                If dt.Rows.Count > 0 Then
                    For Each dbRow As DataRow In dt.Rows
                        Dim Index As Integer = dbRow("ItemIndex")
                        IndexVals.Add(Index)
                    Next
                End If
            End Using

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

End Class
