' Keeps the LOCKDOWN table in step with the CHANNELS, BOXES and INPUTS tables, and supplies small
' read and write helpers for managed files, model data and MQTT settings. Each of the two private
' lockdown routines loads rows through GetDbDataAdapter, changes them in a DataTable and writes
' them back with a command builder and PerformUpdate. Both read UpdateBoxes as a starting set of
' collected boxes and write it back only after a save, so a caller can pass the same list through
' both. Both stop collecting boxes once the collected set is as large as AvailBoxes. The other
' methods each build one query, run it through FillDataTable, PerformCommand or an Execute helper,
' and map rows to db record objects. They report failure by tracing the exception and returning
' False, an empty string or 0.
Imports System.Data.Common

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Methods"

#Region "Lockdown Methods"

    ''' <summary>
    ''' Synchronizes the new items with the configuration
    ''' </summary>
    Private Function Lockdown_SynchFoundItems(SingleMac As String, SingleChannel As Integer, AvailBoxes As HashSet(Of String),
                                               ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        ' Within the SingleMac/SingleChannel filter, makes every lockdown-enabled channel on a
        ' loaded box end with an AllChannels record (MacNum 00-00-00-00-00-00) that carries the
        ' channel's current dial code. Per-box records are deleted, and all records go when the
        ' dial code is blank. Returns True unless an exception is traced. ListChanged is True only
        ' when LOCKDOWN was written, and only then is UpdateBoxes replaced with the boxes
        ' collected so far.
        Dim LockQuery As String
        Dim MacValue As String
        Dim BoxesLen As Integer

        Dim I As Integer
        Dim LastIndex As Integer
        Dim BoxesQuery As String
        Dim MacNum As String
        Dim ChanNum As Integer
        Dim DialCode As String
        Dim TableChanged As Boolean
        Dim UpdateDefaults As Boolean
        Dim ChanUpdated As Boolean
        Dim LockRows() As DataRow
        Dim LockRecord As DataRow
        Dim FoundBoxes As HashSet(Of String)
        Dim TempBoxes As HashSet(Of String)
        Dim CmdUpdateBoxes As HashSet(Of String)

        Dim FoundRec As Boolean
        Dim UpdateBox As Boolean

        Try
            ListChanged = False
            TableChanged = False
            UpdateDefaults = False

            ' Only channels on boxes in StateLoaded that have a conferencing input are
            ' synchronised. Channels with a blank dial code are still selected so their lockdowns
            ' can be removed below.
            BoxesQuery = "SELECT C.MacNum, C.Channel, C.dialcode FROM CHANNELS AS C " &
                         "WHERE (EXISTS (SELECT B.MacNum FROM BOXES AS B " &
                         "WHERE (B.MacNum=C.MacNum) AND (B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & "))) " &
                         "AND (EXISTS (SELECT I.* FROM INPUTS AS I WHERE (I.MacNum=C.MacNum) AND (I.Channel=C.Channel) " &
                         "AND (I.[function]=" & InputFuncsStnd.Lockdown & "))) "
            ' A SingleChannel below zero means every channel of SingleMac. The channel filter is
            ' ignored whenever SingleMac is blank.
            If Not String.IsNullOrWhiteSpace(SingleMac) Then
                BoxesQuery &= "AND (C.MacNum='" & FixString(SingleMac) & "') "
                If SingleChannel >= 0 Then
                    BoxesQuery &= "AND (C.Channel=" & SingleChannel & ") "
                End If
            End If
            BoxesQuery &= "ORDER BY C.MacNum, C.Channel"

            Using BoxesTable As New DataTable("CHANNELS")
                Using BoxesAdapt As DbDataAdapter = GetDbDataAdapter(BoxesQuery)

                    BoxesAdapt.FillSchema(BoxesTable, SchemaType.Source)
                    BoxesAdapt.Fill(BoxesTable)
                    BoxesLen = BoxesTable.Rows.Count

                    ' With no qualifying channels nothing is read or written, ListChanged stays
                    ' False and UpdateBoxes comes back unchanged.
                    If BoxesLen > 0 Then

                        'Search for all records with the same MAC and index
                        LockQuery = "SELECT * FROM LOCKDOWN "
                        ' LOCKDOWN is loaded once with the same MAC/channel filter as the channel
                        ' query. Each channel's rows are then picked out in memory with
                        ' LockTable.Select instead of a query per channel.
                        If Not String.IsNullOrWhiteSpace(SingleMac) Then
                            LockQuery &= "WHERE (ItemMac='" & FixString(SingleMac) & "') "
                            If SingleChannel >= 0 Then
                                LockQuery &= "AND (ItemIndex=" & SingleChannel & ") "
                            End If
                        End If
                        LockQuery &= "ORDER BY ItemMac, ItemIndex, MacNum"

                        Using LockTable As New DataTable("LOCKDOWN")

                            Using LockAdapt As DbDataAdapter = GetDbDataAdapter(LockQuery)
                                ' FillSchema brings in the source key columns, which the command
                                ' builder needs later to generate update and delete commands for
                                ' this table.
                                LockAdapt.FillSchema(LockTable, SchemaType.Source)
                                LockAdapt.Fill(LockTable)

                                'For Common use
                                CmdUpdateBoxes = New HashSet(Of String)
                                ' CmdUpdateBoxes and TempBoxes are per-channel scratch sets,
                                ' cleared at the top of each channel. FoundBoxes accumulates
                                ' across all channels.
                                TempBoxes = New HashSet(Of String)

                                If AvailBoxes Is Nothing Then
                                    AvailBoxes = New HashSet(Of String)
                                End If
                                If UpdateBoxes Is Nothing Then
                                    FoundBoxes = New HashSet(Of String)
                                Else
                                    ' FoundBoxes is a copy, so the caller's UpdateBoxes is left
                                    ' alone unless the table is saved.
                                    FoundBoxes = New HashSet(Of String)(UpdateBoxes)
                                End If
                                ' Box collection runs only while fewer boxes are found than are
                                ' available. Example: AvailBoxes {A,B,C} with UpdateBoxes holding
                                ' A gives 1 < 3, so it runs; with A, B and C already held it does
                                ' not. An empty AvailBoxes never enables it.
                                If AvailBoxes.Count > 0 Then
                                    If FoundBoxes.Count < AvailBoxes.Count Then
                                        UpdateDefaults = True
                                    End If
                                End If

                                For Each BoxesRecord As DataRow In BoxesTable.Rows
                                    ' FoundRec means this channel's AllChannels row was created or
                                    ' converted in this pass. ChanUpdated means the channel
                                    ' already has an AllChannels row, either read from the table
                                    ' or made by a conversion.
                                    FoundRec = False
                                    ChanUpdated = False

                                    'Set the box number and channel
                                    MacNum = CType(BoxesRecord.Item("MacNum"), String)
                                    ChanNum = CType(BoxesRecord.Item("Channel"), Integer)
                                    ' A NULL dial code becomes empty, which is handled below as a
                                    ' switched-off channel.
                                    DialCode = If(BoxesRecord.IsNull("dialcode"), "", CType(BoxesRecord.Item("dialcode"), String))
                                    ' Rows with a blank MacNum or a negative channel are skipped
                                    ' entirely.
                                    If Not String.IsNullOrWhiteSpace(MacNum) And ChanNum >= 0 Then

                                        'Search for records that have someone here
                                        LockRows = Nothing
                                        'For Common use
                                        CmdUpdateBoxes.Clear()
                                        TempBoxes.Clear()

                                        LockQuery = "(ItemMac='" & FixString(MacNum) & "') AND (ItemIndex=" & ChanNum & ")"

                                        'Select case normally uses the same sort has the Synch query, so the first record in the list will always be one with a real name
                                        LockRows = LockTable.Select(LockQuery)

                                        If LockRows.Length > 0 Then
                                            ' LastIndex marks the final row. When no AllChannels
                                            ' row has been seen, the last per-box row is the one
                                            ' kept and converted.
                                            LastIndex = LockRows.Length - 1
                                            For I = 0 To LastIndex
                                                LockRecord = LockRows(I)
                                                ' UpdateBox stays True only when the row already
                                                ' holds the channel's dial code. It turns False for
                                                ' a changed code or a blank channel, and that
                                                ' decides which box set the row's MacValue joins
                                                ' below.
                                                UpdateBox = True
                                                ' MacValue is read before any conversion, so a
                                                ' per-box row that becomes the AllChannels row is
                                                ' still counted under its original box.
                                                MacValue = CType(LockRecord.Item("MacNum"), String)

                                                'Check DialCode and fix it if necessary
                                                If String.IsNullOrWhiteSpace(DialCode) Then
                                                    'The channel got turned off, so turn all of the lockdowns off
                                                    LockRecord.Delete()
                                                    TableChanged = True
                                                    UpdateBox = False
                                                Else
                                                    If LockRecord.Item("DialCode") <> DialCode Then
                                                        'The dialcode changed
                                                        UpdateBox = False
                                                    End If
                                                    ' An AllChannels row is always kept, and its dial
                                                    ' code is rewritten only if it differs.
                                                    If MacValue = "00-00-00-00-00-00" Then
                                                        'We have an AllChannels record
                                                        ChanUpdated = True
                                                        If Not UpdateBox Then
                                                            TableChanged = True
                                                            'We have an AllChannels record, so update it
                                                            LockRecord.Item("DialCode") = DialCode
                                                        End If
                                                    Else
                                                        ' Any per-box row changes the table, because it is
                                                        ' either deleted or converted.
                                                        TableChanged = True
                                                        'We have a record for a single box. Convert it or delete it.
                                                        If I <> LastIndex Or ChanUpdated Then
                                                            LockRecord.Delete()
                                                        Else
                                                            FoundRec = True
                                                            ChanUpdated = True
                                                            LockRecord.Item("MacNum") = "00-00-00-00-00-00"
                                                            If Not UpdateBox Then
                                                                LockRecord.Item("DialCode") = DialCode
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                'Build a list of required boxes that have lockdown for this channel
                                                If UpdateDefaults Then
                                                    If MacValue = "00-00-00-00-00-00" Then
                                                        'This channel is already in "All Channels" mode
                                                        If Not UpdateBox Then
                                                            ' A fresh copy is assigned, so the later Clear and
                                                            ' Remove calls never alter AvailBoxes itself.
                                                            CmdUpdateBoxes = New HashSet(Of String)(AvailBoxes)
                                                        End If
                                                    ElseIf UpdateBox Then
                                                        TempBoxes.Add(MacValue)
                                                        CmdUpdateBoxes.Remove(MacValue)
                                                    Else
                                                        CmdUpdateBoxes.Add(MacValue)
                                                        TempBoxes.Remove(MacValue)
                                                    End If
                                                End If
                                            Next
                                        End If


                                        ' A channel with a dial code but no AllChannels row,
                                        ' existing or converted, gets a new one. A blank code with
                                        ' no rows adds nothing.
                                        If Not ChanUpdated And Not FoundRec Then
                                            If Not String.IsNullOrWhiteSpace(DialCode) Then
                                                'Add a new record
                                                LockRecord = LockTable.NewRow
                                                LockRecord.Item("MacNum") = "00-00-00-00-00-00"
                                                LockRecord.Item("ItemMac") = MacNum
                                                LockRecord.Item("ItemIndex") = ChanNum
                                                LockRecord.Item("DialCode") = DialCode
                                                LockTable.Rows.Add(LockRecord)
                                                TableChanged = True
                                                FoundRec = True
                                            End If
                                        End If

                                        ' This runs only for a channel whose AllChannels row was
                                        ' created or converted in this pass, and it marks every
                                        ' available box not in TempBoxes. Example: AvailBoxes
                                        ' {A,B,C} and one per-box row for A with the current code.
                                        ' A is converted and kept in TempBoxes, so B and C are
                                        ' marked.
                                        If UpdateDefaults And FoundRec Then
                                            'We have the correct budget of boxes in the TempBoxes list, so add it to the command update list
                                            For Each MacValue In AvailBoxes
                                                If Not TempBoxes.Contains(MacValue) Then
                                                    'We need to load this box because if we were to add it, we would get a possible lockdown conflict.
                                                    CmdUpdateBoxes.Add(MacValue)
                                                End If
                                            Next
                                        End If

                                        ' Marked boxes are merged into FoundBoxes only if they are
                                        ' in AvailBoxes. Once FoundBoxes.Count reaches
                                        ' AvailBoxes.Count, collection stops for the remaining
                                        ' channels.
                                        If UpdateDefaults AndAlso CmdUpdateBoxes.Count > 0 Then
                                            For Each MacValue In CmdUpdateBoxes
                                                If Not FoundBoxes.Contains(MacValue) Then
                                                    If AvailBoxes.Contains(MacValue) Then
                                                        FoundBoxes.Add(MacValue)
                                                    End If
                                                End If
                                            Next
                                            If FoundBoxes.Count >= AvailBoxes.Count Then
                                                UpdateDefaults = False
                                            End If
                                        End If
                                    End If
                                Next

                                ' Writes back only if some row was deleted, converted, recoded or
                                ' added. PerformUpdate then applies the row states recorded above
                                ' through the generated insert, update and delete commands.
                                If TableChanged Then
                                    'Save the updated LockTable
                                    'NOTE: LockAdapt must be included in the using couse cause GetDbCommandBuilder is Disposable
                                    Using CBuilder As DbCommandBuilder = GetDbCommandBuilder(LockAdapt)
                                        LockAdapt.InsertCommand = CBuilder.GetInsertCommand
                                        LockAdapt.UpdateCommand = CBuilder.GetUpdateCommand
                                        LockAdapt.DeleteCommand = CBuilder.GetDeleteCommand

                                        PerformUpdate(LockAdapt, LockTable)
                                        ListChanged = True
                                        ' UpdateBoxes is replaced only here, after the save. If an
                                        ' exception comes earlier, the caller's list stays as it
                                        ' was and ListChanged stays False.
                                        UpdateBoxes = FoundBoxes.ToList
                                    End Using
                                End If
                            End Using
                        End Using
                    End If
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' Any failure, including one during the save, is traced and reported as False.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the lockdown items that no longer match the current configuration
    ''' </summary>
    Private Function Lockdown_SynchMissingItems(SingleMac As String, SingleChannel As Integer, ByVal AvailBoxes As HashSet(Of String),
                                                ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        ' Deletes LOCKDOWN rows for loaded boxes whose channel no longer qualifies. It collects
        ' the boxes those rows named into UpdateBoxes, counting them against AvailBoxes as
        ' Lockdown_SynchFoundItems does. Returns True unless an exception is traced. ListChanged
        ' and UpdateBoxes change only when at least one row was found and the deletions were
        ' saved.
        Dim LockLen As Integer
        Dim LockQuery As String
        Dim MacNum As String
        Dim NeedsUpdate As Boolean
        Dim BoxesFound As HashSet(Of String)

        Try
            ListChanged = False
            NeedsUpdate = False

            ' Selects lockdown records of boxes in StateLoaded whose channel no longer has a
            ' non-empty dial code or a conferencing input. A NULL dial code fails the <> '' test,
            ' so it counts as missing. Records of boxes in other scan states are left alone.
            LockQuery = "SELECT A.* FROM LOCKDOWN AS A " &
                        "WHERE (EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum=A.ItemMac) AND (B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & "))) " &
                        "AND ((NOT EXISTS (SELECT C.MacNum FROM CHANNELS AS C " &
                        "WHERE (C.MacNum=A.ItemMac) AND (C.Channel=A.ItemIndex) AND (C.DialCode <> ''))) " &
                        "OR (NOT EXISTS (SELECT I.MacNum FROM INPUTS AS I WHERE (I.MacNum=A.ItemMac) AND (I.Channel=A.ItemIndex) " &
                        "AND (I.[function]=" & InputFuncsStnd.Lockdown & ")))) "
            ' The same optional MAC/channel narrowing as in Lockdown_SynchFoundItems, here applied
            ' to the lockdown item's own MAC and index.
            If Not String.IsNullOrWhiteSpace(SingleMac) Then
                LockQuery &= "AND (A.ItemMac='" & FixString(SingleMac) & "') "
                If SingleChannel >= 0 Then
                    LockQuery &= "AND (A.ItemIndex=" & SingleChannel & ") "
                End If
            End If
            LockQuery &= "ORDER BY A.ItemMac, A.ItemIndex, A.MacNum"

            Using LockTable As New DataTable("LOCKDOWN")
                Using LockAdapt As DbDataAdapter = GetDbDataAdapter(LockQuery)

                    LockAdapt.FillSchema(LockTable, SchemaType.Source)
                    LockAdapt.Fill(LockTable)

                    LockLen = LockTable.Rows.Count
                    ' With no such rows there is no write, and UpdateBoxes is untouched.
                    If LockLen > 0 Then

                        'For common use
                        If AvailBoxes Is Nothing Then
                            AvailBoxes = New HashSet(Of String)
                        End If
                        'NOTE: Use the UpdateBoxes list as it is provided
                        If UpdateBoxes Is Nothing Then
                            BoxesFound = New HashSet(Of String)
                        Else
                            ' BoxesFound copies the caller's list and is handed back only after
                            ' the deletions are saved.
                            BoxesFound = New HashSet(Of String)(UpdateBoxes)
                        End If
                        ' Collection runs only while fewer boxes are found than are available,
                        ' counted as in Lockdown_SynchFoundItems.
                        If AvailBoxes.Count > 0 Then
                            If BoxesFound.Count < AvailBoxes.Count Then
                                'We haven't found all of the boxes
                                NeedsUpdate = True
                            End If
                        End If

                        For Each Recd As DataRow In LockTable.Rows
                            ' MacNum is read before Delete, since a deleted DataRow's current
                            ' values can no longer be read.
                            MacNum = CType(Recd.Item("MacNum"), String)
                            'We don't care about any dialcode settings on delete records
                            Recd.Delete()
                            ' A deleted AllChannels row covered every box, so all of AvailBoxes is
                            ' taken at once. A per-box row adds only its own box, and only if that
                            ' box is available. Example: AvailBoxes {A,B} with rows for A and then
                            ' AllChannels. A is added (1 < 2), then the AllChannels row fills the
                            ' set and collection stops.
                            If NeedsUpdate Then
                                If MacNum = "00-00-00-00-00-00" Then
                                    'We need to add the rest of the boxes
                                    BoxesFound = New HashSet(Of String)(AvailBoxes)
                                    'We've got all of the boxes mentioned in the list now
                                    NeedsUpdate = False
                                Else
                                    If Not BoxesFound.Contains(MacNum) Then
                                        If AvailBoxes.Contains(MacNum) Then
                                            BoxesFound.Add(MacNum)
                                            If BoxesFound.Count >= AvailBoxes.Count Then
                                                'We've got all of the boxes mentioned in the list now
                                                NeedsUpdate = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        'Update the table
                        'NOTE: LockAdapt must be included in the using couse cause GetDbCommandBuilder is Disposable
                        Using CBuilder As DbCommandBuilder = GetDbCommandBuilder(LockAdapt)
                            ' Only a delete command is needed because every row in LockTable has
                            ' been marked deleted.
                            LockAdapt.DeleteCommand = CBuilder.GetDeleteCommand

                            PerformUpdate(LockAdapt, LockTable)
                            ListChanged = True
                            UpdateBoxes = BoxesFound.ToList
                        End Using
                    End If
                End Using
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Rewrites the dial code of every LOCKDOWN row for one item channel, AllChannels and per-box
    ''' rows alike. Nothing runs when the code is unchanged or the new code is blank, so a cleared
    ''' code never reaches the table here. ListChanged is set only when the UPDATE reports at least
    ''' one affected row.
    ''' </summary>
    Public Function Lockdown_UpdateDialCode(ItemMac As String, ItemIndex As Integer, NewCode As String, OldCode As String, ByRef ListChanged As Boolean) As Boolean
        Try
            ListChanged = False
            If OldCode <> NewCode And Not String.IsNullOrWhiteSpace(NewCode) Then
                Dim Q1 As String = "UPDATE LOCKDOWN SET DialCode='" & FixString(NewCode) & "' WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemIndex=" & ItemIndex & ")"
                If PerformCommand(Q1) > 0 Then
                    ListChanged = True
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Managed Files Methods"

    ''' <summary>
    ''' Removes every managed-file row of one type for a box. Zero matching rows still returns True;
    ''' only an exception returns False.
    ''' </summary>
    Public Function ManagedFiles_Delete(MacNum As String, FileType As Integer) As Boolean
        Try
            Dim Q1 As String = "DELETE FROM MANAGEDFILES WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ")"
            PerformCommand(Q1)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ManagedFiles_GetAll(MacNum As String, FileType As Integer, ByRef Recs As List(Of dbManagedFile)) As Boolean
        Try
            Dim Q1 As String
            Dim NewRec As dbManagedFile
            Dim RecRow As DataRow

            ' Recs is replaced before the query runs. On failure the caller gets False plus
            ' whatever rows were mapped before the exception.
            Recs = New List(Of dbManagedFile)

            Q1 = "SELECT * FROM MANAGEDFILES WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ") ORDER BY SlotNum"

            Using Rectable As DataTable = FillDataTable("MANAGEDFILES", Q1)
                ' Rows come back in SlotNum order. A NULL in any mapped column makes CType throw,
                ' which ends the read.
                For Each RecRow In Rectable.Rows
                    NewRec = New dbManagedFile
                    NewRec.MacNum = CType(RecRow.Item("MacNum"), String)
                    NewRec.FileType = CType(RecRow.Item("FileType"), Integer)
                    NewRec.SlotNum = CType(RecRow.Item("SlotNum"), Integer)
                    NewRec.FileName = CType(RecRow.Item("FileName"), String)
                    NewRec.Description = CType(RecRow.Item("Description"), String)
                    NewRec.FileSize = CType(RecRow.Item("FileSize"), Integer)
                    Recs.Add(NewRec)
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ManagedFiles_StoreByType(MacNum As String, FileType As Integer, Recs As List(Of dbManagedFile)) As Boolean
        Dim Q1 As String
        Dim FileRec As dbManagedFile
        Dim Result As Boolean
        Try
            ' Replaces a box's files of one type by deleting the existing rows first and then
            ' inserting each record in Recs. A failed delete returns False without inserting. A
            ' Nothing or empty Recs leaves that type with no rows.
            Result = True
            If Not ManagedFiles_Delete(MacNum, FileType) Then
                Result = False
            ElseIf Recs IsNot Nothing Then
                If Recs.Count > 0 Then
                    ' The ? placeholders are bound by position, so parameters must be added in the
                    ' listed column order. The @ names are labels only.
                    Q1 = "INSERT INTO MANAGEDFILES ([MacNum], [FileType], [SlotNum], [FileName], [Description], [FileSize]) VALUES (?,?,?,?,?,?)"
                    Using cmd As DbCommand = GetDbCommand(Q1)

                        For Each FileRec In Recs
                            ' Records for another box or type are skipped without affecting
                            ' Result. The box match ignores letter case, and the row is stored
                            ' with the record's own MacNum spelling.
                            If StrComp(MacNum, FileRec.MacNum, CompareMethod.Text) = 0 And FileType = FileRec.FileType Then
                                cmd.Parameters.Clear()
                                cmd.Parameters.Add(GetDbParameter("@MacNum", FileRec.MacNum))
                                cmd.Parameters.Add(GetDbParameter("@FileType", FileRec.FileType))
                                cmd.Parameters.Add(GetDbParameter("@SlotNum", FileRec.SlotNum))
                                cmd.Parameters.Add(GetDbParameter("@FileName", FileRec.FileName))
                                cmd.Parameters.Add(GetDbParameter("@Description", FileRec.Description))
                                cmd.Parameters.Add(GetDbParameter("@FileSize", FileRec.FileSize))
                                ' A failed insert only clears Result, and the loop still tries the
                                ' remaining records.
                                If PerformCommand(cmd) <> 1 Then
                                    Result = False
                                End If
                            End If
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function


#End Region

#Region "Models Methods"

    Public Function ModelCategories_GetAll(ByRef CatRecs As List(Of dbModelCategory)) As Boolean
        Dim Q1 As String
        Dim RecRow As DataRow
        Dim NewRec As dbModelCategory
        Dim Result As Boolean
        ' Result starts False and turns True only after every row is mapped. The Finally block
        ' therefore empties CatRecs after any exception, so the caller never receives a partial
        ' list.
        Try
            CatRecs = New List(Of dbModelCategory)
            Q1 = "SELECT * FROM MODELCATEGORIES ORDER BY SortOrder"

            Using Rectable As DataTable = FillDataTable("MODELCATEGORIES", Q1)
                For Each RecRow In Rectable.Rows
                    NewRec = New dbModelCategory
                    NewRec.CategoryID = CType(RecRow.Item("CategoryID"), Integer)
                    NewRec.Description = CType(RecRow.Item("Description"), String)
                    NewRec.SortOrder = CType(RecRow.Item("SortOrder"), Integer)
                    CatRecs.Add(NewRec)
                Next
                Result = True
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally
            If Not Result Then
                CatRecs.Clear()
            End If
        End Try
    End Function

    Public Function ModelFeatures_GetAll(ModelID As Integer, ByRef Recs As List(Of dbModelFeature)) As Boolean
        Try
            Dim Q1 As String
            Dim NewRec As dbModelFeature
            Dim RecRow As DataRow

            ' Unlike the category and model readers, a failure here leaves whatever features were
            ' mapped before the exception in Recs. Features come back in FeatType order.
            Recs = New List(Of dbModelFeature)

            Q1 = "SELECT * FROM MODELFEATURES WHERE (ModelID=" & ModelID & ") ORDER BY FeatType"

            Using Rectable As DataTable = FillDataTable("MODELFEATURES", Q1)
                For Each RecRow In Rectable.Rows
                    NewRec = New dbModelFeature
                    NewRec.ModelID = CType(RecRow.Item("ModelID"), Integer)
                    NewRec.FeatType = CType(RecRow.Item("FeatType"), Integer)
                    NewRec.FeatData = CType(RecRow.Item("FeatData"), Integer)
                    NewRec.FeatString = CType(RecRow.Item("FeatString"), String)
                    Recs.Add(NewRec)
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ModelInfo_GetAll(ByRef ModelRecs As List(Of dbModelInfo)) As Boolean
        Dim Q1 As String
        Dim RecRow As DataRow
        Dim NewRec As dbModelInfo
        ' Uses the same False-until-complete pattern as ModelCategories_GetAll.
        Dim Result As Boolean
        Try
            ModelRecs = New List(Of dbModelInfo)
            ' The inner join keeps only models whose DevType exists in DEVTYPES. Results are
            ' ordered by that device type's description, then by channel count.
            Q1 = "SELECT A.*, B.Description FROM MODELINFO AS A INNER JOIN DEVTYPES AS B ON A.DevType=B.DevType ORDER BY B.Description, A.Channels"

            Using Rectable As DataTable = FillDataTable("MODELINFO", Q1)
                For Each RecRow In Rectable.Rows
                    NewRec = New dbModelInfo
                    NewRec.ModelID = CType(RecRow.Item("ModelID"), Integer)
                    NewRec.Model = CType(RecRow.Item("Model"), String)
                    NewRec.DevType = CType(RecRow.Item("DevType"), Integer)
                    NewRec.Channels = CType(RecRow.Item("Channels"), Integer)
                    NewRec.InputChannels = CType(RecRow.Item("InputChannels"), Integer)
                    NewRec.Inputs = CType(RecRow.Item("Inputs"), Integer)
                    NewRec.Relays = CType(RecRow.Item("Relays"), Integer)
                    NewRec.VirtRelays = CType(RecRow.Item("VirtRelays"), Integer)
                    NewRec.ModelDesc = CType(RecRow.Item("ModelDesc"), String)
                    NewRec.CategoryID = CType(RecRow.Item("CategoryID"), Integer)

                    NewRec.AuxInputs = CType(RecRow.Item("AuxInputs"), Integer)
                    NewRec.SerialPorts = CType(RecRow.Item("SerialPorts"), Integer)
                    ModelRecs.Add(NewRec)
                Next
                Result = True
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally
            If Not Result Then
                ModelRecs.Clear()
            End If
        End Try
    End Function

    Public Function ModelInfo_GetDesc(DevType As Integer, Channels As Integer) As String
        ' Looks up a model description by device type and channel count, and an exception yields
        ' an empty string. Which value comes back when several rows match, or none, is decided by
        ' ExecuteStrQuery.
        Dim Result As String = ""
        Try
            Dim Q1 As String = "SELECT ModelDesc FROM MODELINFO WHERE (DevType=" & DevType & ") AND (Channels=" & Channels & ")"
            Result = ExecuteStrQuery(Q1)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    Public Function ModelInfo_GetMaxVirtRelays() As Integer
        Dim Q1 As String
        ' Returns the largest VirtRelays value over all models, or 0 when the query throws.
        Dim Result As Integer = 0

        Try
            Result = 0
            Q1 = "SELECT MAX(VirtRelays) FROM MODELINFO"
            Result = ExecuteIntQuery(Q1)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

#End Region

#Region "MQTT"

    Public Function MQTT_Add(Rec As dbMQTT) As Boolean
        ' Inserts one MQTT settings row for a box. Returns True only when exactly one row is
        ' reported inserted, and False otherwise or on an exception, including a Nothing Rec,
        ' whose fields are read directly.
        Dim Result As Boolean = False
        Try
            ' The placeholders are positional, so the parameters below follow this column order.
            Dim Q1 As String = "INSERT INTO MQTT ([MacNum], [MQTTEnabled], [MQTTServer], [MQTTPort], [UserName], [Passwd], [Topic], [AreaID]) VALUES (?,?,?,?,?,?,?,?)"
            Using cmd As DbCommand = GetDbCommand(Q1)
                cmd.Parameters.Clear()
                cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                cmd.Parameters.Add(GetDbParameter("@MQTTEnabled", Rec.MQTTEnabled))
                cmd.Parameters.Add(GetDbParameter("@MQTTServer", Rec.MQTTServer))
                cmd.Parameters.Add(GetDbParameter("@MQTTPort", Rec.MQTTPort))
                cmd.Parameters.Add(GetDbParameter("@UserName", Rec.UserName))
                cmd.Parameters.Add(GetDbParameter("@Passwd", Rec.Passwd))
                cmd.Parameters.Add(GetDbParameter("@Topic", Rec.Topic))
                cmd.Parameters.Add(GetDbParameter("@AreaID", Rec.AreaID))

                If PerformCommand(cmd) = 1 Then
                    Result = True
                End If
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

#End Region

#End Region


End Class
