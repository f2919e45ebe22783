' Reads and writes the per-device rows of the ICMAIN, ICSERVERS, IGMP and INPUTCHANNELS tables,
' where each row is selected by a MacNum string. Most methods build a SQL string or a positional
' parameterized command and pass it to the class's helpers: PerformCommand, FillDataTable,
' ExecuteIntQuery, and the adapter and command-builder factories. Each method reports its outcome
' as a Boolean, a count or a filled ByRef argument. None of them throws: every exception is
' written to Trace and becomes False, 0 or an emptied collection. Update and delete methods also
' set RecsChanged from the affected-row count. The add-or-edit methods load the current row
' through a data adapter, then either change it or create it, and write it back with a command
' builder.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "ICMain table support functions"

    ''' <summary>
    ''' The WHERE clause matches only rows whose flag holds the opposite of UseServerTime, so the
    ''' count reflects real flips. Asking for True on a row that is already True updates nothing and
    ''' leaves RecsChanged False. A row holding False is rewritten and gives Count 1.
    ''' </summary>
    Public Function ICMain_ResetUseServerTime(ByVal MacNum As String, ByVal UseServerTime As Boolean, ByRef RecsChanged As Boolean) As Boolean
        '  Reset UseServerTime in the ICMAIN table by setting it to the specified value.
        '  Specify whether any records changed.
        Try
            ' RecsChanged is cleared before any work, so a call that throws and returns False also
            ' reports no change.
            RecsChanged = False
            ' FixBool supplies the value to write, and BoolCond builds the test against the
            ' negated value; that negation is what keeps rows that already match out of the
            ' update.
            Dim Query As String = "UPDATE ICMAIN SET UseServerTime=" & FixBool(UseServerTime) & " " & _
                                  "WHERE " & BoolCond("UseServerTime", (Not UseServerTime)) & " AND " & _
                                  "(MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = PerformCommand(Query)
            ' The value from PerformCommand is used as the affected-row count; any positive count
            ' means at least one row was rewritten.
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The default of 5 appears in both the SET and the WHERE text and must be changed in both
    ''' places together. A row holding 10 is set to 5 and gives RecsChanged True; a row already
    ''' holding 5 is skipped and gives Count 0.
    ''' </summary>
    Public Function ICMain_ResetRtpTimeout(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        '  Reset RtpTimeout in the ICMAIN table to the default value.
        '  Specify whether any records changed.
        Try
            RecsChanged = False
            Dim Query As String = "UPDATE ICMAIN SET RtpTimeout=" & "5" & " " & _
                                  "WHERE (RtpTimeout <> " & "5" & ") AND " & _
                                  "(MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rec must not be Nothing, or the exception makes the method return False. ICFont and ICColor
    ''' are concatenated unquoted, so they are written as numeric literals. Because of the OR, a row
    ''' with the same font but a different color still matches, and both columns are rewritten with
    ''' Count 1.
    ''' </summary>
    Public Function ICMain_UpdateSignFontColor(ByVal Rec As dbICMain, ByRef RecsChanged As Boolean) As Boolean
        '  Update the font and color information in the ICMAIN table.
        '  Specify whether any records changed.
        Try
            RecsChanged = False
            Dim Query As String = "UPDATE ICMAIN SET " & _
                                  "ICFont=" & Rec.ICFont & ", " & _
                                  "ICColor=" & Rec.ICColor & " " & _
                                  "WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND " & _
                                  "((ICFont <> " & Rec.ICFont & ") OR (ICColor <> " & Rec.ICColor & "))"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The row changes when either field differs. If UsePriorityColor already equals Rec's value
    ''' but HighPriorityLevel is 2 in the table and 3 in Rec, the HighPriorityLevel test matches and
    ''' both columns are written.
    ''' </summary>
    Public Function ICMain_UpdateSignPriority(ByVal Rec As dbICMain, ByRef RecsChanged As Boolean) As Boolean
        '  Update the priority information in the ICMAIN table.
        '  Specify whether any records changed.
        Try
            RecsChanged = False
            Dim Query As String = "UPDATE ICMAIN SET " & _
                                  "UsePriorityColor=" & FixBool(Rec.UsePriorityColor) & ", " & _
                                  "HighPriorityLevel=" & Rec.HighPriorityLevel & " " & _
                                  "WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND " & _
                                  "(" & BoolCond("UsePriorityColor", (Not Rec.UsePriorityColor)) & " OR " & _
                                  "(HighPriorityLevel <> " & Rec.HighPriorityLevel & "))"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "ICServers table support functions"

    ''' <summary>
    ''' A Nothing or empty list returns True without touching the database.
    ''' </summary>
    Public Function ICServers_Add(ByVal Recs As List(Of dbICServer)) As Boolean
        '  Add recs to the ICSERVERS table.
        Try
            Dim RetVal As Boolean = True
            If (Recs IsNot Nothing) AndAlso (Recs.Count > 0) Then
                ' The ? placeholders are bound by position, so the order of the Parameters.Add
                ' calls must match this column list; the names passed to GetDbParameter do not
                ' decide the binding.
                Dim query As String = "INSERT INTO ICSERVERS ([MacNum], [ServerID], [ServerAddress], [ServerPort], [Prefix]) " & _
                                      "VALUES (?,?,?,?,?)"
                ' One command is reused for the whole list. Parameters.Clear on each pass makes
                ' every record bind exactly five fresh values instead of piling up parameters.
                Using Cmd As DbCommand = GetDbCommand(query)
                    For Each rec In Recs
                        With Cmd
                            .Parameters.Clear()
                            .Parameters.Add(GetDbParameter("@MacNum", rec.MacNum))
                            .Parameters.Add(GetDbParameter("@ServerID", rec.ServerID))
                            .Parameters.Add(GetDbParameter("@ServerAddress", rec.ServerAddress))
                            .Parameters.Add(GetDbParameter("@ServerPort", rec.ServerPort))
                            .Parameters.Add(GetDbParameter("@Prefix", rec.Prefix))
                            ' Each insert is expected to affect exactly one row. A mismatch marks
                            ' the result False, but the loop still goes on to insert the remaining
                            ' records.
                            If (PerformCommand(Cmd) <> 1) Then RetVal = False
                        End With
                    Next
                End Using
            End If
            Return RetVal
        Catch ex As Exception
            ' An exception partway through the list returns False; rows this call inserted before
            ' the failing record are not removed by this method.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every server row for the MacNum; RecsChanged is True when at least one existed.
    ''' </summary>
    Public Function ICServers_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        '  Remove recs from the ICSERVERS table.
        Try
            RecsChanged = False
            Dim Query As String = "DELETE FROM ICSERVERS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ICServers_GetAll(ByVal MacNum As String, ByRef Recs As List(Of dbICServer)) As Boolean
        '  Get all recs from the ICSERVERS table.
        Dim RetVal As Boolean
        Try
            RetVal = True
            ' Recs is replaced with a new list before the query, so the caller never gets Nothing
            ' back and never sees entries left from an earlier call.
            Recs = New List(Of dbICServer)
            Dim Query As String = "SELECT * FROM ICSERVERS " & _
                                  "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                                  "ORDER BY ServerID"
            ' ORDER BY ServerID returns the servers in ascending ID order, and that order is kept
            ' in the list.
            Using Tble As DataTable = FillDataTable("ICSERVERS", Query)
                For Each row As DataRow In Tble.Rows
                    Dim rec As New dbICServer
                    ' CStr and CInt throw on a DBNull column, which sends control to the Catch
                    ' block and returns False.
                    rec.MacNum = CStr(row("MacNum"))
                    rec.ServerID = CInt(row("ServerID"))
                    rec.ServerAddress = CStr(row("ServerAddress"))
                    rec.ServerPort = CInt(row("ServerPort"))
                    rec.Prefix = CStr(row("Prefix"))
                    Recs.Add(rec)
                Next
            End Using
            Return RetVal
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Finally also runs after the Return in the Try block, but it clears the list only
            ' when RetVal is False. The caller therefore receives either every row or an empty
            ' list, never part of the rows.
            If (Not RetVal) AndAlso (Recs IsNot Nothing) Then
                Recs.Clear()
            End If
        End Try
    End Function

    Public Function ICServers_GetNumServers(ByVal MacNum As String) As Integer
        '  Get the number of recs in the ICSERVERS table.
        Dim NumServers As Integer = 0
        Try
            Dim Query As String = "SELECT COUNT(*) FROM ICSERVERS WHERE (MacNum='" & FixString(MacNum) & "')"
            ' The result is 0 both when no servers exist and when the query fails, because the
            ' Catch block leaves NumServers at its initial value.
            NumServers = ExecuteIntQuery(Query)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return NumServers
    End Function

#End Region

#Region "IGMP table support functions"

    ''' <summary>
    ''' Returns True only when exactly one row was inserted. A failed insert, such as one for a
    ''' MacNum that is already stored, is traced and returns False.
    ''' </summary>
    Public Function IGMP_Add(ByVal Rec As dbIGMP) As Boolean
        '  Add a rec to the IGMP table.
        Dim RetVal As Boolean = False
        Try
            RetVal = False
            Dim query As String = "INSERT INTO IGMP ([MacNum], [KAEnabled], [KAInterval], [KAPort]) " & _
                                  "VALUES (?,?,?,?)"
            Using Cmd As DbCommand = GetDbCommand(query)
                With Cmd
                    .Parameters.Clear()
                    .Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                    .Parameters.Add(GetDbParameter("@KAEnabled", Rec.KAEnabled))
                    .Parameters.Add(GetDbParameter("@KAInterval", Rec.KAInterval))
                    .Parameters.Add(GetDbParameter("@KAPort", Rec.KAPort))
                    If (PerformCommand(Cmd) = 1) Then RetVal = True
                End With
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    Public Function IGMP_AddEdit(ByVal Rec As dbIGMP) As Boolean
        '  Add or edit a rec in the table.
        Try
            Dim RetVal As Boolean = True
            ' A blank or whitespace MacNum is rejected before any query runs. A Nothing Rec throws
            ' on this line and ends up as False.
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                RetVal = False
            Else
                Dim Query As String = "SELECT * FROM IGMP WHERE (MacNum='" & FixString(Rec.MacNum) & "')"
                Dim ItemRow As DataRow
                Dim Add As Boolean
                Using Table As New DataTable("IGMP")
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                        ' FillSchema with SchemaType.Source loads the column types and key
                        ' information, which DbCommandBuilder needs to generate an UPDATE for an
                        ' existing row.
                        Adapter.FillSchema(Table, SchemaType.Source)
                        Adapter.Fill(Table)
                        ' With no matching row, a new row is created, and MacNum is set only here;
                        ' an existing row already carries its key.
                        If (Table.Rows.Count = 0) Then
                            Add = True
                            ItemRow = Table.NewRow()
                            ItemRow("MacNum") = Rec.MacNum
                        Else
                            ItemRow = Table.Rows(0)
                        End If
                        ItemRow("KAEnabled") = Rec.KAEnabled
                        ItemRow("KAInterval") = Rec.KAInterval
                        ItemRow("KAPort") = Rec.KAPort
                        '
                        Using bldr As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                            If (Add) Then
                                ' Adding the row to the table only on the insert path puts it in
                                ' the Added state, so the adapter runs InsertCommand. An existing
                                ' row edited in place is in the Modified state and goes through
                                ' UpdateCommand.
                                Table.Rows.Add(ItemRow)
                                Adapter.InsertCommand = bldr.GetInsertCommand()
                            Else
                                Adapter.UpdateCommand = bldr.GetUpdateCommand()
                            End If
                            PerformUpdate(Adapter, Table)
                        End Using
                    End Using
                End Using
            End If
            ' The result is False only for a blank MacNum or when an exception is caught;
            ' otherwise the method reports success after PerformUpdate returns.
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function IGMP_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        '  Delete a rec from the IGMP table.
        Try
            RecsChanged = False
            Dim Query As String = "DELETE FROM IGMP WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function IGMP_Exists(ByVal MacNum As String) As Boolean
        '  See if the specified rec exists.
        Dim RetVal As Boolean = False
        Try
            Dim Query As String = "SELECT COUNT(*) FROM IGMP WHERE (MacNum='" & FixString(MacNum) & "')"
            ' Any count above zero means the row exists; a failed query also yields False, so a
            ' False result cannot tell a missing row from an error.
            If (ExecuteIntQuery(Query) > 0) Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' When no row matches or the query fails, Rec is left as the caller passed it. Only the first
    ''' matching row is read.
    ''' </summary>
    Public Function IGMP_GetItem(ByVal MacNum As String, ByRef Rec As dbIGMP) As Boolean
        '  Get the field values from the specified rec in the IGMP table.
        Dim RetVal As Boolean = False
        Try
            RetVal = False
            Dim Query As String = "SELECT * FROM IGMP WHERE (MacNum='" & FixString(MacNum) & "')"
            Using Tble As DataTable = FillDataTable("IGMP", Query)
                If (Tble.Rows.Count > 0) Then
                    '  Create a new object for the data.
                    Dim row As DataRow = Tble.Rows(0)
                    ' Rec is replaced before the fields are converted. If a conversion throws
                    ' partway, the caller's Rec is left as a partly filled new object while the
                    ' method returns False.
                    Rec = New dbIGMP
                    '  Fill the object.
                    Rec.MacNum = CStr(row("MacNum"))
                    Rec.KAEnabled = CBool(row("KAEnabled"))
                    Rec.KAInterval = CInt(row("KAInterval"))
                    Rec.KAPort = CInt(row("KAPort"))
                    '
                    RetVal = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

#End Region

#Region "InputChannels table support functions"

    ''' <summary>
    ''' Used by both InputChannels_GetAll overloads. It returns False when either argument is
    ''' Nothing. Conversion errors, such as DBNull in a column, are traced and returned as False
    ''' instead of thrown, so each caller decides how to treat a bad row.
    ''' </summary>
    Private Function InputChannels_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbInputChannel) As Boolean
        ' Get values from a DataRow into a data object.
        Dim RetVal As Boolean = False
        Try
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                Rec.MacNum = CStr(dbRow("MacNum"))
                Rec.BaseIndex = CInt(dbRow("BaseIndex"))
                Rec.Channel = CInt(dbRow("Channel"))
                Rec.Supervised = CBool(dbRow("Supervised"))
                Rec.InputConfig = CInt(dbRow("InputConfig"))
                Rec.SupLogMsg = CStr(dbRow("SupLogMsg"))
                Rec.SupRptInterval = CInt(dbRow("SupRptInterval"))
                Rec.SupExtDialCode = CStr(dbRow("SupExtDialCode"))
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Writes all eight columns, including the key columns MacNum and BaseIndex, so a newly created
    ''' row takes its identity entirely from Rec.
    ''' </summary>
    Private Function InputChannels_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbInputChannel) As Boolean
        ' Update a DataRow with values from a data object.
        Dim RetVal As Boolean = False
        Try
            If (dbRow IsNot Nothing) And (Rec IsNot Nothing) Then
                dbRow("MacNum") = Rec.MacNum
                dbRow("BaseIndex") = Rec.BaseIndex
                dbRow("Channel") = Rec.Channel
                dbRow("Supervised") = Rec.Supervised
                dbRow("InputConfig") = Rec.InputConfig
                dbRow("SupLogMsg") = Rec.SupLogMsg
                dbRow("SupRptInterval") = Rec.SupRptInterval
                dbRow("SupExtDialCode") = Rec.SupExtDialCode
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    Public Function InputChannels_Add(ByVal Recs As List(Of dbInputChannel)) As Boolean
        '  Add recs to the INPUTCHANNELS table.
        Try
            Dim RetVal As Boolean = True
            If (Recs IsNot Nothing) AndAlso (Recs.Count > 0) Then
                ' As in ICServers_Add, the positional placeholders follow the column order, one
                ' command is reused, and a record that does not insert exactly one row marks the
                ' result False while the loop continues.
                Dim query As String = "INSERT INTO INPUTCHANNELS ([MacNum], [BaseIndex], [Channel], [Supervised], [InputConfig], [SupLogMsg], [SupRptInterval], [SupExtDialCode]) " & _
                                      "VALUES (?,?,?,?,?,?,?,?)"
                Using Cmd As DbCommand = GetDbCommand(query)
                    For Each rec In Recs
                        With Cmd
                            .Parameters.Clear()
                            .Parameters.Add(GetDbParameter("@MacNum", rec.MacNum))
                            .Parameters.Add(GetDbParameter("@BaseIndex", rec.BaseIndex))
                            .Parameters.Add(GetDbParameter("@Channel", rec.Channel))
                            .Parameters.Add(GetDbParameter("@Supervised", rec.Supervised))
                            .Parameters.Add(GetDbParameter("@InputConfig", rec.InputConfig))
                            .Parameters.Add(GetDbParameter("@SupLogMsg", rec.SupLogMsg))
                            .Parameters.Add(GetDbParameter("@SupRptInterval", rec.SupRptInterval))
                            .Parameters.Add(GetDbParameter("@SupExtDialCode", rec.SupExtDialCode))
                            If (PerformCommand(Cmd) <> 1) Then RetVal = False
                        End With
                    Next
                End Using
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A channel row is identified by MacNum together with BaseIndex, and BaseIndex is concatenated
    ''' as an unquoted integer.
    ''' </summary>
    Public Function InputChannels_AddEdit(ByVal Rec As dbInputChannel) As Boolean
        '  Add or edit a rec in the table.
        Try
            Dim RetVal As Boolean = True
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                RetVal = False
            Else
                Dim Query As String = "SELECT * FROM INPUTCHANNELS " & _
                                      "WHERE (MacNum='" & FixString(Rec.MacNum) & "') " & _
                                      "AND (BaseIndex=" & Rec.BaseIndex & ")"
                Dim ItemRow As DataRow
                Dim Add As Boolean
                Using Table As New DataTable("INPUTCHANNELS")
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                        Adapter.FillSchema(Table, SchemaType.Source)
                        Adapter.Fill(Table)
                        If (Table.Rows.Count = 0) Then
                            Add = True
                            ItemRow = Table.NewRow()
                        Else
                            ItemRow = Table.Rows(0)
                        End If
                        '
                        If InputChannels_SetRowValues(ItemRow, Rec) = False Then
                            RetVal = False
                        Else
                            Using bldr As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                                ' As in IGMP_AddEdit, attaching the new row is what makes the
                                ' adapter insert it, while an existing row that was changed is
                                ' sent through the UPDATE.
                                If (Add) Then
                                    Table.Rows.Add(ItemRow)
                                    Adapter.InsertCommand = bldr.GetInsertCommand()
                                Else
                                    Adapter.UpdateCommand = bldr.GetUpdateCommand()
                                End If
                                PerformUpdate(Adapter, Table)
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

    Public Function InputChannels_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        '  Remove recs from the INPUTCHANNELS table.
        Try
            RecsChanged = False
            ' Deletes every channel row for the MacNum, whatever its BaseIndex.
            Dim Query As String = "DELETE FROM INPUTCHANNELS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function InputChannels_DeleteExtra(ByVal MacNum As String, ByVal NumInputChannels As Integer, ByRef RecsChanged As Boolean) As Boolean
        '  Remove recs from the INPUTCHANNELS table.
        '  Delete channels >= the specified value.
        Try
            RecsChanged = False
            ' BaseIndex is treated as zero-based here. With NumInputChannels = 4, rows 0 to 3 are
            ' kept and rows 4 and above are deleted; a value of 0 deletes every channel for the
            ' MacNum.
            Dim Query As String = "DELETE FROM INPUTCHANNELS " & _
                                  "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                                  "AND (BaseIndex >= " & NumInputChannels & ")"
            Dim Count As Integer = PerformCommand(Query)
            If (Count > 0) Then RecsChanged = True
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This overload returns the channels as a list in ascending BaseIndex order.
    ''' </summary>
    Public Function InputChannels_GetAll(ByVal MacNum As String, ByRef Recs As List(Of dbInputChannel)) As Boolean
        '  Get all recs from the INPUTCHANNELS table.
        '  Returns the recs in a list sorted by BaseIndex.
        Dim RetVal As Boolean
        Try
            RetVal = True
            Recs = New List(Of dbInputChannel)
            Dim Query As String = "SELECT * FROM INPUTCHANNELS " & _
                                  "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                                  "ORDER BY BaseIndex"
            Using Tble As DataTable = FillDataTable("INPUTCHANNELS", Query)
                For Each row As DataRow In Tble.Rows
                    Dim rec As New dbInputChannel
                    ' A row the helper cannot read marks the result False but does not stop the
                    ' loop; the Finally block then clears the whole list, so one bad row empties
                    ' the result.
                    If InputChannels_GetRowValues(row, rec) Then
                        Recs.Add(rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using
            Return RetVal
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If (RetVal = False) AndAlso (Recs IsNot Nothing) Then
                Recs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' This overload returns a dictionary keyed by BaseIndex, so the ORDER BY has no effect on
    ''' lookups.
    ''' </summary>
    Public Function InputChannels_GetAll(ByVal MacNum As String, ByRef Recs As Dictionary(Of Integer, dbInputChannel)) As Boolean
        '  Get all recs from the INPUTCHANNELS table.
        '  Returns the recs in a dictionary keyed by BaseIndex.
        Dim RetVal As Boolean
        Try
            RetVal = True
            Recs = New Dictionary(Of Integer, dbInputChannel)
            Dim Query As String = "SELECT * FROM INPUTCHANNELS " & _
                                  "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                                  "ORDER BY BaseIndex"
            Using Tble As DataTable = FillDataTable("INPUTCHANNELS", Query)
                Dim Key As Integer
                Dim rec As dbInputChannel
                For Each row As DataRow In Tble.Rows
                    rec = New dbInputChannel
                    ' The key is read before the helper runs, so a BaseIndex that cannot be
                    ' converted throws straight to the Catch block.
                    Key = CInt(row("BaseIndex"))
                    If InputChannels_GetRowValues(row, rec) Then
                        ' Dictionary.Add throws on a repeated key. Two rows with the same
                        ' BaseIndex for one MacNum therefore fail the whole call and leave an
                        ' empty dictionary.
                        Recs.Add(Key, rec)
                    Else
                        RetVal = False
                    End If
                Next
            End Using
            Return RetVal
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If (RetVal = False) AndAlso (Recs IsNot Nothing) Then
                Recs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Produces one entry per channel, indexed 0 to NumInputChannels - 1, holding that channel's
    ''' InputConfig or Unknown.
    ''' </summary>
    Public Function InputChannels_GetConfigList(ByVal MacNum As String, ByVal NumInputChannels As Integer, ByRef ConfigList As List(Of Integer)) As Boolean
        '  Populate the ConfigList with configured values.
        Dim RetVal As Boolean
        Dim ix As Integer
        Try
            RetVal = True
            ConfigList = New List(Of Integer)
            ' A zero or negative NumInputChannels returns True with an empty list and runs no
            ' query.
            If (NumInputChannels > 0) Then
                For ix = 1 To NumInputChannels
                    ' Every slot starts as Unknown, so channels with no stored row still have an
                    ' entry and the indexing below cannot go past the end of the list.
                    ConfigList.Add(VoipDeviceInfo.DeviceEnums.InputConfigs.Unknown)
                Next
                '
                Dim Query As String = "SELECT * FROM INPUTCHANNELS " & _
                                      "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                                      "ORDER BY BaseIndex"
                Dim Index As Integer, Config As Integer
                Using Tble As DataTable = FillDataTable("INPUTCHANNELS", Query)
                    For Each row As DataRow In Tble.Rows
                        Index = CInt(row("BaseIndex"))
                        Config = CInt(row("InputConfig"))
                        ' Rows whose BaseIndex lies outside the list are skipped. With
                        ' NumInputChannels = 3 and rows (0, A), (2, B) and (5, C), the result is
                        ' [A, Unknown, B]. A stored Unknown leaves its slot unchanged.
                        If (Config <> VoipDeviceInfo.DeviceEnums.InputConfigs.Unknown) AndAlso (Index >= 0 And Index < NumInputChannels) Then
                            ConfigList.Item(Index) = Config
                        End If
                    Next
                End Using
            End If
            Return RetVal
        Catch ex As Exception
            ' There is no Finally block here, so on failure ConfigList keeps whatever entries had
            ' already been filled.
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
