' Reads and writes rows of the COUNTDOWN, CSRINFO, DAYNIGHTTIMES, DBLOG, DBINFO and DBVERSION
' tables for the shared BaseAccess class. Reads build a SQL string, load it through FillDataTable
' or a single-value query helper, and copy columns into VoipDataAccess.DataItems records handed
' back ByRef. Writes either run a direct SQL statement through PerformCommand, or load the target
' rows with a data adapter, edit them in memory and let a command builder produce the
' INSERT/UPDATE that PerformUpdate applies. Every method catches all exceptions, traces them and
' signals failure through its return value (False, 0 or "") rather than throwing. String keys go
' through FixString before concatenation, while integer keys are concatenated directly.
Imports System.Data.Common
Imports VDA = VoipDataAccess.DataItems
Imports VDS = VoipDataAccess.DataSupport

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "Countdown"

  ''' <summary>
  ''' Returns True only when a row exists for MacNum and every column converts. When no row matches,
  ''' Rec is left as the caller passed it. If a conversion fails partway, for example a DBNull
  ''' column under CInt, Rec already points at a new, partly filled record even though False is
  ''' returned.
  ''' </summary>
  Public Function Countdown_GetItem(MacNum As String, ByRef Rec As VDA.dbCountdown) As Boolean
    Dim Value As Boolean = False

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      'SELECT * FROM COUNTDOWN WHERE (MacNum='0080F0003412')
      Cmd = "SELECT * FROM COUNTDOWN " &
            "WHERE (MacNum='" & VDS.MiscSupport.FixString(MacNum) & "')"
      DTable = FillDataTable("COUNTDOWN", Cmd)
      Using (DTable)
        If ((DTable.Rows.Count > 0)) Then
          DRow = DTable.Rows(0)
          Rec = New VDA.dbCountdown
          Rec.MacNum = CStr(DRow("MacNum"))
          Rec.DownSeconds = CInt(DRow("DownSeconds"))
          Rec.DownIncrement = CInt(DRow("DownIncrement"))
          Rec.DownMinimum = CInt(DRow("DownMinimum"))
          Rec.DownMaximum = CInt(DRow("DownMaximum"))
          Rec.DownGoNegative = CBool(DRow("DownGoNegative"))
          Rec.DownMaxNegative = CInt(DRow("DownMaxNegative"))
          Rec.DownWarn = CInt(DRow("DownWarn"))
          Rec.DownVerbosity = CInt(DRow("DownVerbosity"))
          Rec.DownBuzzZero = CBool(DRow("DownBuzzZero"))
          Rec.DownPriority = CInt(DRow("DownPriority"))
          Rec.CountUpMax = CInt(DRow("CountUpMax"))
          Rec.CountUpRoll = CBool(DRow("CountUpRoll"))
          Value = True
        End If
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

#End Region

#Region "CSR Info"

  ''' <summary>
  ''' Upserts one CSR row keyed by CSRID. A CSRID of zero or less is rejected with False and no
  ''' database access.
  ''' </summary>
  Public Function CSRInfo_AddEdit(Rec As VDA.dbCSRInfo) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      Dim DAdapter As DbDataAdapter
      Dim DBuilder As DbCommandBuilder
      Dim AddMode As Boolean
      Value = True

      If (Rec.CSRID <= 0) Then
        Value = False
      Else
        Cmd = "SELECT * FROM CSRINFO " &
              "WHERE (CSRID=" & Rec.CSRID & ")"
        DTable = New DataTable("CSRINFO")
        Using (DTable)
          DAdapter = GetDbDataAdapter(Cmd)
          Using (DAdapter)
            ' FillSchema loads the table's key and column metadata before the data, which the
            ' command builder relies on to generate INSERT/UPDATE commands that target this row.
            DAdapter.FillSchema(DTable, SchemaType.Source)
            DAdapter.Fill(DTable)
            ' No existing row means add mode. Only a new row gets its CSRID set; an existing row
            ' keeps its key and has only the descriptive columns overwritten.
            If (DTable.Rows.Count = 0) Then
              AddMode = True
              DRow = DTable.NewRow
              DRow("CSRID") = Rec.CSRID
            Else
              DRow = DTable.Rows(0)
            End If
            DRow("Description") = Rec.Description
            DRow("CommonName") = Rec.CommonName
            DRow("OrgName") = Rec.OrgName
            DRow("OrgUnit") = Rec.OrgUnit
            DRow("City") = Rec.City
            DRow("State") = Rec.State
            DRow("Country") = Rec.Country
            DRow("SubAltNames") = Rec.SubAltNames
            DBuilder = GetDbCommandBuilder(DAdapter)
            Using (DBuilder)
              ' Only the command matching the mode is generated. In add mode the new row must be
              ' added to the table first, or PerformUpdate would see no pending insert.
              If (AddMode) Then
                DTable.Rows.Add(DRow)
                DAdapter.InsertCommand = DBuilder.GetInsertCommand()
              Else
                DAdapter.UpdateCommand = DBuilder.GetUpdateCommand()
              End If
              PerformUpdate(DAdapter, DTable)
            End Using
          End Using
        End Using
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Value = False
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Returns True whenever PerformCommand does not throw, including when no row has that CSRID.
  ''' </summary>
  Public Function CSRInfo_Delete(CSRID As Integer) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String = "DELETE FROM CSRINFO " &
                          "WHERE (CSRID=" & CSRID & ")"
      PerformCommand(Cmd)
      Value = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Value = False
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Removes every CSR row. As with the single delete, success means only that no exception
  ''' occurred.
  ''' </summary>
  Public Function CSRInfo_DeleteAll() As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String = "DELETE FROM CSRINFO"
      PerformCommand(Cmd)
      Value = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Value = False
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Recs is replaced with a fresh list before the query, so the caller's previous list is never
  ''' appended to. Rows come sorted by CommonName, then CSRID. On an exception, such as CStr on a
  ''' DBNull column, False is returned and Recs keeps the records converted so far.
  ''' </summary>
  Public Function CSRInfo_GetAll(ByRef Recs As List(Of VDA.dbCSRInfo)) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      Dim Rec As VDA.dbCSRInfo
      Value = True
      Recs = New List(Of VDA.dbCSRInfo)
      Cmd = "SELECT * FROM CSRINFO ORDER BY CommonName, CSRID"
      DTable = FillDataTable("CSRINFO", Cmd)
      Using (DTable)
        For Each DRow In DTable.Rows
          Rec = New VDA.dbCSRInfo
          Rec.CSRID = CInt(DRow("CSRID"))
          Rec.Description = CStr(DRow("Description"))
          Rec.CommonName = CStr(DRow("CommonName"))
          Rec.OrgName = CStr(DRow("OrgName"))
          Rec.OrgUnit = CStr(DRow("OrgUnit"))
          Rec.City = CStr(DRow("City"))
          Rec.State = CStr(DRow("State"))
          Rec.Country = CStr(DRow("Country"))
          Rec.SubAltNames = CStr(DRow("SubAltNames"))
          Recs.Add(Rec)
        Next
      End Using
    Catch ex As Exception
      Value = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Value starts False, so a missing row or an exception both return False. Rec is assigned only
  ''' once a row is found.
  ''' </summary>
  Public Function CSRInfo_GetItem(CSRID As Integer, ByRef Rec As VDA.dbCSRInfo) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      Cmd = "SELECT * FROM CSRINFO " &
            "WHERE CSRID=" & CSRID
      DTable = FillDataTable("CSRINFO", Cmd)
      Using (DTable)
        If ((DTable.Rows.Count > 0)) Then
          DRow = DTable.Rows(0)
          Rec = New VDA.dbCSRInfo
          Rec.CSRID = CInt(DRow("CSRID"))
          Rec.Description = CStr(DRow("Description"))
          Rec.CommonName = CStr(DRow("CommonName"))
          Rec.OrgName = CStr(DRow("OrgName"))
          Rec.OrgUnit = CStr(DRow("OrgUnit"))
          Rec.City = CStr(DRow("City"))
          Rec.State = CStr(DRow("State"))
          Rec.Country = CStr(DRow("Country"))
          Rec.SubAltNames = CStr(DRow("SubAltNames"))
          Value = True
        End If
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Picks a free CSRID, preferring BestStartID, by trying four steps in turn until one sets Value.
  ''' Returns 0 if none succeeds or an exception occurs.
  ''' </summary>
  Public Function CSRInfo_GetNextID(BestStartID As Integer) As Integer
    Dim Cmd As String
    Dim Value As Integer = 0

    Try
      If (Value = 0) Then
        Cmd = "SELECT COUNT(*) FROM CSRINFO"
        ' An empty table gives BestStartID if positive, otherwise 1.
        If (ExecuteIntQuery(Cmd) = 0) Then
          If (BestStartID > 0) Then
            Value = BestStartID
          Else
            Value = 1
          End If
        End If
      End If
      ' Without a preferred start, a zero result from this lookup is taken as ID 1 being free. For
      ' example, existing IDs 2 and 3 give 1.
      If ((Value = 0) AndAlso (BestStartID <= 0)) Then
        Cmd = "SELECT CSRID FROM CSRINFO WHERE CSRID=1"
        If (ExecuteIntQuery(Cmd) = 0) Then
          Value = 1
        End If
      End If
      If (Value = 0) Then
        Dim MaxNum As Integer
        ' Finds IDs whose successor is missing, sorted so the lowest comes first, and uses that ID
        ' plus one. With IDs 1,2,3,5 and no start this finds 3 and returns 4. With BestStartID 4
        ' only 5 qualifies, giving 6.
        Cmd = "SELECT A.CSRID FROM CSRINFO AS A WHERE NOT EXISTS " &
              "(SELECT B.CSRID FROM CSRINFO AS B WHERE (B.CSRID=(A.CSRID + 1))) "
        If (BestStartID > 0) Then
          Cmd &= "AND (A.CSRID >= " & BestStartID & ") "
        End If
        Cmd &= "ORDER BY A.CSRID"
        MaxNum = ExecuteIntQuery(Cmd)
        If (MaxNum >= 1) Then
          Value = (MaxNum + 1)
        End If
      End If
      ' Reached when BestStartID is above every existing gap, for example start 10 with IDs
      ' 1,2,3,5. Repeating the search without the lower bound then returns 4, a value below
      ' BestStartID.
      If ((Value = 0) And (BestStartID > 0)) Then
        Dim MaxNum As Integer
        'Try again from scratch...
        Cmd = "SELECT A.CSRID FROM CSRINFO AS A WHERE NOT EXISTS " &
              "(SELECT B.CSRID FROM CSRINFO AS B WHERE (B.CSRID=(A.CSRID + 1))) " &
              "ORDER BY A.CSRID"
        MaxNum = ExecuteIntQuery(Cmd)
        If (MaxNum >= 1) Then
          Value = (MaxNum + 1)
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Returns 0 when the count query throws, which looks the same as an empty table.
  ''' </summary>
  Public Function CSRInfo_GetNumEntries() As Integer
    Dim Value As Integer

    Try
      Dim Cmd As String
      Value = 0
      Cmd = "SELECT COUNT(*) FROM CSRINFO"
      Value = ExecuteIntQuery(Cmd)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return Value
    End Try

    Return Value
  End Function

#End Region

#Region "Day/Night Times"

  ''' <summary>
  ''' Upserts the day/night times of one device. An empty MacNum returns False. A null or empty Recs
  ''' returns True without touching the database.
  ''' </summary>
  Public Function DayNightTimes_AddEdit(MacNum As String, Recs As List(Of VDA.dbDayNightTime)) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim AddMode As Boolean
      ' The two key values must match the primary key set by FillSchema in column order (MacNum,
      ' then DayIndex) for Rows.Find to work.
      Dim KeyVals(1) As Object
      Dim DRow As DataRow
      Dim Rec As VDA.dbDayNightTime
      Dim DTable As DataTable
      Dim DAdapter As DbDataAdapter
      Dim DBuilder As DbCommandBuilder
      Value = True

      If (String.IsNullOrEmpty(MacNum)) Then
        Value = False
      ElseIf ((Recs IsNot Nothing) AndAlso (Recs.Count > 0)) Then
        KeyVals(0) = MacNum
        Cmd = "SELECT * FROM DAYNIGHTTIMES " &
              "WHERE (MacNum='" & VDS.MiscSupport.FixString(MacNum) & "')"
        DTable = New DataTable("DAYNIGHTTIMES")
        Using (DTable)
          DAdapter = GetDbDataAdapter(Cmd)
          Using (DAdapter)
            DAdapter.FillSchema(DTable, SchemaType.Source)
            DAdapter.Fill(DTable)
            For Each Rec In Recs
              ' Records for a different MacNum are skipped silently. Rows already stored but
              ' absent from Recs are left unchanged.
              If (Rec.MacNum = MacNum) Then
                AddMode = False
                KeyVals(1) = Rec.DayIndex
                DRow = DTable.Rows.Find(KeyVals)
                If (DRow Is Nothing) Then
                  AddMode = True
                  DRow = DTable.NewRow
                  DRow("MacNum") = Rec.MacNum
                  DRow("DayIndex") = Rec.DayIndex
                End If
                DRow("DayHour") = Rec.DayHour
                DRow("DayMins") = Rec.DayMins
                DRow("NightHour") = Rec.NightHour
                DRow("NightMins") = Rec.NightMins
                If (AddMode) Then
                  DTable.Rows.Add(DRow)
                End If
              End If
            Next
            DBuilder = GetDbCommandBuilder(DAdapter)
            Using (DBuilder)
              ' Both commands are generated because one batch may mix newly added rows with edited
              ' existing ones.
              DAdapter.InsertCommand = DBuilder.GetInsertCommand()
              DAdapter.UpdateCommand = DBuilder.GetUpdateCommand()
              PerformUpdate(DAdapter, DTable)
            End Using
          End Using
        End Using
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Value = False
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Returns the device's rows keyed by DayIndex. Zero matching rows still returns True with an
  ''' empty dictionary. A repeated DayIndex would make Dictionary.Add throw, giving False with the
  ''' entries read so far.
  ''' </summary>
  Public Function DayNightTimes_GetItems(MacNum As String, ByRef Recs As Dictionary(Of Integer, VDA.dbDayNightTime)) As Boolean
    Dim Value As Boolean = False

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      Dim Key As Integer
      Dim Rec As VDA.dbDayNightTime
      Recs = New Dictionary(Of Integer, VDA.dbDayNightTime)
      Cmd = "SELECT * FROM DAYNIGHTTIMES " &
            "WHERE (MacNum='" & VDS.MiscSupport.FixString(MacNum) & "') " &
            "ORDER BY DayIndex"
      DTable = FillDataTable("DAYNIGHTTIMES", Cmd)
      Using (DTable)
        For Each DRow In DTable.Rows
          Key = CInt(DRow("DayIndex"))
          Rec = New VDA.dbDayNightTime
          Rec.MacNum = CStr(DRow("MacNum"))
          Rec.DayIndex = Key
          Rec.DayHour = CInt(DRow("DayHour"))
          Rec.DayMins = CInt(DRow("DayMins"))
          Rec.NightHour = CInt(DRow("NightHour"))
          Rec.NightMins = CInt(DRow("NightMins"))
          Recs.Add(Key, Rec)
        Next
        Value = True
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

#End Region

#Region "Database Log"

  ''' <summary>
  ''' Counts every log row, whatever its type.
  ''' </summary>
  Public Function DBLog_AnyEntries() As Boolean
    Return DBLog_AnyEntries(False)
  End Function

  ''' <summary>
  ''' When NonInfo is True, rows with MsgType None or Info are not counted.
  ''' </summary>
  Public Function DBLog_AnyEntries(NonInfo As Boolean) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Cmd = "SELECT COUNT(*) FROM DBLOG"
      ' The filter excludes the two MsgType values that the enum members None and Info convert to.
      If (NonInfo) Then
        Cmd &= " WHERE (MsgType <> " & CInt(DataCommon.LogMsgTypes.None) & ")" &
               " AND (MsgType <> " & CInt(DataCommon.LogMsgTypes.Info) & ")"
      End If
      If (ExecuteIntQuery(Cmd) > 0) Then
        Value = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' File.CreateText creates or overwrites FileName. An empty log still yields an empty file and
  ''' True. A DBNull message makes GetString throw, returning False with the lines written so far
  ''' left in the file.
  ''' </summary>
  Public Function DBLog_ExportToFile(FileName As String) As Boolean
    Dim Value As Boolean

    Try
      Dim Msg As String
      Dim MsgOrd As Integer
      Dim Cmd As String
      Value = True
      Cmd = "SELECT * FROM DBLOG ORDER BY RowID"
      Using SWriter As IO.StreamWriter = IO.File.CreateText(FileName)
        Using DBCmd As DbCommand = GetDbCommand(Cmd)
          Using DReader As DbDataReader = DBCmd.ExecuteReader()
            If (DReader.HasRows) Then
              ' The Message ordinal is looked up once, and only when there are rows, instead of
              ' for every row.
              MsgOrd = DReader.GetOrdinal("Message")
              While (DReader.Read())
                Msg = DReader.GetString(MsgOrd)
                SWriter.WriteLine(Msg)
              End While
            End If
          End Using
        End Using
      End Using
    Catch ex As Exception
      Value = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Only MsgType and Message are copied into each record; RowID serves just for ordering.
  ''' </summary>
  Public Function DBLog_GetAll(ByRef Recs As List(Of VDA.dbDatabaseLog)) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      Dim Rec As VDA.dbDatabaseLog
      Value = True
      Recs = New List(Of VDA.dbDatabaseLog)
      'Just fetch all entries, in their natural, insertion seq order.
      Cmd = "SELECT * FROM DBLOG ORDER BY RowID"
      DTable = FillDataTable("DBLOG", Cmd)
      Using (DTable)
        For Each DRow In DTable.Rows
          Rec = New VDA.dbDatabaseLog
          Rec.MsgType = CInt(DRow("MsgType"))
          Rec.Message = CStr(DRow("Message"))
          Recs.Add(Rec)
        Next
      End Using
    Catch ex As Exception
      Value = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

#End Region

#Region "Database Info"

  ''' <summary>
  ''' The CompactCount &lt; Integer.MaxValue condition stops the increment from overflowing. At the
  ''' maximum no row is updated and False is returned, as happens when the MAIN_ID row is missing.
  ''' </summary>
  Public Function DBInfo_AddCompactCount() As Boolean
    Dim Value As Boolean = False

    Try
      Dim Cmd As String
      Cmd = "UPDATE DBINFO " &
            "SET CompactCount=(CompactCount + 1) " &
            "WHERE (InfoID=" & VDA.dbDatabaseInfo.MAIN_ID & ") " &
            "AND (CompactCount < " & Integer.MaxValue & ")"
      If (PerformCommand(Cmd) > 0) Then
        Value = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' A failed read returns 0, the same as a count that was never incremented.
  ''' </summary>
  Public Function DBInfo_GetCompactCount() As Integer
    Dim Value As Integer = 0

    Try
      Dim Cmd As String
      Cmd = "SELECT CompactCount FROM DBINFO " &
            "WHERE InfoID=" & VDA.dbDatabaseInfo.MAIN_ID
      Value = ExecuteIntQuery(Cmd)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' False means PerformCommand reported no affected row or threw.
  ''' </summary>
  Public Function DBInfo_ResetCompactCount() As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Cmd = "UPDATE DBINFO " &
            "SET CompactCount=0 " &
            "WHERE InfoID=" & VDA.dbDatabaseInfo.MAIN_ID
      If (PerformCommand(Cmd) > 0) Then
        Value = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  Public Function DBInfo_GetToolActive() As Boolean
    Dim Value As Boolean = False

    Try
      Dim Cmd As String
      Cmd = "SELECT ToolActive FROM DBINFO " &
            "WHERE InfoID=" & VDA.dbDatabaseInfo.MAIN_ID
      ' Returns False on any exception, so a read error looks like the flag being off.
      Value = ExecuteBoolQuery(Cmd)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  Public Function DBInfo_SetToolActive(ToolActive As Boolean) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Cmd = "UPDATE DBINFO " &
            "SET ToolActive=" & VDS.MiscSupport.FixBool(ToolActive) & " " &
            "WHERE InfoID=" & VDA.dbDatabaseInfo.MAIN_ID
      If (PerformCommand(Cmd) > 0) Then
        Value = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

#End Region

#Region "Database Version"

  ''' <summary>
  ''' VersNum is cleared first, so a missing table row or a failure leaves it at 0. Only the first
  ''' row is read if several exist.
  ''' </summary>
  Public Function DBVersion_GetDBVersion(ByRef VersNum As Integer) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      Dim DRow As DataRow
      Dim DTable As DataTable
      VersNum = 0
      Cmd = "SELECT DBVersion FROM DBVERSION"
      DTable = FillDataTable("DBVERSION", Cmd)
      Using (DTable)
        If ((DTable.Rows.Count > 0)) Then
          DRow = DTable.Rows(0)
          VersNum = CInt(DRow("DBVersion"))
          Value = True
        End If
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Returns "" when the query throws.
  ''' </summary>
  Public Function DBVersion_GetToolVersion() As String
    Dim Value As String = ""

    Try
      Dim Cmd As String
      Cmd = "SELECT ToolVers FROM DBVERSION"
      Value = ExecuteStrQuery(Cmd)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

  Public Function DBVersion_WriteToolVersion(VersNum As String) As Boolean
    Dim Value As Boolean

    Try
      Dim Cmd As String
      ' Null or whitespace-only input is stored as an empty string. The UPDATE has no WHERE
      ' clause, so every DBVERSION row receives the value, and an empty table gives False.
      VersNum = If(String.IsNullOrWhiteSpace(VersNum), "", VersNum)
      Cmd = "UPDATE DBVERSION " &
            "SET ToolVers='" & VDS.MiscSupport.FixString(VersNum) & "'"
      If (PerformCommand(Cmd) > 0) Then
        Value = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Value
  End Function

#End Region

End Class
