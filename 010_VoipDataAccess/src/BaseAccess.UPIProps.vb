' Reads and writes three tables of per-device settings (TIMESERVERS, TIMEZONES and UPIPROPS), each
' keyed by MacNum. Every public method catches its own exceptions, writes them to Trace and
' reports failure through its return value instead of throwing. Single-row and list inserts bind
' positional parameters on a reused DbCommand. TIMEZONES bulk adds and UPIPROPS add-or-edit go
' through a DbDataAdapter whose schema-loaded DataTable lets a command builder generate the INSERT
' or UPDATE. Reads fill a DataTable and copy columns by name with VB conversion functions, and
' deletes and resets tell the caller through a ByRef RecsChanged flag whether any row was
' affected.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Methods (TIMESERVERS)"
    ''' <summary>
    ''' Inserts one TIMESERVERS row per record. A Nothing or empty list returns True without
    ''' touching the database. The result is False if any single insert does not report exactly one
    ''' affected row, but the loop keeps inserting the remaining records after such a miss.
    ''' </summary>
    Public Function TimeServers_Add(ByVal Recs As List(Of dbTimeServer)) As Boolean

        Try
            Dim Result As Boolean = True
            Dim SqlCmd As String

            If Recs IsNot Nothing Then
                If Recs.Count > 0 Then
                    ' The ? placeholders bind by position, so the three Parameters.Add calls below
                    ' must stay in the same order as this column list; the parameter names are
                    ' labels only.
                    SqlCmd = "INSERT INTO TIMESERVERS ([MacNum], [ServerID], [ServerAddress]) VALUES (?,?,?)"
                    ' One command object is reused for the whole list, so parameters are cleared
                    ' at the top of each pass; without the Clear the second record would carry six
                    ' parameters and bind the first record's values.
                    Using DbCmd As DbCommand = Me.GetDbCommand(SqlCmd)
                        For Each Rec As dbTimeServer In Recs
                            DbCmd.Parameters.Clear()
                            DbCmd.Parameters.Add(Me.GetDbParameter("@MacNum", Rec.MacNum))
                            DbCmd.Parameters.Add(Me.GetDbParameter("@ServerID", Rec.ServerID))
                            DbCmd.Parameters.Add(Me.GetDbParameter("@ServerAddress", Rec.ServerAddress))
                            If Me.PerformCommand(DbCmd) <> 1 Then Result = False
                        Next
                    End Using
                End If
            End If

            Return Result
        Catch ex As Exception
            ' An exception part way through the list returns False, and the records before it have
            ' already been sent to PerformCommand.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes every time server row for the device. The return value only says whether an
    ''' exception occurred; whether anything was deleted comes back through RecsChanged, so a device
    ''' with three rows gives a count of 3 and RecsChanged True, while a device with none still
    ''' returns True with RecsChanged False.
    ''' </summary>
    Public Function TimeServers_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim SqlCmd As String = "DELETE FROM TIMESERVERS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If Me.PerformCommand(SqlCmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes only the rows matching both the device and one server address. A Nothing, empty or
    ''' whitespace address skips the delete entirely and returns True with RecsChanged False.
    ''' </summary>
    Public Function TimeServers_Delete(ByVal MacNum As String, ByVal ServerAddress As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            If Not String.IsNullOrWhiteSpace(ServerAddress) Then
                Dim SqlCmd As String = "DELETE FROM TIMESERVERS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') AND (ServerAddress='" & MiscSupport.FixString(ServerAddress) & "')"
                If Me.PerformCommand(SqlCmd) > 0 Then
                    RecsChanged = True
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' True when at least one time server row exists for the device. Because an exception is
    ''' swallowed and Result starts as False, a database failure reads the same as "no rows".
    ''' </summary>
    Public Function TimeServers_Exists(ByVal MacNum As String) As Boolean

        Dim Result As Boolean = False

        Try
            Dim SqlCmd As String = "SELECT COUNT(*) FROM TIMESERVERS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If Me.ExecuteIntQuery(SqlCmd) > 0 Then
                Result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Returns the device's time servers ordered by ServerID. Recs is always replaced with a new
    ''' list, so anything the caller passed in is discarded.
    ''' </summary>
    Public Function TimeServers_GetAll(ByVal MacNum As String, ByRef Recs As List(Of dbTimeServer)) As Boolean

        Dim GoodResult As Boolean

        Try
            GoodResult = True

            Recs = New List(Of dbTimeServer)

            Const TableName As String = "TIMESERVERS"
            Dim SqlCmd As String = "SELECT * FROM TIMESERVERS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') ORDER BY ServerID"

            Using DataTable As DataTable = Me.FillDataTable(TableName, SqlCmd)
                For Each DataRow As DataRow In DataTable.Rows
                    Dim Rec As New dbTimeServer

                    ' CStr and CInt throw on a DBNull column value, which ends in the Catch block,
                    ' so one null ServerAddress or ServerID makes the whole call fail with an
                    ' empty list.
                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.ServerID = CInt(DataRow("ServerID"))
                    Rec.ServerAddress = CStr(DataRow("ServerAddress"))

                    Recs.Add(Rec)
                Next
            End Using

            Return GoodResult
        Catch ex As Exception
            GoodResult = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The Finally block runs after both Return statements; it only clears on the failure
            ' path so the caller never sees a partly filled list, and the Nothing check covers a
            ' caller that passed Nothing if the failure came before the new list was assigned.
            If Not GoodResult AndAlso Recs IsNot Nothing Then
                Recs.Clear()
            End If
        End Try

    End Function
#End Region

#Region "Public Methods (TIMEZONES)"
    ''' <summary>
    ''' Bulk-inserts time zone rows through a DataAdapter so that all records go out in one
    ''' PerformUpdate call. A Nothing or empty list counts as success with nothing written.
    ''' </summary>
    Public Function TimeZones_Add(ByVal ZoneRecs As List(Of dbTimeZone)) As Boolean

        Dim Result As Boolean = False

        Try
            If ZoneRecs Is Nothing Then
                Result = True
            ElseIf ZoneRecs.Count = 0 Then
                Result = True
            Else
                Const TableName As String = "TIMEZONES"

                ' The always-false condition returns no rows but still gives the adapter the
                ' TIMEZONES column layout to build the table and the INSERT command from.
                Dim SqlCmd As String = "SELECT * FROM TIMEZONES WHERE 1=2"

                Using DataTable As New DataTable(TableName)
                    Using DataAdapter As DbDataAdapter = Me.GetDbDataAdapter(SqlCmd)
                        ' FillSchema copies the source column definitions (types, keys,
                        ' constraints) into the table, so the values assigned below are checked
                        ' and converted against them before anything reaches the database; the
                        ' following Fill adds no rows because of the WHERE 1=2 filter.
                        DataAdapter.FillSchema(DataTable, SchemaType.Source)
                        DataAdapter.Fill(DataTable)

                        For Each ZoneRec As dbTimeZone In ZoneRecs
                            Dim DataRow As DataRow = DataTable.NewRow

                            DataRow.Item("MacNum") = ZoneRec.MacNum
                            DataRow.Item("ZoneIndex") = ZoneRec.ZoneIndex
                            DataRow.Item("OffsetStr") = ZoneRec.OffsetStr
                            DataRow.Item("DSTFlag") = ZoneRec.DSTFlag
                            DataRow.Item("ZoneName") = ZoneRec.ZoneName
                            DataRow.Item("ZoneDesc") = ZoneRec.ZoneDesc

                            ' Rows added here are in the Added state, which is what makes
                            ' PerformUpdate send them through the InsertCommand set below.
                            DataTable.Rows.Add(DataRow)
                        Next

                        Using DbBuilder As DbCommandBuilder = Me.GetDbCommandBuilder(DataAdapter)
                            ' Only an InsertCommand is needed because every row in the table is
                            ' new.
                            DataAdapter.InsertCommand = DbBuilder.GetInsertCommand
                            Me.PerformUpdate(DataAdapter, DataTable)
                            Result = True
                        End Using
                    End Using
                End Using
            End If

            ' Result becomes True only after PerformUpdate returns without throwing, so an
            ' exception before that point returns the initial False.
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function
    ''' <summary>
    ''' Deletes all time zone rows for the device; RecsChanged is True only when at least one row
    ''' was removed, and the return value is False only on an exception.
    ''' </summary>
    Public Function TimeZones_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim SqlCmd As String = "DELETE FROM TIMEZONES WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If Me.PerformCommand(SqlCmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds the zone list with three queries so that rows come back grouped by the sign of
    ''' OffsetStr: "+" offsets first in descending string order, then offsets with neither sign,
    ''' then "-" offsets in ascending string order. With equal-width strings, for example, "+05"
    ''' comes before "+01", then an unsigned zero, then "-03" before "-08", giving a list that runs
    ''' from the largest offset down to the most negative.
    ''' </summary>
    Public Function TimeZones_GetZones(ByRef ZoneRecs As List(Of dbTimeZone), ByVal MacNum As String) As Boolean

        Dim GoodResult As Boolean = False

        Try
            ZoneRecs = New List(Of dbTimeZone)

            Const TableName As String = "TIMEZONES"

            For i As Integer = 1 To 3
                Dim SqlCmd As String = "SELECT * FROM TIMEZONES WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') AND "
                Select Case i
                    ' Within each group ties are broken by DSTFlag and then ZoneDesc; DSTFlag
                    ' sorts descending in the "+" and "-" groups but ascending in the unsigned
                    ' group.
                    Case 1 : SqlCmd &= "(OffsetStr LIKE '+%') ORDER BY OffsetStr DESC, DSTFlag DESC, ZoneDesc"
                    Case 2 : SqlCmd &= "(OffsetStr NOT LIKE '+%') AND (OffsetStr NOT LIKE '-%') ORDER BY OffsetStr, DSTFlag, ZoneDesc"
                    Case 3 : SqlCmd &= "(OffsetStr LIKE '-%') ORDER BY OffsetStr, DSTFlag DESC, ZoneDesc"
                End Select

                Using DataTable As DataTable = Me.FillDataTable(TableName, SqlCmd)
                    If DataTable.Rows.Count > 0 Then
                        For Each DataRow As DataRow In DataTable.Rows
                            Dim ZoneRec As New dbTimeZone

                            ' MacNum is copied from the argument rather than read from the row;
                            ' the WHERE clause guarantees they refer to the same device.
                            ZoneRec.MacNum = MacNum
                            ZoneRec.ZoneIndex = CInt(DataRow("ZoneIndex"))
                            ZoneRec.OffsetStr = CStr(DataRow("OffsetStr"))
                            ZoneRec.DSTFlag = CInt(DataRow("DSTFlag"))
                            ZoneRec.ZoneName = CStr(DataRow("ZoneName"))
                            ZoneRec.ZoneDesc = CStr(DataRow("ZoneDesc"))

                            ZoneRecs.Add(ZoneRec)
                        Next
                    End If

                    ' GoodResult turns True only after the third query has been read, so a failure
                    ' in any of the three leaves it False and the Finally block clears the partly
                    ' built list.
                    If i = 3 Then
                        GoodResult = True
                    End If
                End Using
            Next

            Return GoodResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return GoodResult
        Finally
            If Not GoodResult Then
                ZoneRecs.Clear()
            End If
        End Try

    End Function
#End Region

#Region "Public Methods (UPIPROPS)"
    ''' <summary>
    ''' Inserts one UPIPROPS row with all settings bound as positional parameters in the same order
    ''' as the column list. The result is True only when exactly one row is reported inserted; a
    ''' Nothing record throws on the first property access and returns False.
    ''' </summary>
    Public Function UPIProps_Add(ByVal Rec As dbUPIProps) As Boolean

        Dim GoodResult As Boolean = False

        Try
            Dim SqlCmd As String = "INSERT INTO UPIPROPS ([MacNum], [AbsoluteTimeout], [SilenceTimeout], [PageSecCode], [PassCode], [ReverseFXSLeads], [PageVolume], [CustomPageSound], [StoreForward], [ForwardRepeat], [PrePageAlertTone], [InterPageDelay], [DTMFSignaling], [DTMFDigits], [DelayAfterDTMF], [PotsPriority], [IFMode], [FXOOutCIDWait], [FXORPDest], [FXSRPDest], [FXOAutoDest], [FXSRingTimeout], [FXOOutHookDelay], [DialToneType], [FXOOutRecVol], [FXOOutXmtVol], [AutoDTMF]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Using DbCmd As DbCommand = Me.GetDbCommand(SqlCmd)
                DbCmd.Parameters.Clear()
                DbCmd.Parameters.Add(Me.GetDbParameter("@MacNum", Rec.MacNum))
                DbCmd.Parameters.Add(Me.GetDbParameter("@AbsoluteTimeout", Rec.AbsoluteTimeout))
                DbCmd.Parameters.Add(Me.GetDbParameter("@SilenceTimeout", Rec.SilenceTimeout))
                DbCmd.Parameters.Add(Me.GetDbParameter("@PageSecCode", Rec.PageSecCode))
                DbCmd.Parameters.Add(Me.GetDbParameter("@PassCode", Rec.PassCode))
                DbCmd.Parameters.Add(Me.GetDbParameter("@ReverseFXSLeads", Rec.ReverseFXSLeads))
                DbCmd.Parameters.Add(Me.GetDbParameter("@PageVolume", Rec.PageVolume))
                DbCmd.Parameters.Add(Me.GetDbParameter("@CustomPageSound", Rec.CustomPageSound))
                DbCmd.Parameters.Add(Me.GetDbParameter("@StoreForward", Rec.StoreForward))
                DbCmd.Parameters.Add(Me.GetDbParameter("@ForwardRepeat", Rec.ForwardRepeat))
                DbCmd.Parameters.Add(Me.GetDbParameter("@PrePageAlertTone", Rec.PrePageAlertTone))
                DbCmd.Parameters.Add(Me.GetDbParameter("@InterPageDelay", Rec.InterPageDelay))
                DbCmd.Parameters.Add(Me.GetDbParameter("@DTMFSignaling", Rec.DTMFSignaling))
                DbCmd.Parameters.Add(Me.GetDbParameter("@DTMFDigits", Rec.DTMFDigits))
                DbCmd.Parameters.Add(Me.GetDbParameter("@DelayAfterDTMF", Rec.DelayAfterDTMF))
                DbCmd.Parameters.Add(Me.GetDbParameter("@PotsPriority", Rec.PotsPriority))
                DbCmd.Parameters.Add(Me.GetDbParameter("@IFMode", Rec.IFMode))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXOOutCIDWait", Rec.FXOOutCIDWait))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXORPDest", Rec.FXORPDest))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXSRPDest", Rec.FXSRPDest))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXOAutoDest", Rec.FXOAutoDest))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXSRingTimeout", Rec.FXSRingTimeout))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXOOutHookDelay", Rec.FXOOutHookDelay))
                DbCmd.Parameters.Add(Me.GetDbParameter("@DialToneType", Rec.DialToneType))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXOOutRecVol", Rec.FXOOutRecVol))
                DbCmd.Parameters.Add(Me.GetDbParameter("@FXOOutXmtVol", Rec.FXOOutXmtVol))
                DbCmd.Parameters.Add(Me.GetDbParameter("@AutoDTMF", Rec.AutoDTMF))
                If Me.PerformCommand(DbCmd) = 1 Then GoodResult = True
            End Using

            Return GoodResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return GoodResult
        End Try

    End Function
    ''' <summary>
    ''' Inserts or updates the device's UPIPROPS row. A blank MacNum returns False without querying.
    ''' Otherwise the existing row is loaded with its schema, every setting except MacNum is
    ''' overwritten from Rec, and the command builder generates either an INSERT for a new row or an
    ''' UPDATE for the loaded one.
    ''' </summary>
    Public Function UPIProps_AddEdit(ByVal Rec As dbUPIProps) As Boolean

        Try
            Dim GoodResult As Boolean = True

            If String.IsNullOrWhiteSpace(Rec.MacNum) Then
                GoodResult = False
            Else
                Const TableName As String = "UPIPROPS"

                Dim Adding As Boolean = False
                Dim SqlString As String = "SELECT * FROM UPIPROPS WHERE (MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')"

                Using DataTable As New DataTable(TableName)
                    Using DataAdapter As DbDataAdapter = Me.GetDbDataAdapter(SqlString)
                        ' FillSchema loads the key information that GetUpdateCommand needs;
                        ' without a key column the builder cannot generate the UPDATE and the call
                        ' ends in the Catch block with False.
                        DataAdapter.FillSchema(DataTable, SchemaType.Source)
                        DataAdapter.Fill(DataTable)

                        Dim DataRow As DataRow

                        ' No row means a new device, so a detached row is created and given the
                        ' key; if several rows shared one MacNum only the first would be edited.
                        If DataTable.Rows.Count = 0 Then
                            Adding = True
                            DataRow = DataTable.NewRow
                            DataRow.Item("MacNum") = Rec.MacNum
                        Else
                            DataRow = DataTable.Rows(0)
                        End If

                        DataRow.Item("AbsoluteTimeout") = Rec.AbsoluteTimeout
                        DataRow.Item("SilenceTimeout") = Rec.SilenceTimeout
                        DataRow.Item("PageSecCode") = Rec.PageSecCode
                        DataRow.Item("PassCode") = Rec.PassCode
                        DataRow.Item("ReverseFXSLeads") = Rec.ReverseFXSLeads
                        DataRow.Item("PageVolume") = Rec.PageVolume
                        DataRow.Item("CustomPageSound") = Rec.CustomPageSound
                        DataRow.Item("StoreForward") = Rec.StoreForward
                        DataRow.Item("ForwardRepeat") = Rec.ForwardRepeat
                        DataRow.Item("PrePageAlertTone") = Rec.PrePageAlertTone
                        DataRow.Item("InterPageDelay") = Rec.InterPageDelay
                        DataRow.Item("DTMFSignaling") = Rec.DTMFSignaling
                        DataRow.Item("DTMFDigits") = Rec.DTMFDigits
                        DataRow.Item("DelayAfterDTMF") = Rec.DelayAfterDTMF
                        DataRow.Item("PotsPriority") = Rec.PotsPriority
                        DataRow.Item("IFMode") = Rec.IFMode
                        DataRow.Item("FXOOutCIDWait") = Rec.FXOOutCIDWait
                        DataRow.Item("FXORPDest") = Rec.FXORPDest
                        DataRow.Item("FXSRPDest") = Rec.FXSRPDest
                        DataRow.Item("FXOAutoDest") = Rec.FXOAutoDest
                        DataRow.Item("FXSRingTimeout") = Rec.FXSRingTimeout
                        DataRow.Item("FXOOutHookDelay") = Rec.FXOOutHookDelay
                        DataRow.Item("DialToneType") = Rec.DialToneType
                        DataRow.Item("FXOOutRecVol") = Rec.FXOOutRecVol
                        DataRow.Item("FXOOutXmtVol") = Rec.FXOOutXmtVol
                        DataRow.Item("AutoDTMF") = Rec.AutoDTMF

                        Using DbBuilder As DbCommandBuilder = Me.GetDbCommandBuilder(DataAdapter)
                            If Adding Then
                                ' Only the new row has to be attached; a loaded row already
                                ' belongs to the table and the assignments above have marked it
                                ' Modified, which is what selects the UPDATE path.
                                DataTable.Rows.Add(DataRow)
                                DataAdapter.InsertCommand = DbBuilder.GetInsertCommand
                            Else
                                DataAdapter.UpdateCommand = DbBuilder.GetUpdateCommand
                            End If
                            Me.PerformUpdate(DataAdapter, DataTable)
                        End Using
                    End Using
                End Using
            End If

            ' PerformUpdate's return value is not inspected, so True here means the blank-key
            ' check passed and no exception was raised.
            Return GoodResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' True when a UPIPROPS row exists for the device; a swallowed exception also yields False.
    ''' </summary>
    Public Function UPIProps_Exists(ByVal MacNum As String) As Boolean

        Dim Result As Boolean = False

        Try
            Dim SqlCmd As String = "SELECT COUNT(*) FROM UPIPROPS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If Me.ExecuteIntQuery(SqlCmd) > 0 Then
                Result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Collects the StoreForward and IFMode of every device into a dictionary keyed by MacNum.
    ''' Dictionary.Add throws on a repeated MacNum, which returns False and leaves the entries added
    ''' before the repeat in ModeRecs, since this method does not clear the dictionary on failure.
    ''' </summary>
    Public Function UPIProps_GetAllModes(ByRef ModeRecs As Dictionary(Of String, dbUPIModes)) As Boolean

        Try
            ModeRecs = New Dictionary(Of String, dbUPIModes)

            Const TableName As String = "UPIPROPS"
            Dim SqlString As String = "SELECT MacNum, StoreForward, IFMode FROM UPIPROPS ORDER BY MacNum"

            Using DataTable As DataTable = Me.FillDataTable(TableName, SqlString)
                For Each DataRow As DataRow In DataTable.Rows
                    Dim MacNum As String = CStr(DataRow("MacNum"))
                    Dim Rec As New dbUPIModes

                    Rec.MacNum = MacNum
                    Rec.StoreForward = CInt(DataRow("StoreForward"))
                    Rec.IFMode = CInt(DataRow("IFMode"))

                    ModeRecs.Add(MacNum, Rec)
                Next
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns the device's IFMode, passing 0 as the second argument to ExecuteIntQuery. Result
    ''' also starts at 0, so a caught exception returns 0 as well and callers cannot tell it from a
    ''' stored 0.
    ''' </summary>
    Public Function UPIProps_GetIFMode(ByVal MacNum As String) As Integer

        Dim Result As Integer = 0

        Try
            Dim SqlCmd As String = "SELECT IFMode FROM UPIPROPS WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            Result = Me.ExecuteIntQuery(SqlCmd, 0)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Copies the device's UPIPROPS row into a new dbUPIProps. When no row exists, Rec is left
    ''' exactly as the caller passed it and the result is False.
    ''' </summary>
    Public Function UPIProps_GetItem(ByVal MacNum As String, ByRef Rec As dbUPIProps) As Boolean

        Dim GoodResult As Boolean = False

        Try
            Const TableName As String = "UPIPROPS"

            Dim SqlCmd As String = "SELECT * FROM UPIPROPS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"

            Using DataTable As DataTable = Me.FillDataTable(TableName, SqlCmd)
                If DataTable.Rows.Count > 0 Then
                    Dim DataRow As DataRow = DataTable.Rows(0)

                    ' Rec is replaced before the columns are converted, so if a later CInt, CStr,
                    ' CBool or CDbl throws on a DBNull value the caller gets False with Rec
                    ' pointing at a partly filled record.
                    Rec = New dbUPIProps

                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.AbsoluteTimeout = CInt(DataRow("AbsoluteTimeout"))
                    Rec.SilenceTimeout = CInt(DataRow("SilenceTimeout"))
                    Rec.PageSecCode = CStr(DataRow("PageSecCode"))
                    Rec.PassCode = CStr(DataRow("PassCode"))
                    Rec.ReverseFXSLeads = CBool(DataRow("ReverseFXSLeads"))
                    Rec.PageVolume = CDbl(DataRow("PageVolume"))
                    Rec.CustomPageSound = CBool(DataRow("CustomPageSound"))
                    Rec.StoreForward = CInt(DataRow("StoreForward"))
                    Rec.ForwardRepeat = CInt(DataRow("ForwardRepeat"))
                    Rec.PrePageAlertTone = CBool(DataRow("PrePageAlertTone"))
                    Rec.InterPageDelay = CInt(DataRow("InterPageDelay"))
                    Rec.DTMFSignaling = CBool(DataRow("DTMFSignaling"))
                    Rec.DTMFDigits = CInt(DataRow("DTMFDigits"))
                    Rec.DelayAfterDTMF = CInt(DataRow("DelayAfterDTMF"))
                    Rec.PotsPriority = CInt(DataRow("PotsPriority"))
                    Rec.IFMode = CInt(DataRow("IFMode"))
                    Rec.FXOOutCIDWait = CBool(DataRow("FXOOutCIDWait"))
                    Rec.FXORPDest = CInt(DataRow("FXORPDest"))
                    Rec.FXSRPDest = CInt(DataRow("FXSRPDest"))
                    Rec.FXOAutoDest = CStr(DataRow("FXOAutoDest"))
                    Rec.FXSRingTimeout = CInt(DataRow("FXSRingTimeout"))
                    Rec.FXOOutHookDelay = CInt(DataRow("FXOOutHookDelay"))
                    Rec.DialToneType = CInt(DataRow("DialToneType"))
                    Rec.FXOOutRecVol = CInt(DataRow("FXOOutRecVol"))
                    Rec.FXOOutXmtVol = CInt(DataRow("FXOOutXmtVol"))
                    Rec.AutoDTMF = CStr(DataRow("AutoDTMF"))

                    GoodResult = True
                End If
            End Using

            Return GoodResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return GoodResult
        End Try

    End Function
    ''' <summary>
    ''' Sets AutoDTMF back to the value FixString returns for an empty string. The extra AutoDTMF
    ''' condition skips a row that already holds that value, so the affected count and RecsChanged
    ''' reflect a real change: resetting an already reset device gives 0 rows and RecsChanged False.
    ''' </summary>
    Public Function UPIProps_ResetAutoDTMF(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim SqlCmd As String = "UPDATE UPIPROPS SET AutoDTMF='" & MiscSupport.FixString("") & "' WHERE (MacNum ='" & MiscSupport.FixString(MacNum) & "') AND (AutoDTMF <> '" & MiscSupport.FixString("") & "')"
            If Me.PerformCommand(SqlCmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Sets DialToneType back to DEF_UPI_DIAL_TONE_TYPE, using the same "only where different"
    ''' condition so RecsChanged is True only when a stored value actually changed.
    ''' </summary>
    Public Function UPIProps_ResetDialToneType(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            ' The default is converted with CInt and written into the SQL as a bare number, so it
            ' is compared numerically rather than as a quoted string.
            Dim SqlCmd As String = "UPDATE UPIPROPS SET DialToneType=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_DIAL_TONE_TYPE) & " WHERE (MacNum ='" & MiscSupport.FixString(MacNum) & "') AND (DialToneType <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_UPI_DIAL_TONE_TYPE) & ")"
            If Me.PerformCommand(SqlCmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
#End Region

End Class
