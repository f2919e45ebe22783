' Reads and writes per-device rows keyed by MacNum in the UPIPROPS, VERSIONINFO, VIDEOCONFIG,
' VIDEODEFS and VIDEOMAIN tables, as one part of BaseAccess. Writes take one of two paths. Simple
' updates and deletes send SQL text through PerformCommand. Inserts and the VIDEOMAIN upsert load
' the table schema into a DataTable, add or edit rows there, have a command builder generate the
' insert or update command, and hand both to PerformUpdate. Reads fill a DataTable through
' FillDataTable and copy each row into a record, for VIDEOCONFIG and VIDEODEFS through paired
' private Get/Set row mappers. Every public method catches its own exceptions and writes them to
' Trace, so callers see failure only through the return value.
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Puts six FXO/FXS routing fields back to their defaults for one MacNum. The WHERE clause
    ''' matches a row only if at least one field differs from its default, so the count
    ''' PerformCommand returns reflects real changes. If a row is already at defaults, the count is
    ''' 0, RecsChanged stays False and the result is still True. The result is False only when an
    ''' exception occurs.
    ''' </summary>
    Public Function UPIProps_ResetFXOOutOrig(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            ' Cleared first so that RecsChanged is False if the command throws.
            RecsChanged = False
            ' The OR list in the WHERE clause must mirror the SET list. A field added to SET but
            ' not to WHERE would be reset only when some other field also differs. The boolean
            ' column goes through FixBool in SET and through BoolCond in WHERE.
            sSql = "UPDATE UPIPROPS SET FXOOutCIDWait=" & FixBool(False) & ", FXORPDest=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_DEST_TYPE) _
             & ", FXSRPDest=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_FXS_DEST_TYPE) & ", FXOAutoDest='" & FixString("") & "', FXSRingTimeout=" & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXS_RING_TIMEOUT _
             & ", FXOOutHookDelay=" & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_OUT_HOOK_DELAY _
             & " WHERE (MacNum ='" & FixString(MacNum) _
             & "') AND (" & BoolCond("FXOOutCIDWait", True) _
             & " OR (FXORPDest <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_DEST_TYPE) _
             & ") OR (FXSRPDest <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_FXS_DEST_TYPE) _
             & ") OR (FXOAutoDest <> '" & FixString("") _
             & "') OR (FXSRingTimeout <> " & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXS_RING_TIMEOUT _
             & ") OR (FXOOutHookDelay <> " & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_OUT_HOOK_DELAY _
             & "))"
            ' A positive count from PerformCommand is the only thing that marks the records as
            ' changed.
            If PerformCommand(sSql) > 0 Then RecsChanged = True
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same conditional-reset pattern as UPIProps_ResetFXOOutOrig, limited to the two FXO volume
    ''' fields. Rows whose volumes already equal the defaults are excluded, so RecsChanged reports
    ''' only real changes.
    ''' </summary>
    Public Function UPIProps_ResetFXOOutVolumes(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            RecsChanged = False
            sSql = "UPDATE UPIPROPS SET FXOOutRecVol=" & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_REC_VOL & ", FXOOutXmtVol=" & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_XMT_VOL _
             & " WHERE (MacNum ='" & FixString(MacNum) _
             & "') AND ((FXOOutRecVol <> " & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_REC_VOL _
             & ") OR (FXOOutXmtVol <> " & VoipDeviceInfo.DefaultConstants.DEF_UPI_FXO_XMT_VOL _
             & "))"
            If PerformCommand(sSql) > 0 Then RecsChanged = True
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

#Region "VERSIONINFO Functions"

    ''' <summary>
    ''' Upserts the VERSIONINFO row for Rec.MacNum. When the cleaned record carries no information,
    ''' it deletes the row instead. Otherwise it counts existing rows to choose UPDATE or INSERT and
    ''' sends a parameterized command. The result is True only if that command affects exactly one
    ''' row.
    ''' </summary>
    Public Function VersionInfo_AddEdit(ByVal Rec As dbVersionInfo) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String
            Dim MacNum As String
            ' A Nothing record or a blank MacNum returns False before any database access.
            If Rec Is Nothing Then Return False
            MacNum = Rec.MacNum
            If String.IsNullOrWhiteSpace(MacNum) Then Return False
            ' Rec is cleaned in place, so the caller's object is changed too. Cleaning happens
            ' before AnyInfo so the check sees the cleaned values.
            Rec.ClearWhitespace()
            If Not Rec.AnyInfo Then
                'do not store a record with no meaningful information
                If VersionInfo_Delete(MacNum) Then RetVal = True
                ' Exit Try jumps to Return, so the result here is whatever VersionInfo_Delete
                ' reported.
                Exit Try
            End If
            Dim VersionData As String = Rec.VersionData
            Dim SshVersion As String = Rec.SshVersion

            Dim nFound As Integer
            Const TableName As String = "VERSIONINFO"
            sSql = "SELECT COUNT(*) FROM " & TableName & " WHERE (MacNum='" & FixString(MacNum) & "')"
            ' nFound holds the number of existing rows here and is reused below for the number of
            ' affected rows.
            nFound = ExecuteIntQuery(sSql)
            Using dbcmd As Common.DbCommand = GetDbCommand()
                If nFound > 0 Then
                    ' The placeholders are unnamed '?' marks, so parameters bind in the order they
                    ' are added. The Add order must follow the column order of each statement,
                    ' which is why UPDATE adds MacNum last and INSERT adds it first.
                    dbcmd.CommandText = "UPDATE VERSIONINFO SET VersionData=?, SshVersion=? WHERE MacNum=?"
                    dbcmd.Parameters.Add(GetDbParameter("@VersionData", VersionData))
                    dbcmd.Parameters.Add(GetDbParameter("@SshVersion", SshVersion))
                    dbcmd.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                Else
                    dbcmd.CommandText = "INSERT INTO VERSIONINFO ([MacNum], [VersionData], [SshVersion]) VALUES (?,?,?)"
                    dbcmd.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                    dbcmd.Parameters.Add(GetDbParameter("@VersionData", VersionData))
                    dbcmd.Parameters.Add(GetDbParameter("@SshVersion", SshVersion))
                End If
                nFound = PerformCommand(dbcmd)
                ' RetVal stays False for any affected count other than one.
                If nFound = 1 Then RetVal = True
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes the VERSIONINFO row for MacNum. Returns True whether or not a row existed; only an
    ''' exception yields False.
    ''' </summary>
    Public Function VersionInfo_Delete(ByVal MacNum As String) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            sSql = "DELETE FROM VERSIONINFO WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(sSql)
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Loads the first VERSIONINFO row for MacNum into a new record. Rec is set to Nothing up
    ''' front, so a missing row leaves the caller with Nothing and False.
    ''' </summary>
    Public Function VersionInfo_GetItem(ByVal MacNum As String, ByRef Rec As dbVersionInfo) As Boolean
        Dim RetVal As Boolean

        Try
            Rec = Nothing
            Dim sSql As String
            Dim dTable As DataTable = Nothing
            Dim dr As DataRow

            sSql = "SELECT * FROM VERSIONINFO WHERE (MacNum='" & FixString(MacNum) & "')"
            dTable = FillDataTable("VERSIONINFO", sSql)
            ' The inner Try/Finally disposes the table even when a column conversion throws. The
            ' outer Catch then logs the error and returns False.
            Try
                If dTable.Rows.Count > 0 Then
                    dr = dTable.Rows.Item(0)
                    Rec = New dbVersionInfo
                    Rec.MacNum = CStr(dr.Item("MacNum"))
                    Rec.VersionData = CStr(dr.Item("VersionData"))
                    Rec.SshVersion = CStr(dr.Item("SshVersion"))
                    ' Cleaned the same way as on write, so values read back compare like values
                    ' stored by VersionInfo_AddEdit.
                    Rec.ClearWhitespace()
                    RetVal = True
                End If
            Finally
                If dTable IsNot Nothing Then dTable.Dispose()
            End Try

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region

#Region "VIDEOCONFIG Functions"

    ''' <summary>
    ''' Copies the four VIDEOCONFIG columns from a row into Rec and returns False if either object
    ''' is Nothing. A conversion failure is logged and also gives False, which the GetItems callers
    ''' treat as a failed read.
    ''' </summary>
    Private Function VideoConfig_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbVideoConfig) As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = False
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                Rec.MacNum = CStr(dbRow.Item("MacNum"))
                Rec.ParamType = CInt(dbRow.Item("ParamType"))
                Rec.StreamID = CInt(dbRow.Item("StreamID"))
                Rec.ItemValue = CInt(dbRow.Item("ItemValue"))
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Mirror of VideoConfig_GetRowValues used when building new rows. The column names must match
    ''' the VIDEOCONFIG schema loaded by FillSchema.
    ''' </summary>
    Private Function VideoConfig_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbVideoConfig) As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = False
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                dbRow.Item("MacNum") = Rec.MacNum
                dbRow.Item("ParamType") = Rec.ParamType
                dbRow.Item("StreamID") = Rec.StreamID
                dbRow.Item("ItemValue") = Rec.ItemValue
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function


    ''' <summary>
    ''' Inserts a batch of VIDEOCONFIG records in one adapter update. A Nothing or empty list
    ''' returns True without touching the database. A record that fails to map is skipped and the
    ''' result becomes False, but the remaining records are still inserted.
    ''' </summary>
    Public Function VideoConfig_Add(ByVal Recs As List(Of dbVideoConfig)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String
            Dim dr As DataRow
            Dim Rec As dbVideoConfig

            RetVal = True
            If Recs IsNot Nothing AndAlso Recs.Count > 0 Then
                'get an empty table
                sSql = "SELECT * FROM VIDEOCONFIG WHERE 1=2"
                Using dTable As New DataTable("VIDEOCONFIG")
                    Using dAdapter As Common.DbDataAdapter = GetDbDataAdapter(sSql)
                        ' FillSchema loads column definitions and key information from the source
                        ' table, so NewRow produces rows with the correct columns. Because the
                        ' query's condition is never true, Fill adds no rows.
                        dAdapter.FillSchema(dTable, SchemaType.Source)
                        dAdapter.Fill(dTable)
                        For Each Rec In Recs
                            dr = dTable.NewRow
                            If VideoConfig_SetRowValues(dr, Rec) Then
                                dTable.Rows.Add(dr)
                            Else
                                RetVal = False
                            End If
                        Next
                        'build command to add new data to the database using ADO.Net 2.0 functions
                        Using dbCommandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dAdapter)
                            ' Only an insert command is generated, because every row in the table
                            ' is newly added.
                            dAdapter.InsertCommand = dbCommandBuilder.GetInsertCommand()
                            PerformUpdate(dAdapter, dTable)
                        End Using
                    End Using
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes every VIDEOCONFIG row for MacNum. RecsChanged is True when PerformCommand reports a
    ''' positive count, and the result is True even when nothing matched.
    ''' </summary>
    Public Function VideoConfig_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            RecsChanged = False
            sSql = "DELETE FROM VIDEOCONFIG WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(sSql) > 0 Then RecsChanged = True
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes the single VIDEOCONFIG entry identified by MacNum, ParamType and StreamID. The two
    ''' integers are concatenated into the SQL directly. The result is True whether or not a row
    ''' existed.
    ''' </summary>
    Public Function VideoConfig_Delete(ByVal MacNum As String, ByVal ParamType As Integer, ByVal StreamID As Integer) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            sSql = "DELETE FROM VIDEOCONFIG WHERE (MacNum='" & FixString(MacNum) _
             & "') AND (ParamType=" & ParamType _
             & ") AND (StreamID=" & StreamID _
             & ")"
            PerformCommand(sSql)
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns all VIDEOCONFIG records for MacNum, ordered by ParamType and then StreamID. Recs is
    ''' always replaced by a new list. The read is all-or-nothing: if any row fails to map or an
    ''' exception occurs, the Finally block empties the list. For example, with three rows where the
    ''' second fails, the loop still finishes but the caller receives an empty list and False.
    ''' </summary>
    Public Function VideoConfig_GetItems(ByVal MacNum As String, ByRef Recs As List(Of dbVideoConfig)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim Rec As dbVideoConfig
            Dim sSql As String
            Dim dr As DataRow

            RetVal = True
            ' Assigned before the query so that Recs is never left referring to the caller's old
            ' list, even on failure.
            Recs = New List(Of dbVideoConfig)
            sSql = "SELECT * FROM VIDEOCONFIG WHERE MacNum='" _
             & FixString(MacNum) & "' ORDER BY ParamType, StreamID"
            Using dTable As DataTable = FillDataTable("VIDEOCONFIG", sSql)
                For Each dr In dTable.Rows
                    Rec = New dbVideoConfig
                    If VideoConfig_GetRowValues(dr, Rec) Then
                        Recs.Add(Rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False AndAlso Recs IsNot Nothing Then Recs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Dictionary form of VideoConfig_GetItems, keyed by each record's ParamKey. If two rows
    ''' produce the same ParamKey, Dictionary.Add throws. The Catch and Finally then return False
    ''' with an empty dictionary.
    ''' </summary>
    Public Function VideoConfig_GetItems(ByVal MacNum As String, ByRef Recs As Dictionary(Of String, dbVideoConfig)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim Rec As dbVideoConfig
            Dim sSql As String
            Dim dr As DataRow

            RetVal = True
            Recs = New Dictionary(Of String, dbVideoConfig)
            sSql = "SELECT * FROM VIDEOCONFIG WHERE MacNum='" _
             & FixString(MacNum) & "' ORDER BY ParamType, StreamID"
            Using dTable As DataTable = FillDataTable("VIDEOCONFIG", sSql)
                For Each dr In dTable.Rows
                    Rec = New dbVideoConfig
                    If VideoConfig_GetRowValues(dr, Rec) Then
                        Recs.Add(Rec.ParamKey, Rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False AndAlso Recs IsNot Nothing Then Recs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns -1 when MacNum has at least one VIDEOCONFIG row and 0 otherwise, including on error.
    ''' -1 is the integer value VB gives True, so callers can treat the result as a boolean flag.
    ''' </summary>
    Public Function VideoConfig_HasAdvanced(ByVal MacNum As String) As Integer
        Try

            Dim sSql As String
            Dim nVal As Integer

            sSql = "SELECT COUNT(*) FROM VIDEOCONFIG WHERE MacNum='" & FixString(MacNum) & "'"
            nVal = ExecuteIntQuery(sSql)
            If nVal > 0 Then Return -1

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return 0
    End Function

#End Region

#Region "VIDEODEFS Functions"

    ''' <summary>
    ''' Copies the five VIDEODEFS columns, including SystemID, from a row into Rec. Returns False if
    ''' either object is Nothing or a conversion throws.
    ''' </summary>
    Private Function VideoDefs_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbVideoDef) As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = False
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                Rec.MacNum = CStr(dbRow.Item("MacNum"))
                Rec.SystemID = CInt(dbRow.Item("SystemID"))
                Rec.ParamType = CInt(dbRow.Item("ParamType"))
                Rec.StreamID = CInt(dbRow.Item("StreamID"))
                Rec.ItemValue = CInt(dbRow.Item("ItemValue"))
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Mirror of VideoDefs_GetRowValues for new rows. It sets all five columns that VideoDefs_Add
    ''' inserts.
    ''' </summary>
    Private Function VideoDefs_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbVideoDef) As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = False
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                dbRow.Item("MacNum") = Rec.MacNum
                dbRow.Item("SystemID") = Rec.SystemID
                dbRow.Item("ParamType") = Rec.ParamType
                dbRow.Item("StreamID") = Rec.StreamID
                dbRow.Item("ItemValue") = Rec.ItemValue
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function


    ''' <summary>
    ''' Batch insert for VIDEODEFS using the same empty-schema, add-rows and generated-insert
    ''' sequence as VideoConfig_Add. It has the same rules: an empty or Nothing list returns True,
    ''' and a record that fails to map is skipped while the result becomes False.
    ''' </summary>
    Public Function VideoDefs_Add(ByVal Recs As List(Of dbVideoDef)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String
            Dim dr As DataRow
            Dim Rec As dbVideoDef

            RetVal = True
            If Recs IsNot Nothing AndAlso Recs.Count > 0 Then
                'get an empty table
                sSql = "SELECT * FROM VIDEODEFS WHERE 1=2"
                Using dTable As New DataTable("VIDEODEFS")
                    Using dAdapter As Common.DbDataAdapter = GetDbDataAdapter(sSql)
                        dAdapter.FillSchema(dTable, SchemaType.Source)
                        dAdapter.Fill(dTable)
                        For Each Rec In Recs
                            dr = dTable.NewRow
                            If VideoDefs_SetRowValues(dr, Rec) Then
                                dTable.Rows.Add(dr)
                            Else
                                RetVal = False
                            End If
                        Next
                        'build command to add new data to the database using ADO.Net 2.0 functions
                        Using dbCommandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dAdapter)
                            dAdapter.InsertCommand = dbCommandBuilder.GetInsertCommand()
                            PerformUpdate(dAdapter, dTable)
                        End Using
                    End Using
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes every VIDEODEFS row for MacNum across all SystemID values. Returns True whether or
    ''' not rows existed.
    ''' </summary>
    Public Function VideoDefs_Delete(ByVal MacNum As String) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String

            sSql = "DELETE FROM VIDEODEFS WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(sSql)
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns every VIDEODEFS record for MacNum across all systems, ordered by SystemID, ParamType
    ''' and StreamID, keyed by ParamKey. A duplicate key, a failed row or an exception yields False
    ''' and an empty dictionary.
    ''' </summary>
    Public Function VideoDefs_GetItems(ByVal MacNum As String, ByRef Recs As Dictionary(Of String, dbVideoDef)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim Rec As dbVideoDef
            Dim sSql As String
            Dim dr As DataRow

            RetVal = True
            Recs = New Dictionary(Of String, dbVideoDef)
            sSql = "SELECT * FROM VIDEODEFS WHERE MacNum='" _
             & FixString(MacNum) & "' ORDER BY SystemID, ParamType, StreamID"
            Using dTable As DataTable = FillDataTable("VIDEODEFS", sSql)
                For Each dr In dTable.Rows
                    Rec = New dbVideoDef
                    If VideoDefs_GetRowValues(dr, Rec) Then
                        Recs.Add(Rec.ParamKey, Rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False AndAlso Recs IsNot Nothing Then Recs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same as the overload above but limited to one SystemID, which is concatenated into the SQL
    ''' as an integer. Rows are ordered by ParamType and StreamID only.
    ''' </summary>
    Public Function VideoDefs_GetItems(ByVal MacNum As String, ByVal SystemID As Integer, ByRef Recs As Dictionary(Of String, dbVideoDef)) As Boolean
        Dim RetVal As Boolean

        Try
            Dim Rec As dbVideoDef
            Dim sSql As String
            Dim dr As DataRow

            RetVal = True
            Recs = New Dictionary(Of String, dbVideoDef)
            sSql = "SELECT * FROM VIDEODEFS WHERE (MacNum='" _
             & FixString(MacNum) & "') AND (SystemID=" _
             & SystemID & ") ORDER BY ParamType, StreamID"
            Using dTable As DataTable = FillDataTable("VIDEODEFS", sSql)
                For Each dr In dTable.Rows
                    Rec = New dbVideoDef
                    If VideoDefs_GetRowValues(dr, Rec) Then
                        Recs.Add(Rec.ParamKey, Rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False AndAlso Recs IsNot Nothing Then Recs.Clear()
        End Try

        Return RetVal
    End Function

#End Region

#Region "VIDEOMAIN Functions"

    ''' <summary>
    ''' Upserts the single VIDEOMAIN row for Rec.MacNum through a DataAdapter. It loads the existing
    ''' row or creates a new one, writes the five settings, and lets the command builder produce an
    ''' INSERT or UPDATE. An empty MacNum returns False. A Nothing Rec throws on the first access
    ''' and is reported as False by the Catch.
    ''' </summary>
    Public Function VideoMain_AddEdit(ByVal Rec As dbVideoMain) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String
            RetVal = True
            If Len(Rec.MacNum) = 0 Then
                RetVal = False
                Exit Try
            End If
            sSql = "SELECT * FROM VIDEOMAIN WHERE (MacNum='" _
             & FixString(Rec.MacNum) & "')"

            Dim dbRow As DataRow
            Dim IsNew As Boolean
            Using dTable As New DataTable("VIDEOMAIN")
                Using dAdapter As Common.DbDataAdapter = GetDbDataAdapter(sSql)
                    dAdapter.FillSchema(dTable, SchemaType.Source)
                    dAdapter.Fill(dTable)
                    ' With no existing row, a new row is created and given its MacNum. Otherwise
                    ' only the first matching row is edited.
                    If dTable.Rows.Count = 0 Then
                        IsNew = True
                        dbRow = dTable.NewRow
                        dbRow.Item("MacNum") = Rec.MacNum
                    Else
                        dbRow = dTable.Rows.Item(0)
                    End If
                    dbRow.Item("PhoneSystem") = Rec.PhoneSystem
                    dbRow.Item("DvrStream") = Rec.DvrStream
                    dbRow.Item("DvrPort") = Rec.DvrPort
                    dbRow.Item("DvrDest") = Rec.DvrDest
                    dbRow.Item("DvrRtpPload") = Rec.DvrRtpPload

                    'build command to add new data to the database using ADO.Net 2.0 functions
                    Using dbCommandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dAdapter)
                        If IsNew Then
                            ' The new row is attached to the table only here, after its fields are
                            ' set. Attaching it marks the row as added, so PerformUpdate runs the
                            ' INSERT.
                            dTable.Rows.Add(dbRow)
                            dAdapter.InsertCommand = dbCommandBuilder.GetInsertCommand()
                        Else
                            ' For an existing row, the field assignments above mark it modified.
                            ' The generated UPDATE depends on the key information that FillSchema
                            ' loaded.
                            dAdapter.UpdateCommand = dbCommandBuilder.GetUpdateCommand()
                        End If
                        PerformUpdate(dAdapter, dTable)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Loads the VIDEOMAIN row for MacNum into a new record and returns True. Unlike
    ''' VersionInfo_GetItem, Rec is assigned only when a row is found, so on a miss or an error the
    ''' caller's existing Rec is left unchanged and the result is False.
    ''' </summary>
    Public Function VideoMain_GetItem(ByVal MacNum As String, ByRef Rec As dbVideoMain) As Boolean
        Dim RetVal As Boolean

        Try
            Dim sSql As String
            Dim dr As DataRow

            sSql = "SELECT * FROM VIDEOMAIN WHERE (MacNum='" _
             & FixString(MacNum) & "')"
            Using dTable As DataTable = FillDataTable("VIDEOMAIN", sSql)
                If dTable.Rows.Count > 0 Then
                    dr = dTable.Rows.Item(0)
                    Rec = New dbVideoMain
                    Rec.MacNum = CStr(dr.Item("MacNum"))
                    Rec.PhoneSystem = CInt(dr.Item("PhoneSystem"))
                    Rec.DvrStream = CInt(dr.Item("DvrStream"))
                    Rec.DvrPort = CInt(dr.Item("DvrPort"))
                    ' DvrDest is read as a string while the other settings are integers. A null in
                    ' any column makes the conversion throw, which the Catch reports as False.
                    Rec.DvrDest = CStr(dr.Item("DvrDest"))
                    Rec.DvrRtpPload = CInt(dr.Item("DvrRtpPload"))
                    RetVal = True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region

End Class
