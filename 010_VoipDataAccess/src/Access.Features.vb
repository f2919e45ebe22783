' Reads and writes the FEATURES, FILESTORE and FLASHERS tables for BaseAccess, with one device's
' rows keyed by MacNum. Features_SetForDevice loads a device's stored feature rows, matches them
' against an incoming FeatureSet in memory, and then issues one INSERT, UPDATE or DELETE per row
' that needs it. Features_ConvertLegacySecurity adds default security feature rows for loaded
' boxes whose version or MAC lists call for them, and leaves existing rows alone. The FileStore
' and Flashers methods are smaller single-table operations. Every public method reports success as
' a Boolean and writes exceptions to Trace instead of throwing them.
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.FeatureEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Data Access Implementation"

#Region "FEATURES Table"

    ''' <summary>
    ''' Brings the stored FEATURES rows for one MAC into line with FeatSet.AllItems. It returns
    ''' False if FeatSet is Nothing, if no MAC can be found, or if any write throws or does not
    ''' affect exactly one row. RemovedFeatures collects each type whose row was deleted or whose
    ''' state went from on to off.
    ''' </summary>
    Public Function Features_SetForDevice(ByVal FeatSet As VoipDeviceInfo.FeatureSet, Optional ByVal OverrideMac As String = Nothing, Optional ByRef RemovedFeatures As HashSet(Of FeatureTypes) = Nothing) As Boolean

        Dim IsGood As Boolean
        Dim sCmd As String
        Dim MacNum As String
        Dim RowCount As Integer
        Dim KeepList As HashSet(Of FeatureTypes)
        Dim RecKey(1) As Object
        Dim dbRow As DataRow
        Dim dbCol As DataColumn

        Dim flItems As List(Of FeatureItem)
        Dim flItem As FeatureItem
        Dim flCount As Integer

        Try
            IsGood = True
            ' The set is replaced before any early return, so the caller gets an empty set, not
            ' its old contents, even when the result is False.
            RemovedFeatures = New HashSet(Of FeatureTypes)

            If FeatSet Is Nothing Then Return False

            ' A non-blank OverrideMac takes precedence over FeatSet.MacNum, so the same feature
            ' set can be written under a different device key.
            If String.IsNullOrWhiteSpace(OverrideMac) Then
                MacNum = FeatSet.MacNum
            Else
                MacNum = OverrideMac
            End If

            If String.IsNullOrWhiteSpace(MacNum) Then Return False

            Dim FeatState As Boolean
            Dim FeatData As Integer
            Dim FeatString As String
            Dim iFeatType As Integer

            ' Rows.Find below depends on this table carrying a primary key of MacNum then
            ' FeatType, in the same order as RecKey.
            sCmd = "SELECT * FROM FEATURES WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY FeatType"
            Using dt As DataTable = FillDataTable("FEATURES", sCmd, True)

                ' IsValid lives only in this in-memory table. It defaults to False, so a stored
                ' row that no incoming item matches keeps False and is deleted in the write pass.
                dbCol = New DataColumn("IsValid", GetType(Boolean))
                dbCol.DefaultValue = False
                dt.Columns.Add(dbCol)

                ' Taken before any new rows are added, so it counts only rows that were already
                ' stored.
                RowCount = dt.Rows.Count

                ' Only the first item of each FeatType is applied. A later duplicate in AllItems
                ' is skipped, so it cannot overwrite the first one.
                KeepList = New HashSet(Of FeatureTypes)
                flItems = FeatSet.AllItems

                If Not flItems Is Nothing Then
                    flCount = flItems.Count
                    For Each flItem In flItems
                        If KeepList.Contains(flItem.FeatType) Then Continue For

                        RecKey(0) = MacNum
                        RecKey(1) = flItem.FeatType
                        dbRow = dt.Rows.Find(RecKey)

                        ' A row created here has RowState Added, which the write pass turns into
                        ' an INSERT.
                        If dbRow Is Nothing Then
                            dbRow = dt.NewRow()
                            dbRow.Item("MacNum") = MacNum
                            dbRow.Item("FeatType") = flItem.FeatType
                            dbRow.Item("FeatState") = flItem.FeatState
                            dbRow.Item("FeatData") = flItem.FeatData
                            dbRow.Item("FeatString") = flItem.FeatString
                            dbRow.Item("IsValid") = True

                            dt.Rows.Add(dbRow)
                        Else
                            FeatState = dbRow.Item("FeatState")
                            FeatData = dbRow.Item("FeatData")
                            FeatString = dbRow.Item("FeatString")

                            ' When state, data and string all match, setting IsValid has still
                            ' marked the row Modified. AcceptChanges resets it to Unchanged, so
                            ' the write pass sends no command for it. For example, stored (True,
                            ' 5, "x") against incoming (True, 5, "x") produces no SQL.
                            If flItem.FeatState = FeatState And flItem.FeatData = FeatData And StrComp(flItem.FeatString, FeatString) = 0 Then
                                dbRow.Item("IsValid") = True
                                dbRow.AcceptChanges()
                            Else
                                ' The row stays Modified and becomes an UPDATE. Only an on-to-off
                                ' change counts as a removal: stored True with incoming False adds
                                ' the type, while False to True, or a data-only change, does not.
                                dbRow.Item("IsValid") = True
                                dbRow.Item("FeatState") = flItem.FeatState
                                dbRow.Item("FeatData") = flItem.FeatData
                                dbRow.Item("FeatString") = flItem.FeatString
                                If FeatState = True And flItem.FeatState = False Then RemovedFeatures.Add(flItem.FeatType)
                            End If
                        End If

                        KeepList.Add(flItem.FeatType)
                    Next
                End If

                ' The write pass is skipped only when nothing was stored and nothing came in.
                ' flCount stays 0 when AllItems is Nothing.
                If RowCount > 0 Or flCount > 0 Then
                    Dim sCmdDeleteFeat As String = "DELETE FROM FEATURES WHERE (MacNum=?) AND (FeatType=?)"
                    Dim sCmdInsertFeat As String = "INSERT INTO FEATURES ([MacNum], [FeatType], [FeatState], [FeatData], [FeatString]) VALUES (?,?,?,?,?)"
                    Dim sCmdUpdateFeat As String = "UPDATE FEATURES SET FeatState=?, FeatData=?, FeatString=? WHERE (MacNum=?) AND (FeatType=?)"

                    ' The three commands are prepared once and reused for each row. Their
                    ' placeholders are positional, so parameters must be added in placeholder
                    ' order; the UPDATE adds state, data and string before the two key values.
                    Using cmdDeleteFeat As DbCommand = GetDbCommand(sCmdDeleteFeat), cmdInsertFeat As DbCommand = GetDbCommand(sCmdInsertFeat), cmdUpdateFeat As DbCommand = GetDbCommand(sCmdUpdateFeat)
                        For Each dbRow In dt.Rows
                            ' Each row has its own Try, so one failing row marks the result False
                            ' but does not stop the remaining rows from being written.
                            Try
                                ' MacNum is overwritten from the row. Every row in this table was
                                ' selected or created with the same MAC, so the value does not
                                ' change.
                                MacNum = dbRow.Item("MacNum")
                                iFeatType = dbRow.Item("FeatType")
                                FeatState = dbRow.Item("FeatState")
                                FeatData = dbRow.Item("FeatData")
                                FeatString = dbRow.Item("FeatString")

                                ' A valid row in the Unchanged state matches neither Case, so it
                                ' is skipped without a command.
                                If dbRow.Item("IsValid") Then
                                    Select Case dbRow.RowState
                                        Case DataRowState.Added
                                            cmdInsertFeat.Parameters.Clear()
                                            cmdInsertFeat.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                            cmdInsertFeat.Parameters.Add(GetDbParameter("@FeatType", iFeatType))
                                            cmdInsertFeat.Parameters.Add(GetDbParameter("@FeatState", FeatState))
                                            cmdInsertFeat.Parameters.Add(GetDbParameter("@FeatData", FeatData))
                                            cmdInsertFeat.Parameters.Add(GetDbParameter("@FeatString", FeatString))
                                            If PerformCommand(cmdInsertFeat) <> 1 Then IsGood = False

                                        Case DataRowState.Modified
                                            cmdUpdateFeat.Parameters.Clear()
                                            cmdUpdateFeat.Parameters.Add(GetDbParameter("@FeatState", FeatState))
                                            cmdUpdateFeat.Parameters.Add(GetDbParameter("@FeatData", FeatData))
                                            cmdUpdateFeat.Parameters.Add(GetDbParameter("@FeatString", FeatString))
                                            cmdUpdateFeat.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                            cmdUpdateFeat.Parameters.Add(GetDbParameter("@FeatType", iFeatType))
                                            If PerformCommand(cmdUpdateFeat) <> 1 Then IsGood = False
                                    End Select
                                Else
                                    ' Reached only for stored rows that no incoming item matched,
                                    ' because every row created or matched above has IsValid set
                                    ' to True.
                                    cmdDeleteFeat.Parameters.Clear()
                                    cmdDeleteFeat.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                    cmdDeleteFeat.Parameters.Add(GetDbParameter("@FeatType", iFeatType))
                                    If PerformCommand(cmdDeleteFeat) <> 1 Then
                                        IsGood = False
                                    Else
                                        ' A deleted type is reported as removed only when the
                                        ' DELETE affected exactly one row.
                                        RemovedFeatures.Add(iFeatType)
                                    End If
                                End If
                            Catch ex As Exception
                                IsGood = False
                                Trace.WriteLine(ex.ToString)
                            End Try
                        Next
                    End Using
                End If

            End Using
        Catch ex As Exception
            IsGood = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return IsGood

    End Function

    ''' <summary>
    ''' For every box in the loaded scan state, it decides whether the legacy secure-destination and
    ''' secure-source settings apply, then inserts any missing security feature rows with FeatState
    ''' True. Rows that already exist are never changed. It returns False if the feature or box
    ''' fetch fails, if either MAC list lookup fails, or if any insert does not affect exactly one
    ''' row.
    ''' </summary>
    Public Function Features_ConvertLegacySecurity() As Boolean

        Dim IsGood As Boolean
        Dim sCmd As String
        Dim MacNum As String
        Dim DevType As Integer
        Dim DevVer As System.Version
        Dim PlatformTag As String
        Dim ListsUnavailable As Boolean
        Dim SetSource As Boolean
        Dim iFeat As Integer
        Dim FeatType As FeatureTypes
        Dim HasFeatType As Boolean
        Dim FeatData As Integer
        Dim dbBoxes As List(Of dbBox)
        Dim AllFeats As Dictionary(Of String, FeatureSet)
        Dim bc As BoxConditions
        Dim ChangeFeatTypes As List(Of FeatureTypes)
        Dim FeatSet As FeatureSet
        Dim SecurePortsMacs As HashSet(Of String)
        Dim SecureChannelsMacs As HashSet(Of String)

        Try
            Dim dbBox As dbBox
            IsGood = True

            ' Restricts the cached sets to the Security group. AllFeats comes back keyed by MacNum
            ' and is used only to check whether a row already exists.
            ChangeFeatTypes = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.Security)

            If Not Features_GetMultiSet(AllFeats, ChangeFeatTypes, Nothing, False) Then
                Return False
            End If

            bc = New BoxConditions
            bc.UseScanState = True
            bc.ScanState = ScanStates.StateLoaded

            ' An empty box list skips all work, and the method returns True.
            If Not Boxes_GetAll(dbBoxes, bc) Then
                Return False
            ElseIf dbBoxes.Count > 0 Then
                ' The checks are chained through IsGood: if the port lookup fails, the channel
                ' lookup is skipped, and if either lookup fails, no inserts happen.
                If IsGood Then
                    If Not SecurePorts_GetMacs(SecurePortsMacs) Then IsGood = False
                End If

                If IsGood Then
                    If Not SecureChannels_GetMacs(SecureChannelsMacs) Then IsGood = False
                End If

                If IsGood Then
                    sCmd = "INSERT INTO FEATURES ([MacNum], [FeatType], [FeatState], [FeatData], [FeatString]) VALUES (?,?,?,?,?)"
                    Using Cmd As DbCommand = GetDbCommand(sCmd)
                        For Each dbBox In dbBoxes

                            ListsUnavailable = False
                            SetSource = False
                            FeatSet = Nothing

                            MacNum = dbBox.MacNum
                            DevType = dbBox.DevType
                            DevVer = dbBox.GetVersion()
                            PlatformTag = dbBox.PlatformTag.ToUpper()

                            ' The version-based legacy checks apply only to a blank or next-gen
                            ' platform tag. Other platforms can still qualify through the MAC
                            ' lists below.
                            If String.IsNullOrWhiteSpace(PlatformTag) OrElse DeviceInfo.IsNextGenPlatform(PlatformTag) Then
                                ListsUnavailable = DEVINFO(DevType).SecureDest_Legacy.HasFeature(DevVer)
                                SetSource = DEVINFO(DevType).SecureSource_Legacy.HasFeature(DevVer)
                            End If

                            ' Appearing in the secure-channel list forces ListsUnavailable,
                            ' whatever the version check gave.
                            If Not SecureChannelsMacs Is Nothing AndAlso SecureChannelsMacs.Contains(MacNum) Then
                                ListsUnavailable = True
                            End If

                            ' Appearing in the secure-port list forces SetSource in the same way.
                            If Not SecurePortsMacs Is Nothing AndAlso SecurePortsMacs.Contains(MacNum) Then
                                SetSource = True
                            End If

                            ' A box that needs neither setting gets no rows at all, not even the
                            ' channel-key row.
                            If ListsUnavailable Or SetSource Then
                                'Build a featureset if one is in the current cache
                                If AllFeats.ContainsKey(MacNum) Then
                                    FeatSet = AllFeats(MacNum)
                                End If

                                ' Each qualifying box has three candidate features. The first is
                                ' always LanSecurityUseChannelKey with PacketOnly data. The second
                                ' is Secure_Source, only when SetSource is set, and the third is
                                ' Secure_Dest, only when ListsUnavailable is set; both use
                                ' FeatData 1. For example, a box found only in the port list gets
                                ' the channel-key and Secure_Source rows, if they are missing.
                                For iFeat = 1 To 3
                                    FeatType = 0
                                    HasFeatType = False
                                    FeatData = 1

                                    Select Case iFeat
                                        Case 1
                                            FeatType = FeatureTypes.LanSecurityUseChannelKey
                                            FeatData = LanSecurityModes.PacketOnly

                                        Case 2
                                            If SetSource Then FeatType = FeatureTypes.Secure_Source

                                        Case 3
                                            If ListsUnavailable Then FeatType = FeatureTypes.Secure_Dest
                                    End Select

                                    ' FeatType is left at 0 when a conditional candidate does not
                                    ' apply, and 0 means that candidate is skipped.
                                    If FeatType <> 0 Then
                                        If FeatSet Is Nothing Then
                                            'If we have no featureset, then add the item as the defaut value is missing.
                                            HasFeatType = True
                                        Else
                                            If Not FeatSet.Contains(FeatType) Then
                                                'If the feature is not in the database, then add it. If it is in the database, then DO NOT change it.
                                                HasFeatType = True
                                            End If
                                        End If

                                        If HasFeatType Then
                                            With Cmd.Parameters
                                                .Clear()
                                                .Add(GetDbParameter("@MacNum", MacNum))
                                                .Add(GetDbParameter("@FeatType", FeatType))
                                                .Add(GetDbParameter("@FeatState", True))
                                                .Add(GetDbParameter("@FeatData", FeatData))
                                                .Add(GetDbParameter("@FeatString", String.Empty))
                                            End With

                                            ' A failed insert marks the result False, but the loop
                                            ' carries on with the remaining features and boxes.
                                            If PerformCommand(Cmd) <> 1 Then IsGood = False
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            IsGood = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return IsGood

    End Function
#End Region

#Region "FILESTORE Table"

    ''' <summary>
    ''' Inserts one FILESTORE record and returns True only when exactly one row was affected. An
    ''' exception, including one caused by a Nothing Rec, is traced and gives False.
    ''' </summary>
    Public Function FileStore_Add(ByVal Rec As dbFileStore) As Boolean

        Dim sCmd As String
        Dim status As Boolean = False

        Try
            Dim i As Integer

            sCmd = "INSERT INTO FILESTORE ([MacNum], [FileType], [SendFile], [FileData]) VALUES (?,?,?,?)"
            Using cmd As DbCommand = GetDbCommand(sCmd)
                cmd.Parameters.Clear()
                cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                cmd.Parameters.Add(GetDbParameter("@FileType", Rec.FileType))
                cmd.Parameters.Add(GetDbParameter("@SendFile", Rec.SendFile))
                cmd.Parameters.Add(GetDbParameter("@FileData", Rec.FileData))

                i = PerformCommand(cmd)
                If i = 1 Then status = True
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without an exception, including when no row matched;
    ''' the affected row count is ignored.
    ''' </summary>
    Public Function FileStore_Delete(ByVal MacNum As String, ByVal FileType As Integer) As Boolean

        Dim sCmd As String

        Try
            sCmd = "DELETE FROM FILESTORE WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ")"
            PerformCommand(sCmd)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the count is greater than zero. A query error also gives False, so the
    ''' caller cannot tell an error apart from a missing record.
    ''' </summary>
    Public Function FileStore_Exists(ByVal MacNum As String, ByVal FileType As Integer) As Boolean

        Dim sCmd As String
        Dim result As Boolean = False

        Try
            Dim i As Integer

            sCmd = "SELECT COUNT(*) FROM FILESTORE WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ")"
            i = ExecuteIntQuery(sCmd)
            If i > 0 Then result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' If several rows match, only the first is used. Rec is assigned only when a row is found;
    ''' otherwise the caller's value is left as it was and the method returns False.
    ''' </summary>
    Public Function FileStore_GetItem(ByVal MacNum As String, ByVal FileType As Integer, ByRef Rec As dbFileStore) As Boolean

        Dim sCmd As String
        Dim status As Boolean = False

        Try
            Dim dbRow As DataRow

            sCmd = "SELECT * FROM FILESTORE WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ")"
            Using dt As DataTable = FillDataTable("FILESTORE", sCmd, True)

                If dt.Rows.Count > 0 Then
                    dbRow = dt.Rows(0)

                    Rec = New dbFileStore
                    Rec.MacNum = dbRow.Item("MacNum")
                    Rec.FileType = dbRow.Item("FileType")
                    Rec.SendFile = dbRow.Item("SendFile")

                    ' A null FileData leaves the property at whatever default a new dbFileStore
                    ' has.
                    If Not IsDBNull(dbRow.Item("FileData")) Then
                        Rec.FileData = dbRow.Item("FileData")
                    End If

                    status = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Collects the FileType of each row for the MAC whose SendFile flag is set. No rows still
    ''' returns True, with an empty set. A query error returns False.
    ''' </summary>
    Public Function FileStore_GetSendFiles(ByVal MacNum As String, ByRef FileStoreSet As HashSet(Of FileStoreTypes)) As Boolean

        Dim sCmd As String

        Try
            Dim dbRow As DataRow
            Dim i As Integer

            ' The set is replaced before the query runs, so the caller never sees stale contents
            ' from an earlier call.
            FileStoreSet = New HashSet(Of FileStoreTypes)

            sCmd = "SELECT FileType FROM FILESTORE WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("SendFile", True)
            Using dt As DataTable = FillDataTable("FILESTORE", sCmd)
                If dt.Rows.Count > 0 Then

                    For Each dbRow In dt.Rows
                        i = dbRow.Item("FileType")
                        ' The integer column value is converted to FileStoreTypes when it is
                        ' added; duplicate types collapse into one entry.
                        FileStoreSet.Add(i)
                    Next

                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sets SendFile on every FILESTORE row for the MAC, whatever its file type. It returns True
    ''' even when no rows matched.
    ''' </summary>
    Public Function FileStore_SetSendFile(ByVal MacNum As String, ByVal NewValue As Boolean) As Boolean

        Dim sCmd As String

        Try
            sCmd = "UPDATE FILESTORE SET SendFile=" & FixBool(NewValue) _
                 & " WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(sCmd)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same as the overload above, but limited to the single row whose FileType matches.
    ''' </summary>
    Public Function FileStore_SetSendFile(ByVal MacNum As String, ByVal NewValue As Boolean, ByVal FileType As Integer) As Boolean

        Dim sCmd As String

        Try
            sCmd = "UPDATE FILESTORE SET SendFile=" & FixBool(NewValue) _
                 & " WHERE (MacNum='" & FixString(MacNum) & "') AND (FileType=" & FileType & ")"
            PerformCommand(sCmd)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "FLASHERS Table"

    ''' <summary>
    ''' Copies the FLASHERS columns into a Rec the caller has already created. It returns False if
    ''' either argument is Nothing, or if a column conversion throws.
    ''' </summary>
    Private Function Flashers_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbFlasher) As Boolean

        Dim status As Boolean = False

        Try
            If Not dbRow Is Nothing And Not Rec Is Nothing Then
                Rec.MacNum = dbRow.Item("MacNum")
                Rec.FlashNum = dbRow.Item("FlashNum")

                Rec.TextPage = dbRow.Item("TextPage")
                Rec.AudioPage = dbRow.Item("AudioPage")
                Rec.TextPriority = dbRow.Item("TextPriority")
                Rec.AudioPriority = dbRow.Item("AudioPriority")
                Rec.UseGroups = dbRow.Item("UseGroups")
                Rec.FlashOnCalls = dbRow.Item("FlashOnCalls")
                status = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return status

    End Function

    ''' <summary>
    ''' The reverse of Flashers_GetRowValues, and used by Flashers_AddEdit. It writes the key
    ''' columns MacNum and FlashNum as well as the data columns.
    ''' </summary>
    Private Function Flashers_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbFlasher) As Boolean

        Dim status As Boolean = False

        Try
            If Not dbRow Is Nothing And Not Rec Is Nothing Then
                dbRow.Item("MacNum") = Rec.MacNum
                dbRow.Item("FlashNum") = Rec.FlashNum

                dbRow.Item("TextPage") = Rec.TextPage
                dbRow.Item("AudioPage") = Rec.AudioPage
                dbRow.Item("TextPriority") = Rec.TextPriority
                dbRow.Item("AudioPriority") = Rec.AudioPriority
                dbRow.Item("UseGroups") = Rec.UseGroups
                dbRow.Item("FlashOnCalls") = Rec.FlashOnCalls
                status = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Inserts each record with one shared command. A Nothing or empty list returns True without
    ''' touching the database. A failed insert marks the result False but lets the loop continue,
    ''' whereas an exception stops the remaining inserts.
    ''' </summary>
    Public Function Flashers_Add(ByVal Recs As List(Of dbFlasher)) As Boolean

        Dim sCmd As String
        Dim status As Boolean

        Try
            status = True

            'Insert any new rows into the table
            If Not Recs Is Nothing AndAlso Recs.Count > 0 Then
                sCmd = "INSERT INTO FLASHERS ([MacNum], [FlashNum], [TextPage], [AudioPage], [TextPriority], [AudioPriority], [UseGroups], [FlashOnCalls])" _
                     & " VALUES (?,?,?,?,?,?,?,?)"
                Using Cmd As DbCommand = GetDbCommand(sCmd)
                    For Each Rec In Recs
                        Cmd.Parameters.Clear()
                        Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                        Cmd.Parameters.Add(GetDbParameter("@FlashNum", Rec.FlashNum))
                        Cmd.Parameters.Add(GetDbParameter("@TextPage", Rec.TextPage))
                        Cmd.Parameters.Add(GetDbParameter("@AudioPage", Rec.AudioPage))
                        Cmd.Parameters.Add(GetDbParameter("@TextPriority", Rec.TextPriority))
                        Cmd.Parameters.Add(GetDbParameter("@AudioPriority", Rec.AudioPriority))
                        Cmd.Parameters.Add(GetDbParameter("@UseGroups", Rec.UseGroups))
                        Cmd.Parameters.Add(GetDbParameter("@FlashOnCalls", Rec.FlashOnCalls))

                        If PerformCommand(Cmd) <> 1 Then status = False
                    Next
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            status = False
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Inserts or updates the single FLASHERS row keyed by MacNum and FlashNum. An empty MacNum
    ''' returns False before any query runs. A Nothing Rec throws at the length check, and the Catch
    ''' turns that into False.
    ''' </summary>
    Public Function Flashers_AddEdit(ByVal Rec As dbFlasher) As Boolean

        Dim sCmd As String
        Dim status As Boolean
        Dim isNew As Boolean

        Try
            status = True

            'Do not create the rows if the MacNum is missing
            If Len(Rec.MacNum) = 0 Then
                status = False
                Return status
            End If

            'Insert any new rows into the table
            sCmd = "SELECT * FROM FLASHERS WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND (FlashNum=" & Rec.FlashNum & ")"
            Using dt As New DataTable("FLASHERS"), da As DbDataAdapter = GetDbDataAdapter(sCmd)
                Dim dbRow As DataRow

                'Fill the data table and adapter
                da.FillSchema(dt, SchemaType.Source)
                da.Fill(dt)

                ' Whether the select returned a row decides between insert and update. The new row
                ' is attached to the table only later, after its values have been set.
                If dt.Rows.Count = 0 Then
                    isNew = True
                    dbRow = dt.NewRow
                Else
                    dbRow = dt.Rows(0)
                End If

                'Set the row values
                If Not Flashers_SetRowValues(dbRow, Rec) Then
                    status = False
                Else
                    'Update the table and save
                    Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                        ' Only the command the row state needs is generated. PerformUpdate then
                        ' applies the table's pending change through the adapter.
                        If isNew Then
                            dt.Rows.Add(dbRow)
                            da.InsertCommand = cb.GetInsertCommand()
                        Else
                            da.UpdateCommand = cb.GetUpdateCommand()
                        End If
                        PerformUpdate(da, dt)
                    End Using
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            status = False
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Returns True when at least one box in the loaded scan state has Flashers greater than zero
    ''' and meets the flash-group device conditions. Any error returns False.
    ''' </summary>
    Public Function Flashers_AnyUseGroups(ByVal ActiveOnly As Boolean) As Boolean

        Dim sCmd As String
        Dim TruthOut As Boolean

        Try
            TruthOut = False

            'Get the condition text for all of the device types
            Dim DevCondText As String = DevConds_Build(New DevConditionParams("B", DevConditionTypes.FlashGroups))
            ' With no condition text the query would be incomplete, so it returns False without
            ' querying.
            If String.IsNullOrWhiteSpace(DevCondText) Then Return False

            'Get all of the flashers set to use groups
            sCmd = "SELECT COUNT(*) FROM BOXES AS B WHERE (B.Flashers > 0) AND (B.ScanState=" & ScanStates.StateLoaded & ") AND " & DevCondText

            ' ActiveOnly additionally requires a FLASHERS row for the same box with UseGroups set.
            If ActiveOnly Then
                sCmd &= " AND (EXISTS (SELECT F.UseGroups FROM FLASHERS AS F WHERE (F.MacNum=B.MacNum) AND " & BoolCond("F.UseGroups", True) & "))"
            End If

            If ExecuteIntQuery(sCmd) > 0 Then TruthOut = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return TruthOut

    End Function

#End Region

#End Region

End Class
