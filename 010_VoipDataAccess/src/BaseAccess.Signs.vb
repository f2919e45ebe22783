' Reads and writes per-device rows in the SERIALPROPS, SIGNBRIGHTNESS and SIGNS tables, keyed by
' MacNum, through the query, command and adapter helpers that BaseAccess shares with its other
' parts. Every public method here wraps its work in a Try, writes any exception to Trace and
' reports success as a Boolean, handing data back through ByRef parameters where it has any.
' Lookups build SQL text and read results through FillDataTable or ExecuteIntQuery, inserts use
' positional parameters, and the SIGNS edits load the row into a DataTable and save it back
' through a command builder. Signs_CopySettings merges selected settings from a source sign record
' into a destination sign's row, gated by the destination's features, and resets dependent
' brightness values when the brightness mode switches.
Imports System.Data.Common
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
   Inherits AccessHost

   ''' <summary>
   ''' Fills PropsRec from the first SERIALPROPS row matching both MacNum and PortNum and returns
   ''' True. When no row matches, PropsRec is left exactly as the caller passed it and the result is
   ''' False. A conversion failure on any column, such as a DBNull in BaudRate, lands in the Catch
   ''' and also returns False, but PropsRec may already point at a partly filled new record.
   ''' </summary>
   Public Function SerialProps_GetItem(ByVal MacNum As String, ByVal PortNum As Integer, ByRef PropsRec As dbSerialProps) As Boolean
      Dim RetVal As Boolean = False
      Try

         Dim SQL As String = "SELECT * FROM SERIALPROPS " &
                             "WHERE (MacNum='" & FixString(MacNum) & "') " &
                             "AND (PortNum=" & CStr(PortNum) & ")"

         Using DataTable As DataTable = FillDataTable("SERIALPROPS", SQL)

            ' Only Rows(0) is read, so if more than one row shared the same MacNum and PortNum the
            ' others would be ignored.
            If DataTable.Rows.Count > 0 Then

               Dim Row As DataRow = DataTable.Rows(0)

               PropsRec = New dbSerialProps
               PropsRec.MacNum = CStr(Row("MacNum"))
               PropsRec.PortNum = CInt(Row("PortNum"))
               PropsRec.BaudRate = CInt(Row("BaudRate"))
               PropsRec.StopBits = CInt(Row("StopBits"))
               PropsRec.Parity = CInt(Row("Parity"))
               PropsRec.DataBits = CInt(Row("DataBits"))
               PropsRec.FlowControl = CInt(Row("FlowControl"))
               PropsRec.TcpCtrlPort = CInt(Row("TcpCtrlPort"))
               PropsRec.TcpDataPort = CInt(Row("TcpDataPort"))
               PropsRec.MaxConnections = CInt(Row("MaxConnections"))
               PropsRec.ConnectionTimeout = CInt(Row("ConnectionTimeout"))
               RetVal = True

            End If

         End Using

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return RetVal
      End Try
   End Function

   ''' <summary>
   ''' Collects the PortNum values that have a SERIALPROPS row for this MacNum. PortNums is replaced
   ''' with a new set before the query runs, so with no rows it comes back empty rather than
   ''' Nothing, and on an exception it holds whatever ports were added before the failure, with the
   ''' result False.
   ''' </summary>
   Public Function SerialProps_GetLoadedNums(ByVal MacNum As String, ByRef PortNums As HashSet(Of Integer)) As Boolean
      Try

         PortNums = New HashSet(Of Integer)

         Dim SQL As String = "SELECT PortNum FROM SERIALPROPS " &
                             "WHERE (MacNum='" & FixString(MacNum) & "') " &
                             "ORDER BY PortNum"

         Dim PortNum As Integer

         Using DataTable As DataTable = FillDataTable("SERIALPROPS", SQL)
            If DataTable.Rows.Count > 0 Then
               For Each DataRow As DataRow In DataTable.Rows
                  PortNum = CInt(DataRow("PortNum"))
                  ' HashSet.Add ignores a PortNum it already holds, so repeated values in the
                  ' table collapse to one entry.
                  PortNums.Add(PortNum)
               Next
            End If
         End Using

         Return True

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Reports whether DataPortValue is already used as TcpDataPort by another port of the same
   ''' MacNum. The row for PortNum itself is excluded, so a port that keeps its own data port is not
   ''' flagged. Example: if port 2 of a device holds TcpDataPort 4001, checking port 1 with 4001
   ''' counts one row and returns True, while checking port 2 with 4001 counts zero and returns
   ''' False.
   ''' </summary>
   Public Function SerialProps_DataPortInUse(ByVal MacNum As String, ByVal PortNum As Integer,
                                             ByVal DataPortValue As Integer) As Boolean

      Dim SQL As String ' Query String
      Dim RetVal As Boolean = False

      Try

         ' Zero or negative values skip the query and return False, so an unset data port is never
         ' reported as a clash.
         If DataPortValue > 0 Then
            SQL = "SELECT COUNT(*) FROM SERIALPROPS " &
                  "WHERE (MacNum='" & FixString(MacNum) & "') " &
                  "AND (PortNum <> " & PortNum & ") " &
                  "AND (TcpDataPort=" & DataPortValue & ")"
            If ExecuteIntQuery(SQL) > 0 Then RetVal = True
         End If

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return RetVal
      End Try

   End Function

   ''' <summary>
   ''' Checks every SERIALPROPS row, across all MacNums, for Port in either the control or the data
   ''' port column, unlike SerialProps_DataPortInUse, which looks at one device and at data ports
   ''' only. A Port of zero or less returns False without querying.
   ''' </summary>
   Public Function SerialProps_PortInUse(ByVal Port As Integer) As Boolean
      Dim SQL As String          ' Query String
      Dim RetVal As Boolean = False
      Try

         If Port > 0 Then
            SQL = "SELECT COUNT(*) FROM SERIALPROPS " &
                  "WHERE ((TcpCtrlPort=" & Port & ") OR (TcpDataPort=" & Port & "))"
            If ExecuteIntQuery(SQL) > 0 Then RetVal = True
         End If

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return RetVal
      End Try
   End Function


   ''' <summary>
   ''' Writes the same TcpCtrlPort value into every port row of the given MacNum in one UPDATE. The
   ''' affected row count is not checked, so True is returned even when the device has no
   ''' SERIALPROPS rows.
   ''' </summary>
   Public Function SerialProps_SetTcpCtrlPorts(ByVal MacNum As String, ByVal PortVal As Integer) As Boolean


      Try

         Dim SQL As String = "UPDATE SERIALPROPS " &
                             "SET TcpCtrlPort=" & PortVal & " " &
                             "WHERE (MacNum='" & FixString(MacNum) & "')"

         PerformCommand(SQL)

         Return True

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Inserts one SIGNBRIGHTNESS row per record through a single reused command. A Nothing or empty
   ''' list inserts nothing and returns True. If any insert affects a row count other than one, the
   ''' result becomes False, but the loop carries on, so the remaining records are still written.
   ''' </summary>
   Public Function SignBrightness_Add(ByVal Recs As List(Of dbSignBrightness)) As Boolean
      Try

         Dim RetVal As Boolean = True

         If Recs IsNot Nothing Then
            If Recs.Count > 0 Then

               Dim SQL As String = "INSERT INTO SIGNBRIGHTNESS " &
                                     "([MacNum], [HourID], [BrightLevel]) VALUES " &
                                     "(?,?,?)"

               Using DbCommand As DbCommand = GetDbCommand(SQL)

                  For Each Rec As dbSignBrightness In Recs
                     ' Parameters are cleared and rebuilt for each record. The ? placeholders bind
                     ' by position, so the Add order must match the column order of the INSERT.
                     DbCommand.Parameters.Clear()
                     DbCommand.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                     DbCommand.Parameters.Add(GetDbParameter("@HourID", Rec.HourID))
                     DbCommand.Parameters.Add(GetDbParameter("@BrightLevel", Rec.BrightLevel))
                     If PerformCommand(DbCommand) <> 1 Then
                        RetVal = False
                     End If
                  Next

               End Using

            End If

         End If

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Removes every brightness row for the MacNum and sets RecsChanged only when at least one row
   ''' was deleted. Finding nothing to delete still returns True; False means the command threw.
   ''' </summary>
   Public Function SignBrightness_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim lcls_SQ As String
      Try
         RecsChanged = False

         lcls_SQ = "DELETE FROM SIGNBRIGHTNESS WHERE (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(lcls_SQ) > 0 Then RecsChanged = True

         Return True
      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Returns the device's brightness rows as a list ordered by HourID. Recs is replaced with a new
   ''' list first, so no rows gives an empty list and True.
   ''' </summary>
   Public Function SignBrightness_GetAll(ByVal MacNum As String, ByRef Recs As List(Of dbSignBrightness)) As Boolean

      Try

         Dim RetVal As Boolean = True

         Recs = New List(Of dbSignBrightness)

         Dim SQL As String = "SELECT * FROM SIGNBRIGHTNESS " &
                             "WHERE (MacNum='" & FixString(MacNum) & "') " &
                             "ORDER BY HourID"

         Using DataTable As DataTable = FillDataTable("SIGNBRIGHTNESS", SQL)
            For Each DataRow As DataRow In DataTable.Rows

               Dim Rec As dbSignBrightness = New dbSignBrightness

               Rec.MacNum = CStr(DataRow("MacNum"))
               Rec.HourID = CInt(DataRow("HourID"))
               Rec.BrightLevel = CInt(DataRow("BrightLevel"))

               Recs.Add(Rec)

            Next
         End Using

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Runs the same query as the list overload but keys the records by HourID. Dictionary.Add
   ''' throws on a repeated key, so two rows with the same HourID for one MacNum send control to the
   ''' Catch and return False, with Recs holding only the hours read so far.
   ''' </summary>
   Public Function SignBrightness_GetAll(ByVal MacNum As String, ByRef Recs As Dictionary(Of Integer, dbSignBrightness)) As Boolean

      Try

         Dim RetVal As Boolean = True

         Recs = New Dictionary(Of Integer, dbSignBrightness)
         Dim HourID As Integer

         Dim SQL As String = "SELECT * FROM SIGNBRIGHTNESS " &
                            "WHERE (MacNum='" & FixString(MacNum) & "') " &
                            "ORDER BY HourID"

         Using DataTable As DataTable = FillDataTable("SIGNBRIGHTNESS", SQL)
            For Each DataRow As DataRow In DataTable.Rows

               HourID = CInt(DataRow("HourID"))

               Dim Rec As dbSignBrightness = New dbSignBrightness
               Rec.MacNum = CStr(DataRow("MacNum"))
               Rec.HourID = HourID
               Rec.BrightLevel = CInt(DataRow("BrightLevel"))

               Recs.Add(HourID, Rec)

            Next
         End Using

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Returns just the set of HourID values stored for the MacNum, or an empty set when there are
   ''' none, without building brightness records.
   ''' </summary>
   Public Function SignBrightness_GetLoadedHours(ByVal MacNum As String, ByRef HourVals As HashSet(Of Integer)) As Boolean
      Try

         HourVals = New HashSet(Of Integer)
         Dim HourVal As Integer

         Dim SQL As String = "SELECT HourID FROM SIGNBRIGHTNESS " &
                             "WHERE (MacNum='" & FixString(MacNum) & "') " &
                             "ORDER BY HourID"

         Using DataTable As DataTable = FillDataTable("SIGNBRIGHTNESS", SQL)
            If DataTable.Rows.Count > 0 Then
               For Each DataRow As DataRow In DataTable.Rows
                  HourVal = CInt(DataRow("HourID"))
                  HourVals.Add(HourVal)
               Next
            End If
         End Using

         Return True

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Caps every brightness level of the MacNum at MaxBrightness and leaves lower levels alone.
   ''' Example: with MaxBrightness 10, rows at 12 and 8 become 10 and 8, one row is updated and
   ''' RecsChanged is True; if no row exceeds 10, nothing changes and RecsChanged stays False. The
   ''' function name serves as the return variable, so the value assigned before an exit or an
   ''' exception is what the caller receives.
   ''' </summary>
   Public Function SignBrightness_ResetMax(ByVal MacNum As String, ByVal MaxBrightness As Integer,
                                           ByRef RecsChanged As Boolean) As Boolean
      Dim lcls_SQ As String
      Try
         SignBrightness_ResetMax = True
         RecsChanged = False
         ' A cap of zero or less is refused: the function returns False without running the
         ' UPDATE.
         If MaxBrightness <= 0 Then SignBrightness_ResetMax = False : Exit Function

         lcls_SQ = "UPDATE SIGNBRIGHTNESS " &
                   "SET BrightLevel=" & MaxBrightness & " " &
                   "WHERE (MacNum='" & FixString(MacNum) & "') " &
                   "AND (BrightLevel > " & MaxBrightness & ")"

         If PerformCommand(lcls_SQ) > 0 Then RecsChanged = True

      Catch Ex As System.Exception
         SignBrightness_ResetMax = False
         Trace.WriteLine(Ex.ToString)
      End Try
   End Function

   ''' <summary>
   ''' Inserts a new SIGNS row from every field of Rec and returns True only when exactly one row
   ''' was affected; any other count or an exception returns False. It does not look for an existing
   ''' row with the same MacNum, whereas Signs_AddEdit does.
   ''' </summary>
   Public Function Signs_Add(ByVal Rec As dbSign) As Boolean
      Dim RetVal As Boolean = False
      Try

         Dim SQL As String = "INSERT INTO SIGNS " &
                             "([MacNum], [ClockColor], [ClockFormat], [MinBrightness], " &
                             "[MaxBrightness], [LowRaw], [HighRaw], [IgnoreLight], [EcoMode], " &
                             "[EcoMinutes], [TextColor], [TimedBrightness], [Language]) VALUES (" &
                             "?,?,?," &
                             "?,?,?,?,?,?,?,?,?,?)"

         Using DbCommand As DbCommand = GetDbCommand(SQL)

            ' The ? placeholders are positional, so the parameters must be added in the same order
            ' as the column list above.
            DbCommand.Parameters.Clear()
            DbCommand.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
            DbCommand.Parameters.Add(GetDbParameter("@ClockColor", Rec.ClockColor))
            DbCommand.Parameters.Add(GetDbParameter("@ClockFormat", Rec.ClockFormat))
            DbCommand.Parameters.Add(GetDbParameter("@MinBrightness", Rec.MinBrightness))
            DbCommand.Parameters.Add(GetDbParameter("@MaxBrightness", Rec.MaxBrightness))
            DbCommand.Parameters.Add(GetDbParameter("@LowRaw", Rec.LowRaw))
            DbCommand.Parameters.Add(GetDbParameter("@HighRaw", Rec.HighRaw))
            DbCommand.Parameters.Add(GetDbParameter("@IgnoreLight", Rec.IgnoreLight))
            DbCommand.Parameters.Add(GetDbParameter("@EcoMode", Rec.EcoMode))
            DbCommand.Parameters.Add(GetDbParameter("@EcoMinutes", Rec.EcoMinutes))
            DbCommand.Parameters.Add(GetDbParameter("@TextColor", Rec.TextColor))
            DbCommand.Parameters.Add(GetDbParameter("@TimedBrightness", Rec.TimedBrightness))
            DbCommand.Parameters.Add(GetDbParameter("@Language", Rec.Language))

            If PerformCommand(DbCommand) = 1 Then
               RetVal = True
            End If

         End Using

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return RetVal
      End Try
   End Function

   ''' <summary>
   ''' Inserts or updates the SIGNS row for Rec.MacNum by loading it into a DataTable, copying Rec's
   ''' fields onto it and letting a command builder produce the matching INSERT or UPDATE. A blank
   ''' or whitespace MacNum returns False without touching the database. A True result means only
   ''' that no exception occurred, because the outcome of PerformUpdate is not checked.
   ''' </summary>
   Public Function Signs_AddEdit(ByVal Rec As dbSign) As Boolean

      Try

         Dim RetVal As Boolean = True
         Dim AddIt As Boolean

         If String.IsNullOrWhiteSpace(Rec.MacNum) Then
            RetVal = False
         Else
            Dim SQL As String = "SELECT * FROM SIGNS " &
                                "WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

            Using DataTable As New DataTable("SIGNS")

               Using DataAdapter As DbDataAdapter = GetDbDataAdapter(SQL)

                  ' FillSchema runs before Fill so the DataTable has the source's columns and key
                  ' even when no row comes back, which lets NewRow build a row with the full
                  ' column set for the insert.
                  DataAdapter.FillSchema(DataTable, SchemaType.Source)
                  DataAdapter.Fill(DataTable)

                  Dim DataRow As DataRow

                  ' No existing row means an insert, and only then is MacNum written, so an
                  ' existing row keeps its stored MacNum. AddIt starts False, so any found row
                  ' takes the update path.
                  If DataTable.Rows.Count = 0 Then
                     AddIt = True
                     DataRow = DataTable.NewRow
                     DataRow("MacNum") = Rec.MacNum
                  Else
                     DataRow = DataTable.Rows(0)
                  End If

                  DataRow("ClockColor") = Rec.ClockColor
                  DataRow("ClockFormat") = Rec.ClockFormat
                  DataRow("MinBrightness") = Rec.MinBrightness
                  DataRow("MaxBrightness") = Rec.MaxBrightness
                  DataRow("LowRaw") = Rec.LowRaw
                  DataRow("HighRaw") = Rec.HighRaw
                  DataRow("IgnoreLight") = Rec.IgnoreLight
                  DataRow("EcoMode") = Rec.EcoMode
                  DataRow("EcoMinutes") = Rec.EcoMinutes
                  DataRow("TextColor") = Rec.TextColor
                  DataRow("TimedBrightness") = Rec.TimedBrightness
                  DataRow("Language") = Rec.Language

                  Using DBCmdBld As DbCommandBuilder = GetDbCommandBuilder(DataAdapter)
                     ' A new row must be added to the table before the update so the adapter
                     ' treats it as Added and runs the insert command; an existing row edited in
                     ' place is already marked Modified and needs only the update command.
                     If AddIt Then
                        DataTable.Rows.Add(DataRow)
                        DataAdapter.InsertCommand = DBCmdBld.GetInsertCommand
                     Else
                        DataAdapter.UpdateCommand = DBCmdBld.GetUpdateCommand
                     End If
                     PerformUpdate(DataAdapter, DataTable)
                  End Using

               End Using

            End Using
         End If

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Copies the settings named in CopyItems from SignRec onto the destination device's stored
   ''' SIGNS row and writes the row back only when something changed. The color, format and language
   ''' items are applied only when the destination has the feature and the value differs, and a
   ''' value missing from the FeatureSet's allowed list is left unchanged and reported through
   ''' AnySkipped. Brightness is decided in order: timed mode, then light sensor, then fixed levels,
   ''' then raw and eco values, and a mode switch resets dependent values to defaults at the end.
   ''' </summary>
   Public Function Signs_CopySettings(ByVal SignRec As dbSign, ByVal DestItem As DataSupport.CopyDestItem, ByVal FeatSet As FeatureSet,
                                   ByVal CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                   ByRef RecsChanged As Boolean, ByRef AnySkipped As Boolean) As Boolean
      Const MAXDEFAULTBRIGHTNESS As Integer = 12
      Const MINDEFAULTBRIGHTNESS As Integer = 3

      Dim SQL As String
      Dim RetVal As Boolean = True

      Dim SignHasTimedBrightness As Boolean
      Dim SignHasFixedBrightness As Boolean
      Dim SignHasLightSensor As Boolean
      Dim SkipLight As Boolean
      Dim UseLight As Boolean
      Dim UseTimedBrightness As Boolean
      Dim CurBrightInLightLoop As Boolean
      Dim TimedBrightToLightLoop As Boolean
      Dim MinBright As Integer
      Dim MaxBright As Integer

      Try

         AnySkipped = False
         RecsChanged = False

         Dim DestMacNum As String = DestItem.MacNum
         Dim DestDevType As Integer = DestItem.DevType
         Dim DestVersion As Version = DestItem.VersObj

         ' The destination's limits and capabilities are read at the start, inside the Try, so an
         ' exception here, such as from a Nothing DestItem, ends in the Catch and returns False.
         Dim MaxDestBrightness As Integer = DEVINFO(DestDevType).GetSignMaxBrightness(FeatSet)
         SignHasTimedBrightness = DEVINFO(DestDevType).Sign_TimedBrightness.HasFeature(FeatSet, DestVersion)
         SignHasFixedBrightness = DEVINFO(DestDevType).Sign_FixedBrightness.HasFeature(FeatSet, DestVersion)
         SignHasLightSensor = DEVINFO(DestDevType).Sign_LightSensor.HasFeature(FeatSet, DestVersion)

         ' A missing source record or an empty or missing CopyItems set fails the call with False
         ' before any query runs, leaving RecsChanged and AnySkipped False.
         If RetVal Then
            If SignRec Is Nothing Then
               RetVal = False
            ElseIf CopyItems Is Nothing Then
               RetVal = False
            ElseIf CopyItems.Count = 0 Then
               RetVal = False
            End If
         End If

         If RetVal Then
            SQL = "SELECT * FROM SIGNS WHERE (MacNum='" & FixString(DestMacNum) & "')"

            Using DataTable As New DataTable("SIGNS")
               Using DataAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                  DataAdapter.FillSchema(DataTable, SchemaType.Source)
                  DataAdapter.Fill(DataTable)
                  ' When the destination has no SIGNS row, none is created and the call returns
                  ' False.
                  If DataTable.Rows.Count = 0 Then
                     RetVal = False
                  Else
                     Dim DataRow As DataRow = DataTable.Rows(0)

                     ' Each of the four blocks that follow requires the item to be selected, the
                     ' destination feature to be present and the stored value to differ; only then
                     ' is the source value checked against the FeatureSet list.
                     If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignTextColor) AndAlso
                           DEVINFO(DestDevType).HasSignTextColor(FeatSet, DestVersion) AndAlso
                           (DataRow("TextColor") <> SignRec.TextColor) Then
                        If FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor).Contains(SignRec.TextColor) Then
                           DataRow("TextColor") = SignRec.TextColor
                           RecsChanged = True
                        Else
                           AnySkipped = True
                        End If
                     End If

                     If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignClockColor) AndAlso
                              DEVINFO(DestDevType).Sign_ClockColor.HasFeature(FeatSet, DestVersion) AndAlso
                              (DataRow("ClockColor") <> SignRec.ClockColor) Then
                        ' Clock color is checked against the same Sign_ClockColor list as text
                        ' color.
                        If FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor).Contains(SignRec.ClockColor) Then
                           DataRow("ClockColor") = SignRec.ClockColor
                           RecsChanged = True
                        Else
                           AnySkipped = True
                        End If
                     End If

                     If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignClockFormat) AndAlso
                              DEVINFO(DestDevType).Sign_ClockFormat.HasFeature(FeatSet, DestVersion) AndAlso
                              (DataRow("ClockFormat") <> SignRec.ClockFormat) Then
                        If FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockFormat).Contains(SignRec.ClockFormat) Then
                           DataRow("ClockFormat") = SignRec.ClockFormat
                           RecsChanged = True
                        Else
                           AnySkipped = True
                        End If
                     End If

                     'Don't need to keep a record here - user cannot select to copy language between different languages
                     'Neither can they copy language and text color - language has to be the correct language in order for the text color to verify

                     If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignLanguage) AndAlso
                                    DEVINFO(DestDevType).Sign_Language.HasFeature(FeatSet, DestVersion) AndAlso
                                    (DataRow("Language") <> SignRec.Language) Then
                        If FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_Language).Contains(SignRec.Language) Then
                           DataRow("Language") = SignRec.Language
                           RecsChanged = True
                        Else
                           AnySkipped = True
                        End If
                     End If

                     ' UseTimedBrightness starts from the destination's stored mode and stays
                     ' False for devices without timed brightness, so the later blocks treat those
                     ' devices as not timed.
                     If SignHasTimedBrightness Then
                        UseTimedBrightness = CBool(DataRow("TimedBrightness"))
                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignBrightMode) Then
                           If SignRec.TimedBrightness Then
                              ' Turning timed brightness on also clears IgnoreLight and sets
                              ' TimedBrightToLightLoop, which makes the final block replace the
                              ' raw, eco and min/max values with defaults.
                              If Not UseTimedBrightness Then
                                 DataRow("TimedBrightness") = True
                                 DataRow("IgnoreLight") = False
                                 TimedBrightToLightLoop = True
                                 RecsChanged = True
                                 UseTimedBrightness = True
                              End If
                           ElseIf UseTimedBrightness And (SignHasLightSensor Or SignRec.IgnoreLight) Then
                              'If we don't have a light sensor but the source sign uses the IgnoreLight param, then let it turn on the light sensor here
                              DataRow("TimedBrightness") = False
                              ' Without a light sensor the flag is forced to True; with a sensor
                              ' it keeps its stored value and the light-sensor block below decides
                              ' it. If the destination has no sensor and the source's IgnoreLight
                              ' is False, the destination stays timed.
                              If Not SignHasLightSensor Then DataRow("IgnoreLight") = True
                              RecsChanged = True
                              UseTimedBrightness = False
                           End If
                        End If
                     End If

                     'Check for light sensor
                     If Not UseTimedBrightness And SignHasLightSensor Then
                        ' UseLight takes the stored IgnoreLight value. When BrightMode is copied
                        ' and the source differs, the source value wins and CurBrightInLightLoop
                        ' records the new value, so it is True only when the flag was switched on.
                        UseLight = CBool(DataRow("IgnoreLight"))
                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignBrightMode) Then
                           If UseLight <> SignRec.IgnoreLight Then
                              UseLight = SignRec.IgnoreLight
                              DataRow("IgnoreLight") = UseLight
                              CurBrightInLightLoop = UseLight
                              RecsChanged = True
                           End If
                        End If
                        ' SkipLight is set only here, so on a destination without a light sensor,
                        ' or one left in timed mode, it stays False and the raw and eco blocks
                        ' below never run.
                        SkipLight = Not UseLight
                     End If

                     'Check for generic light/brightness settings or instead get fixed brightness settings
                     If Not UseTimedBrightness And (SkipLight Or SignHasFixedBrightness) Then
                        ' This block runs only outside timed mode, and then only when the light
                        ' flag is off or the device has fixed brightness. Both source levels must
                        ' fit the destination maximum or neither is copied. Example: with a
                        ' destination maximum of 10, source levels 3 and 12 are skipped and
                        ' AnySkipped is set, while 3 and 9 are copied where they differ.
                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SignBrightLevels) Then
                           If (SignRec.MinBrightness > MaxDestBrightness) Or (SignRec.MaxBrightness > MaxDestBrightness) Then
                              AnySkipped = True
                           Else
                              If DataRow("MinBrightness") <> SignRec.MinBrightness Then
                                 DataRow("MinBrightness") = SignRec.MinBrightness
                                 RecsChanged = True
                              End If
                              If DataRow("MaxBrightness") <> SignRec.MaxBrightness Then
                                 DataRow("MaxBrightness") = SignRec.MaxBrightness
                                 RecsChanged = True
                              End If
                           End If
                        End If
                     End If

                     'Set optional brightness/light sensor low/high raw
                     If SkipLight AndAlso CopyItems.Contains(DeviceEnums.ItemsToCopy.SignRawVals) Then
                        ' Raw values have no feature check of their own; they are copied whenever
                        ' SkipLight is True and SignRawVals is selected, each only if it differs.
                        If DataRow("LowRaw") <> SignRec.LowRaw Then
                           DataRow("LowRaw") = SignRec.LowRaw
                           RecsChanged = True
                        End If
                        If DataRow("HighRaw") <> SignRec.HighRaw Then
                           DataRow("HighRaw") = SignRec.HighRaw
                           RecsChanged = True
                        End If
                     End If

                     'Set optional eco settings
                     If SkipLight AndAlso CopyItems.Contains(DeviceEnums.ItemsToCopy.SignEcoMode) AndAlso
                            DEVINFO(DestDevType).Sign_EcoMode.HasFeature(FeatSet, DestVersion) Then
                        ' Eco settings also need the destination's Sign_EcoMode feature, and the
                        ' mode and the minutes are compared and copied separately.
                        If DataRow("EcoMode") <> SignRec.EcoMode Then
                           DataRow("EcoMode") = SignRec.EcoMode
                           RecsChanged = True
                        End If
                        If DataRow("EcoMinutes") <> SignRec.EcoMinutes Then
                           DataRow("EcoMinutes") = SignRec.EcoMinutes
                           RecsChanged = True
                        End If
                     End If

                     ' This block runs after all the copies, so on a mode switch it overwrites any
                     ' raw, eco or level values set above. Both flags are set only together with
                     ' RecsChanged, so these reset values are always part of the update below.
                     If TimedBrightToLightLoop Or CurBrightInLightLoop Then
                        'If changing from light sensor/timed-based brightness, reset raw/optional eco settings with normal/default values, and adjust min/max based on device type
                        DataRow("LowRaw") = 4
                        DataRow("HighRaw") = 48
                        DataRow("EcoMode") = False
                        DataRow("EcoMinutes") = 5
                        ' With fixed brightness and the light flag just switched on, MaxBrightness
                        ' keeps its current or just-copied value and only MinBrightness is reset.
                        ' Example: a destination maximum of 2 and a stored MaxBrightness of 1 give
                        ' Min(3, 2) = 2, then Min(2, 1) = 1, so MinBrightness never ends above
                        ' MaxBrightness.
                        If CurBrightInLightLoop And SignHasFixedBrightness Then
                           MaxBright = CInt(DataRow("MaxBrightness"))
                           MinBright = System.Math.Min(MINDEFAULTBRIGHTNESS, MaxDestBrightness) 'Default to 3 no matter what, unless the device does not go that low
                           MinBright = System.Math.Min(MinBright, MaxBright) 'Account for the  case that the device has a low max and/or low min brightness
                           DataRow("MinBrightness") = MinBright
                        Else
                           ' Otherwise both levels go to the defaults clamped to the destination
                           ' maximum. With a maximum of 10, MinBrightness becomes 3 and
                           ' MaxBrightness becomes Min(12, 10) = 10.
                           DataRow("MinBrightness") = System.Math.Min(MINDEFAULTBRIGHTNESS, MaxDestBrightness) 'Default to 3 no matter what, unless the device does not go that low
                           DataRow("MaxBrightness") = System.Math.Min(MAXDEFAULTBRIGHTNESS, MaxDestBrightness) 'Default to 12, unless the device does not go that high
                        End If
                     End If

                     ' The row is written back only when at least one field changed; otherwise no
                     ' command builder or update is created and the call returns True with
                     ' RecsChanged False.
                     If RecsChanged Then
                        Using DBCmdBld As DbCommandBuilder = GetDbCommandBuilder(DataAdapter)
                           DataAdapter.UpdateCommand = DBCmdBld.GetUpdateCommand
                           PerformUpdate(DataAdapter, DataTable)
                        End Using
                     End If
                  End If
               End Using
            End Using
         End If

         Return RetVal

      Catch Ex As Exception
         Trace.WriteLine(Ex.ToString)
         Return False
      End Try
   End Function

End Class
