' Copies the secure-channel, secure-map, secure-system, serial-port, sign and SIP audio-group
' tables from an older database (m_HostOld) into a newer one (m_HostNew), with one private
' function per table. Each function reads every old row into a DataTable and builds matching rows
' against the new table's schema. Columns that an older version lacked get fixed defaults, chosen
' by comparing OldDBVersion with a threshold. The rows are then inserted through a
' command-builder-generated INSERT inside one transaction on the new host. Functions that take
' DropMacs skip the rows that DoDropRow flags, and every function reports failure as False rather
' than throwing, after rolling back and tracing the exception.
Imports System.Data.Common
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class DBConvert
   Implements IDisposable, IProgressEvent

#Region "Member Variables"

   ''' <summary>
   ''' Old-database version from which SECURECHANNELMAPS and SECUREGROUPMAPS store separate HighMap
   ''' and LowMap columns; versions below it hold a single SecureMap value that the import splits.
   ''' </summary>
   Private Const VERS_SECURE_MAP_SPLIT As Integer = 88
   ''' <summary>
   ''' Old version from which SERIALPROPS carries TcpDataPort, MaxConnections and ConnectionTimeout;
   ''' older rows receive fixed defaults instead.
   ''' </summary>
   Private Const VERS_SERIAL_EXT_VALS As Integer = 119
   ''' <summary>
   ''' Old version from which SERIALPROPS has a PortNum column; older rows are treated as port 0.
   ''' </summary>
   Private Const VERS_SERIAL_PROPS_PORT As Integer = 128

#End Region

#Region "Old Table Imports"

   ''' <summary>
   ''' Copies SECURECHANNELS row by row. Returns True without opening a transaction when the old
   ''' table is empty, False when the transaction cannot start, and otherwise the result of the
   ''' commit.
   ''' </summary>
   Private Function ImportSecureChannels(ByVal OldDBVersion As Integer) As Boolean
      Dim Success As Boolean
      ' The same variable is passed to Transaction_Begin and, in the catch block, to
      ' Transaction_Rollback.
      Dim Tx As String = ""

      Try
         Success = True

         ' The same SELECT serves both databases: it reads the old rows, and it gives the new
         ' adapter the table and columns that the command builder turns into an INSERT. Rows are
         ' processed in MacNum, Channel order.
         Dim SQL As String = "SELECT * FROM SECURECHANNELS ORDER BY MacNum, Channel"

         Using OldData As DataTable = m_HostOld.FillDataTable("SECURECHANNELS", SQL, True)

            If OldData.Rows.Count > 0 Then
               ' The transaction wraps only the writes to the new database; the old table has
               ' already been read by this point.
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SECURECHANNELS")
                     ' The adapter comes from the new host, so the schema and the generated
                     ' commands refer to the new database.
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        ' FillSchema loads only the new table's columns and constraints, not its
                        ' rows, so NewData starts empty and every row added later is inserted.
                        ' Assigning a column name that is missing from the new schema throws, and
                        ' the function returns False.
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           NewRow = NewData.NewRow

                           ' Columns are copied by name, so the old and new tables may differ in
                           ' column order.
                           NewRow.Item("MacNum") = OldRow.Item("MacNum")
                           NewRow.Item("Channel") = OldRow.Item("Channel")
                           NewRow.Item("SuperDest") = OldRow.Item("SuperDest")
                           ' AcceptInsecure is copied only from old databases at version 210 or
                           ' later. For example, a version 205 database imports every channel with
                           ' AcceptInsecure set to False.
                           If OldDBVersion >= 210 Then
                              NewRow.Item("AcceptInsecure") = OldRow.Item("AcceptInsecure")
                           Else
                              NewRow.Item("AcceptInsecure") = False
                           End If

                           NewData.Rows.Add(NewRow)
                        Next

                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              ' Only an INSERT command is needed because every row in NewData is
                              ' newly added.
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              ' PerformUpdate receives the adapter and the filled table; these
                              ' inserts run before the commit below decides the outcome.
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         ' Any exception, such as a failed cast or a schema mismatch, ends here: the transaction
         ' is rolled back, the exception text goes to Trace, and False tells the caller the table
         ' was not imported.
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Copies SECURECHANNELMAPS, converting the single-column map of older databases into the
   ''' HighMap/LowMap pair that the new schema uses.
   ''' </summary>
   Private Function ImportSecureChannelMaps(ByVal OldDBVersion As Integer) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""

      Try
         Success = True

         Dim SQL As String = "SELECT * FROM SECURECHANNELMAPS"

         Using OldData As DataTable = m_HostOld.FillDataTable("SECURECHANNELMAPS", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SECURECHANNELMAPS")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           NewRow = NewData.NewRow

                           NewRow.Item("MacNum") = OldRow.Item("MacNum")
                           NewRow.Item("Channel") = OldRow.Item("Channel")
                           NewRow.Item("MapNum") = OldRow.Item("MapNum")
                           ' From VERS_SECURE_MAP_SPLIT (88) on, the old table already has both
                           ' columns and they are copied unchanged.
                           If OldDBVersion >= VERS_SECURE_MAP_SPLIT Then
                              NewRow.Item("HighMap") = OldRow.Item("HighMap")
                              NewRow.Item("LowMap") = OldRow.Item("LowMap")
                           Else
                              Dim OldMap As UInt64

                              ' CDec accepts whatever numeric type the provider returned, and
                              ' Decimal.ToUInt64 drops any fraction. ToUInt64 throws
                              ' OverflowException for negative values or values above
                              ' UInt64.MaxValue, and a DBNull makes CDec throw; each of these ends
                              ' in the catch and a False result.
                              OldMap = Decimal.ToUInt64(CDec(OldRow.Item("SecureMap")))
                              ' The 64-bit value is split into the two new columns by
                              ' DataConvert.GetHigh32 and GetLow32.
                              NewRow.Item("HighMap") = DataConvert.GetHigh32(OldMap)
                              NewRow.Item("LowMap") = DataConvert.GetLow32(OldMap)
                           End If

                           NewData.Rows.Add(NewRow)
                        Next

                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Performs the same conversion as ImportSecureChannelMaps, but rows are keyed by GroupID
   ''' instead of MacNum and Channel, and there is no DropMacs filtering.
   ''' </summary>
   Private Function ImportSecureGroupMaps(ByVal OldDBVersion As Integer) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""

      Try
         Success = True

         Dim SQL As String = "SELECT * FROM SECUREGROUPMAPS"

         Using OldData As DataTable = m_HostOld.FillDataTable("SECUREGROUPMAPS", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SECUREGROUPMAPS")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           NewRow = NewData.NewRow

                           NewRow.Item("GroupID") = OldRow.Item("GroupID")
                           NewRow.Item("MapNum") = OldRow.Item("MapNum")
                           If OldDBVersion >= VERS_SECURE_MAP_SPLIT Then
                              NewRow.Item("HighMap") = OldRow.Item("HighMap")
                              NewRow.Item("LowMap") = OldRow.Item("LowMap")
                           Else
                              Dim OldMap As UInt64

                              ' A SecureMap value that cannot be converted aborts and rolls back
                              ' the whole table, not just this row.
                              OldMap = Decimal.ToUInt64(CDec(OldRow.Item("SecureMap")))
                              NewRow.Item("HighMap") = DataConvert.GetHigh32(OldMap)
                              NewRow.Item("LowMap") = DataConvert.GetLow32(OldMap)
                           End If

                           NewData.Rows.Add(NewRow)
                        Next

                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Merges the first SECURESYSTEM row of the old database into the new table. It updates the new
   ''' table's existing first row if one exists and inserts a row otherwise; any further old rows
   ''' are ignored.
   ''' </summary>
   Private Function ImportSecureSystem(ByVal OldDBVersion As Integer) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""
      ' Records whether NewRow is a fresh row that still has to be added to NewData; it stays
      ' False when an existing row is reused.
      Dim NewRowCreated As Boolean

      Try
         Success = True

         Dim SQL As String = "SELECT * FROM SECURESYSTEM"

         Using OldData As DataTable = m_HostOld.FillDataTable("SECURESYSTEM", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SECURESYSTEM")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Dim NewRow As DataRow
                        Dim OldRow As DataRow

                        Adapter.FillSchema(NewData, SchemaType.Source)

                        ' Unlike the other imports, the existing new rows are loaded, so a
                        ' settings row that already exists is overwritten rather than duplicated.
                        Adapter.Fill(NewData)

                        ' Only row 0 is read; the check above guarantees the old table is not
                        ' empty here.
                        OldRow = OldData.Rows(0)

                        If NewData.Rows.Count = 0 Then
                           NewRowCreated = True
                           NewRow = NewData.NewRow
                        Else
                           ' Editing this existing row marks it as modified, which is why an
                           ' UPDATE command is generated below.
                           NewRow = NewData.Rows(0)
                        End If

                        ' Every setting is copied over the new row, so any values already in the
                        ' new database are replaced by the old database's values.
                        NewRow.Item("IDNumber") = OldRow.Item("IDNumber")
                        NewRow.Item("UseSecurity") = OldRow.Item("UseSecurity")
                        NewRow.Item("PinLength") = OldRow.Item("PinLength")
                        NewRow.Item("PasswdLength") = OldRow.Item("PasswdLength")
                        NewRow.Item("HideGlobal") = OldRow.Item("HideGlobal")
                        NewRow.Item("DefUserType") = OldRow.Item("DefUserType")
                        NewRow.Item("DefSourceUser") = OldRow.Item("DefSourceUser")
                        NewRow.Item("DefSourceChannel") = OldRow.Item("DefSourceChannel")
                        NewRow.Item("DefDestChannel") = OldRow.Item("DefDestChannel")
                        NewRow.Item("DefDestGroup") = OldRow.Item("DefDestGroup")
                        NewRow.Item("DefAllowOverride") = OldRow.Item("DefAllowOverride")
                        NewRow.Item("DefRequireID") = OldRow.Item("DefRequireID")
                        NewRow.Item("DefUserOverPort") = OldRow.Item("DefUserOverPort")
                        ' DefAcceptInsecure follows the same version 210 rule as AcceptInsecure in
                        ' ImportSecureChannels.
                        If OldDBVersion >= 210 Then
                           NewRow.Item("DefAcceptInsecure") = OldRow.Item("DefAcceptInsecure")
                        Else
                           NewRow.Item("DefAcceptInsecure") = False
                        End If

                        ' The row is added only on the new-row path. Adding a row that already
                        ' belongs to NewData would throw.
                        If NewRowCreated Then
                           NewData.Rows.Add(NewRow)
                        End If

                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              ' The UPDATE is needed for the existing-row path. DbCommandBuilder
                              ' can generate it only when the SELECT returns a primary key or
                              ' unique column; otherwise it throws and the import returns False.
                              Adapter.UpdateCommand = Builder.GetUpdateCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Copies SERIALPROPS, skipping rows that DoDropRow flags against DropMacs and filling in port
   ''' and connection columns that older versions lacked.
   ''' </summary>
   Private Function ImportSerialProps(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""

      Try
         Success = True

         Dim SQL As String = "SELECT * FROM SERIALPROPS ORDER BY MacNum"

         Using OldData As DataTable = m_HostOld.FillDataTable("SERIALPROPS", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SERIALPROPS")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           ' Rows for which DoDropRow returns True are not copied at all.
                           If DoDropRow(OldRow, DropMacs) = False Then
                              NewRow = NewData.NewRow

                              NewRow.Item("MacNum") = OldRow.Item("MacNum")
                              Dim PortNum As Integer
                              ' PortNum is kept in a local variable because the TcpDataPort
                              ' default below is derived from it.
                              If OldDBVersion >= VERS_SERIAL_PROPS_PORT Then
                                 ' CInt throws on DBNull, which aborts the whole table.
                                 PortNum = CInt(OldRow.Item("PortNum"))
                              Else
                                 PortNum = 0
                              End If
                              NewRow.Item("PortNum") = PortNum
                              NewRow.Item("BaudRate") = OldRow.Item("BaudRate")
                              NewRow.Item("StopBits") = OldRow.Item("StopBits")
                              NewRow.Item("Parity") = OldRow.Item("Parity")
                              NewRow.Item("DataBits") = OldRow.Item("DataBits")
                              NewRow.Item("FlowControl") = OldRow.Item("FlowControl")
                              NewRow.Item("TcpCtrlPort") = OldRow.Item("TcpCtrlPort")
                              If OldDBVersion >= VERS_SERIAL_EXT_VALS Then
                                 NewRow.Item("TcpDataPort") = OldRow.Item("TcpDataPort")
                                 NewRow.Item("MaxConnections") = OldRow.Item("MaxConnections")
                                 NewRow.Item("ConnectionTimeout") = OldRow.Item("ConnectionTimeout")
                              Else
                                 ' This branch runs only for versions below VERS_SERIAL_EXT_VALS
                                 ' (119), which are also below VERS_SERIAL_PROPS_PORT (128).
                                 ' PortNum is therefore 0 here, and the data port comes out as
                                 ' 4002 + 0 = 4002. MaxConnections defaults to 4 and
                                 ' ConnectionTimeout to 0.
                                 NewRow.Item("TcpDataPort") = 4002 + PortNum
                                 NewRow.Item("MaxConnections") = 4
                                 NewRow.Item("ConnectionTimeout") = 0
                              End If

                              NewData.Rows.Add(NewRow)
                           End If
                        Next

                        ' The count can be zero here when DoDropRow rejected every old row;
                        ' nothing is then written, but the transaction is still committed and True
                        ' is returned.
                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Copies SIGNS with DropMacs filtering, giving fixed defaults to columns added in later old
   ''' versions: TextColor from version 203, EcoMinutes and TimedBrightness from 208, and Language
   ''' from 261.
   ''' </summary>
   Private Function ImportSigns(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""

      Try
         Success = True

         Dim SQL As String = "SELECT * FROM SIGNS ORDER BY MacNum"

         Using OldData As DataTable = m_HostOld.FillDataTable("SIGNS", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SIGNS")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           ' Dropped rows are skipped before a new row is created, so they never
                           ' reach NewData.
                           If DoDropRow(OldRow, DropMacs) = False Then
                              NewRow = NewData.NewRow

                              NewRow.Item("MacNum") = OldRow.Item("MacNum")
                              NewRow.Item("ClockColor") = OldRow.Item("ClockColor")
                              NewRow.Item("ClockFormat") = OldRow.Item("ClockFormat")
                              NewRow.Item("MinBrightness") = OldRow.Item("MinBrightness")
                              NewRow.Item("MaxBrightness") = OldRow.Item("MaxBrightness")
                              NewRow.Item("LowRaw") = OldRow.Item("LowRaw")
                              NewRow.Item("HighRaw") = OldRow.Item("HighRaw")
                              NewRow.Item("IgnoreLight") = OldRow.Item("IgnoreLight")
                              NewRow.Item("EcoMode") = OldRow.Item("EcoMode")
                              ' For example, a version 205 row keeps its TextColor but gets
                              ' EcoMinutes 5, TimedBrightness False and Language English.
                              If OldDBVersion >= 203 Then
                                 NewRow.Item("TextColor") = OldRow.Item("TextColor")
                              Else
                                 NewRow.Item("TextColor") = DeviceEnums.SignColors.GrnAmbr
                              End If
                              If OldDBVersion >= 208 Then
                                 NewRow.Item("EcoMinutes") = OldRow.Item("EcoMinutes")
                              Else
                                 NewRow.Item("EcoMinutes") = 5
                              End If
                              ' Uses the same 208 threshold as EcoMinutes, so both columns are
                              ' either copied together or defaulted together.
                              If OldDBVersion >= 208 Then
                                 NewRow.Item("TimedBrightness") = OldRow.Item("TimedBrightness")
                              Else
                                 NewRow.Item("TimedBrightness") = False
                              End If
                              If OldDBVersion >= 261 Then
                                 NewRow.Item("Language") = OldRow.Item("Language")
                              Else
                                 NewRow.Item("Language") = DeviceEnums.SignLanguages.English
                              End If

                              NewData.Rows.Add(NewRow)
                           End If
                        Next

                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

#End Region

#Region "SIP Table Imports"

   ''' <summary>
   ''' Copies SIPAUDIOGROUPS with DropMacs filtering. ExtensionNum is copied from old version 11
   ''' onward and set to 1 for older versions.
   ''' </summary>
   Private Function ImportSIPAudioGroups(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
      Dim Success As Boolean
      Dim Tx As String = ""

      Try
         Success = True

         ' There is no ORDER BY here, so rows are inserted in whatever order the old database
         ' returns them.
         Dim SQL As String = "SELECT * FROM SIPAUDIOGROUPS"

         Using OldData As DataTable = m_HostOld.FillDataTable("SIPAUDIOGROUPS", SQL, True)

            If OldData.Rows.Count > 0 Then
               If m_HostNew.Transaction_Begin(Tx) = False Then
                  Success = False
               Else
                  Using NewData As New DataTable("SIPAUDIOGROUPS")
                     Using Adapter As DbDataAdapter = m_HostNew.GetDbDataAdapter(SQL)
                        Adapter.FillSchema(NewData, SchemaType.Source)

                        For Each OldRow As DataRow In OldData.Rows
                           Dim NewRow As DataRow

                           If DoDropRow(OldRow, DropMacs) = False Then
                              NewRow = NewData.NewRow

                              NewRow.Item("MacNum") = OldRow.Item("MacNum")
                              NewRow.Item("Channel") = OldRow.Item("Channel")
                              NewRow.Item("GroupID") = OldRow.Item("GroupID")
                              ' A version 10 database therefore maps every audio group to
                              ' extension 1.
                              If OldDBVersion >= 11 Then
                                 NewRow.Item("ExtensionNum") = OldRow.Item("ExtensionNum")
                              Else
                                 NewRow.Item("ExtensionNum") = 1
                              End If

                              NewData.Rows.Add(NewRow)
                           End If
                        Next

                        ' The count can be zero when DoDropRow rejected every row; the empty
                        ' transaction is still committed.
                        If NewData.Rows.Count > 0 Then
                           Using Builder As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(Adapter)
                              Adapter.InsertCommand = Builder.GetInsertCommand
                              m_HostNew.PerformUpdate(Adapter, NewData)
                           End Using
                        End If
                     End Using
                  End Using

                  If Success Then
                     Success = m_HostNew.Transaction_Commit()
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using

         Return Success

      Catch ex As Exception
         ' As in the other imports, an exception rolls back the whole table, writes the exception
         ' to Trace and returns False.
         m_HostNew.Transaction_Rollback(Tx)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

#End Region

End Class
