' Reads and writes per-device rows keyed by MacNum in three tables (SIP intercom dial codes, SIP
' server entries per channel, SNMP settings) and adds rows to a static cache table. Most methods
' build one SQL statement and pass it to the shared helpers PerformCommand, ExecuteIntQuery or
' FillDataTable, then turn the returned count or rows into a Boolean, a number or a list. Every
' method catches its exceptions, writes them to Trace and reports False, zero or an empty result
' instead of rethrowing. The bulk inserts reuse one parameterised command for all records.
' SNMP_AddEdit and SNMP_CopySettings instead load the row into a DataTable, edit it, and save it
' through a data adapter with builder-generated commands. ByRef change flags are cleared first and
' set only when rows are affected or, for the copy, when a field actually differs.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
	Inherits AccessHost

#Region "SIP Intercom Table"

	''' <summary>
	''' Inserts each record with one reused command and returns True only if every insert affected
	''' exactly one row. A Nothing or empty list does no work and returns True. A failed insert does
	''' not stop the loop, so later records are still attempted. An exception does stop the loop and
	''' returns False.
	''' </summary>
	Public Function SIPIntercom_Add(ByVal Recs As List(Of dbSIPIntercom)) As Boolean

		Dim PerfOK As Boolean

		Try

			'Default to successful
			PerfOK = True

			If Recs IsNot Nothing Then
				If Recs.Count > 0 Then

					Dim SQL As String
					Dim cmd As DbCommand
					Dim Rec As dbSIPIntercom

					' The ? placeholders are positional, so the parameters below must be added in
					' the same order as the columns listed here.
					SQL = "INSERT INTO SIPINTERCOM (" & "[MacNum], " & "[DialCode], " & "[Destination]" & ") " & "VALUES (?,?,?)"

					cmd = GetDbCommand(SQL)

					Using cmd
						For Each Rec In Recs

							' Clearing on each pass keeps exactly three parameters on the command
							' for the current record; without it they would pile up from earlier
							' records.
							cmd.Parameters.Clear()
							cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
							cmd.Parameters.Add(GetDbParameter("@DialCode", Rec.DialCode))
							cmd.Parameters.Add(GetDbParameter("@Destination", Rec.Destination))

							If PerformCommand(cmd) <> 1 Then
								PerfOK = False
							End If

						Next
					End Using

				End If
			End If

		Catch ex As Exception
			PerfOK = False
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function

	''' <summary>
	''' Returns True when at least one row matches both MacNum and DialCode. Any exception returns
	''' False, so a database failure reads as "not in use".
	''' </summary>
	Public Function SIPIntercom_CodeInUse(ByVal MacNum As String, ByVal DialCode As String) As Boolean

		Dim RetVal As Boolean
		Dim SQL As String

		Try

			SQL = "SELECT COUNT(*) FROM SIPINTERCOM WHERE (MacNum='" & FixString(MacNum) & "') AND (DialCode='" & FixString(DialCode) & "')"

			If ExecuteIntQuery(SQL) > 0 Then
				RetVal = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Matches on DialCode alone, so rows with that code are removed for every device. Returns True
	''' even when nothing matched; only an exception gives False.
	''' </summary>
	Public Function SIPIntercom_Delete(ByVal DialCode As String) As Boolean

		Dim SQL As String

		Try

			SQL = "DELETE FROM SIPINTERCOM WHERE (DialCode='" & FixString(DialCode) & "')"

			PerformCommand(SQL)

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Same as the overload above, but only the named device's row is removed.
	''' </summary>
	Public Function SIPIntercom_Delete(ByVal MacNum As String, ByVal DialCode As String) As Boolean

		Dim SQL As String

		Try

			SQL = "DELETE FROM SIPINTERCOM WHERE (MacNum='" & FixString(MacNum) & "') AND (DialCode='" & FixString(DialCode) & "')"

			PerformCommand(SQL)

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' The flag is cleared before the query, so an exception leaves it False. For example, a device
	''' with 3 intercom rows gets a count of 3 back, and RecsChanged becomes True.
	''' </summary>
	Public Function SIPIntercom_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

		Dim SQL As String

		Try

			RecsChanged = False

			SQL = "DELETE FROM SIPINTERCOM WHERE (MacNum='" & FixString(MacNum) & "')"

			If PerformCommand(SQL) > 0 Then RecsChanged = True

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Recs is replaced with a new list before querying, so the caller never sees its old contents.
	''' Rows are ordered by DialCode. No rows gives an empty list and True. On any failure, the
	''' Finally block empties the list and False is returned.
	''' </summary>
	Public Function SIPIntercom_GetByBox(ByVal MacNum As String, ByRef Recs As List(Of dbSIPIntercom)) As Boolean

		Dim PerfOK As Boolean
		Dim SQL As String

		Try

			PerfOK = True

			Recs = New List(Of dbSIPIntercom)

			SQL = "SELECT * FROM SIPINTERCOM WHERE MacNum='" & FixString(MacNum) & "' ORDER BY DialCode"

			Using Adapter As DataTable = FillDataTable("SIPINTERCOM", SQL)
				For Each DRow As DataRow In Adapter.Rows
					With DRow
						Dim Rec As New dbSIPIntercom
						' MacNum is taken from the argument rather than the row; the WHERE clause
						' makes them equal.
						Rec.MacNum = MacNum
						' A DBNull in DialCode or Destination makes CType throw, which fails the
						' whole call and empties the list.
						Rec.DialCode = CType(.Item("DialCode"), String)
						Rec.Destination = CType(.Item("Destination"), String)
						Recs.Add(Rec)
					End With
				Next
			End Using

		Catch ex As Exception
			PerfOK = False
			Trace.WriteLine(ex.ToString)
		Finally
			If PerfOK = False Then Recs.Clear()
		End Try
		Return PerfOK
	End Function

	''' <summary>
	''' Returns 0 on an exception, which cannot be told apart from a device with no entries.
	''' </summary>
	Public Function SIPIntercom_GetNumEntries(ByVal MacNum As String) As Integer
		Dim SQL As String
		Dim RetVal As Integer

		Try

			SQL = "SELECT COUNT(*) FROM SIPINTERCOM WHERE (MacNum='" & FixString(MacNum) & "')"
			RetVal = ExecuteIntQuery(SQL)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' The row is found by device and old code, so the dial code itself can be renamed. A blank
	''' MacNum or OldCode returns False without querying. The result is True only when exactly one
	''' row was updated.
	''' </summary>
	Public Function SIPIntercom_Update(ByVal Rec As dbSIPIntercom, ByVal OldCode As String) As Boolean

		Dim PerfOK As Boolean

		Try
			If (Not String.IsNullOrWhiteSpace(Rec.MacNum) And (Not String.IsNullOrWhiteSpace(OldCode))) Then
				Dim SQL As String

				SQL = "UPDATE SIPINTERCOM SET " & "DialCode=?, " & "Destination=? " & "WHERE (MacNum=?) AND (DialCode=?)"

				Using cmd As DbCommand = GetDbCommand(SQL)

					cmd.Parameters.Clear()
					' Parameter order follows the placeholders: the two SET values first, then
					' MacNum and the old code for the WHERE clause.
					cmd.Parameters.Add(GetDbParameter("@DialCode", Rec.DialCode))
					cmd.Parameters.Add(GetDbParameter("@Destination", Rec.Destination))
					cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
					cmd.Parameters.Add(GetDbParameter("@OldCode", OldCode))

					If PerformCommand(cmd) = 1 Then
						PerfOK = True
					End If

				End Using
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function
#End Region	'SIP Intercom Table

#Region "SIP Servers Table"
	''' <summary>
	''' Same pattern as SIPIntercom_Add, with six positional parameters per server record. A Nothing
	''' or empty list returns True.
	''' </summary>
	Public Function SIPServers_Add(ByVal ServerRecs As List(Of dbSIPServer)) As Boolean

		Dim RetVal As Boolean

		Try
			Dim PerfOK As Boolean = True

			If ServerRecs IsNot Nothing Then
				If ServerRecs.Count > 0 Then

					Dim SQL As String

					SQL = "INSERT INTO SIPSERVERS (" & "[MacNum], " & "[Channel], " & "[ServerID], " & "[ServerAddress], " & "[ServerPort], " & "[ServerPortTLS]" & ") " & "VALUES (?,?,?,?,?,?)"

					Using cmd As DbCommand = GetDbCommand(SQL)

						For Each ServerRec As dbSIPServer In ServerRecs
							cmd.Parameters.Clear()
							cmd.Parameters.Add(GetDbParameter("@MacNum", ServerRec.MacNum))
							cmd.Parameters.Add(GetDbParameter("@Channel", ServerRec.Channel))
							cmd.Parameters.Add(GetDbParameter("@ServerID", ServerRec.ServerID))
							cmd.Parameters.Add(GetDbParameter("@ServerAddress", ServerRec.ServerAddress))
							cmd.Parameters.Add(GetDbParameter("@ServerPort", ServerRec.ServerPort))
							cmd.Parameters.Add(GetDbParameter("@ServerPortTLS", ServerRec.ServerPortTLS))

							If PerformCommand(cmd) <> 1 Then
								PerfOK = False
							End If

						Next

					End Using

				End If
			End If

			RetVal = PerfOK

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			RetVal = False
		End Try

		Return RetVal
	End Function


	''' <summary>
	''' Removes every server row for the device across all channels. RecsChanged reports whether any
	''' row went.
	''' </summary>
	Public Function SIPServers_DeleteBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
		Dim SQL As String

		Try

			RecsChanged = False

			SQL = "DELETE FROM SIPSERVERS WHERE (MacNum='" & FixString(MacNum) & "')"

			If PerformCommand(SQL) > 0 Then RecsChanged = True

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Channel is concatenated as an integer, so only that channel's rows for the device are
	''' removed.
	''' </summary>
	Public Function SIPServers_DeleteChnl(ByVal MacNum As String, ByVal Channel As Integer, ByRef RecsChanged As Boolean) As Boolean
		Dim SQL As String

		Try
			RecsChanged = False

			SQL = "DELETE FROM SIPSERVERS WHERE (MacNum='" & FixString(MacNum) & "') " & "AND (Channel=" & Channel & ")"

			If PerformCommand(SQL) > 0 Then RecsChanged = True

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' PerfOK becomes True only after all rows are read, so no rows gives an empty list and True.
	''' On an exception, rows read before the failure stay in the list while False is returned;
	''' GetByBox empties its list instead.
	''' </summary>
	Public Function SIPServers_GetServers(ByVal MacNum As String, ByVal Channel As Integer, ByRef ServerRecs As List(Of dbSIPServer)) As Boolean

		Dim PerfOK As Boolean

		Try
			PerfOK = False

			ServerRecs = New List(Of dbSIPServer)

			Dim SQL As String

			SQL = "SELECT * FROM SIPSERVERS WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ") ORDER BY ServerID"

			Using Adapter As DataTable = FillDataTable("SIPSERVERS", SQL)
				For Each DRow As DataRow In Adapter.Rows
					With DRow

						Dim ServerItem As New dbSIPServer

						ServerItem.MacNum = CType(.Item("MacNum"), String)
						ServerItem.Channel = CType(.Item("Channel"), Integer)
						ServerItem.ServerID = CType(.Item("ServerID"), Integer)
						ServerItem.ServerAddress = CType(.Item("ServerAddress"), String)
						ServerItem.ServerPort = CType(.Item("ServerPort"), Integer)
						ServerItem.ServerPortTLS = CType(.Item("ServerPortTLS"), Integer)

						ServerRecs.Add(ServerItem)

					End With
				Next
				PerfOK = True
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function

	''' <summary>
	''' The "&lt;&gt; default" condition limits the update to rows that differ. The affected count
	''' then reflects real changes, and RecsChanged stays False when every row already has the
	''' default TLS port.
	''' </summary>
	Public Function SIPServers_ResetTLSPorts(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

		Try

			RecsChanged = False

			Dim SQL As String

			SQL = "UPDATE SIPSERVERS SET " & "ServerPortTLS=" & CStr(DefaultConstants.DEF_PROXY_PORT_TLS) & " " & "WHERE (MacNum='" & FixString(MacNum) & "') AND (ServerPortTLS <> " & CStr(DefaultConstants.DEF_PROXY_PORT_TLS) & ")"

			If PerformCommand(SQL) > 0 Then
				RecsChanged = True
			End If

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function
#End Region	'SIP Servers Table

#Region "SNMP Table"
	''' <summary>
	''' Inserts one SNMP row and returns True only if exactly one row was inserted. A Nothing Rec
	''' throws and returns False.
	''' </summary>
	Public Function SNMP_Add(ByVal Rec As dbSNMP) As Boolean

		Dim PerfOK As Boolean

		Try
			PerfOK = False

			Dim SQL As String

			SQL = "INSERT INTO SNMP (" & "[MacNum], " & "[SnmpEnabled], " & "[SnmpPort], " & "[SnmpCommunity], " & "[SysLocation], " & "[SysContact]" & ") " & "VALUES (?,?,?,?,?,?)"

			Using cmd As DbCommand = GetDbCommand(SQL)

				cmd.Parameters.Clear()
				cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
				cmd.Parameters.Add(GetDbParameter("@SnmpEnabled", Rec.SnmpEnabled))
				cmd.Parameters.Add(GetDbParameter("@SnmpPort", Rec.SnmpPort))
				cmd.Parameters.Add(GetDbParameter("@SnmpCommunity", Rec.SnmpCommunity))
				cmd.Parameters.Add(GetDbParameter("@SysLocation", Rec.SysLocation))
				cmd.Parameters.Add(GetDbParameter("@SysContact", Rec.SysContact))

				If PerformCommand(cmd) = 1 Then
					PerfOK = True
				End If

			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function

	''' <summary>
	''' Inserts the device's SNMP row if none exists, otherwise overwrites its five settings. A
	''' blank MacNum returns False without touching the database. The result of PerformUpdate is not
	''' examined, so only an exception turns the return to False.
	''' </summary>
	Public Function SNMP_AddEdit(ByVal Rec As dbSNMP) As Boolean

		Dim RetVal As Boolean

		Try
			Dim PerfOK As Boolean = True

			If String.IsNullOrWhiteSpace(Rec.MacNum) Then PerfOK = False

			If PerfOK Then

				Dim SQL As String
				Dim Rslt As DataRow
				Dim AddItem As Boolean

				SQL = "SELECT * FROM SNMP WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

				Using Adapter As DataTable = New DataTable("SNMP")
					Using DBAdapter As DbDataAdapter = GetDbDataAdapter(SQL)

						' FillSchema loads column types and key information into the table before
						' Fill adds the rows.
						DBAdapter.FillSchema(Adapter, SchemaType.Source)
						DBAdapter.Fill(Adapter)
						If Adapter.Rows.Count = 0 Then
							AddItem = True
							Rslt = Adapter.NewRow
							' Only a new row needs MacNum set; an existing row already carries it.
							Rslt("MacNum") = Rec.MacNum
						Else
							Rslt = Adapter.Rows(0)
						End If
						Rslt("SnmpEnabled") = Rec.SnmpEnabled
						Rslt("SnmpPort") = Rec.SnmpPort
						Rslt("SnmpCommunity") = Rec.SnmpCommunity
						Rslt("SysLocation") = Rec.SysLocation
						Rslt("SysContact") = Rec.SysContact

						Using MyCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DBAdapter)
							If AddItem Then
								' The new row must be added to the table so its state is Added and
								' the insert command runs. An existing row edited in place is
								' Modified and goes through the update command.
								Adapter.Rows.Add(Rslt)
								DBAdapter.InsertCommand = MyCmdBuilder.GetInsertCommand
							Else
								DBAdapter.UpdateCommand = MyCmdBuilder.GetUpdateCommand
							End If
							PerformUpdate(DBAdapter, Adapter)
						End Using
					End Using
				End Using
			End If

			RetVal = PerfOK

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			RetVal = False
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Copies the fields chosen in CopyItems from SrcRec onto the destination device's existing
	''' SNMP row. It fails if SrcRec is Nothing, if CopyItems is Nothing or empty, or if the
	''' destination has no SNMP row; it never creates one.
	''' </summary>
	Public Function SNMP_CopySettings(ByVal SrcRec As dbSNMP, ByVal DestItem As CopyDestItem, ByVal FeatSet As FeatureSet, ByVal CopyItems As HashSet(Of ItemsToCopy), ByRef RecsChanged As Boolean) As Boolean

		Dim PerfOK As Boolean

		Try

			PerfOK = True
			RecsChanged = False

			Dim MacNum As String
			Dim DevType As DeviceTypes
			Dim VersObj As Version

			' A Nothing DestItem throws here, before the other checks, and the method returns
			' False.
			MacNum = DestItem.MacNum
			DevType = DestItem.DevType
			VersObj = DestItem.VersObj

			If PerfOK Then
				If SrcRec Is Nothing Then
					PerfOK = False
				ElseIf CopyItems Is Nothing Then
					PerfOK = False
				ElseIf CopyItems.Count = 0 Then
					PerfOK = False
				End If
			End If

			If PerfOK Then

				Dim SQL As String

				SQL = "SELECT * FROM SNMP WHERE (MacNum='" & FixString(MacNum) & "')"

				Using Adapter As DataTable = New DataTable("SNMP")
					Using DBAdapter As DbDataAdapter = GetDbDataAdapter(SQL)

						DBAdapter.FillSchema(Adapter, SchemaType.Source)

						DBAdapter.Fill(Adapter)
						If Adapter.Rows.Count = 0 Then

							PerfOK = False

						Else

							Dim Rslt As DataRow

							Rslt = Adapter.Rows(0)

							If PerfOK Then
								' Each field is compared before it is written, so RecsChanged
								' marks only real differences. For example, with CopyItems holding
								' only SNMP_Port, destination port 200 and source port 300, the
								' port is set to 300 and RecsChanged becomes True. If the ports
								' are equal, nothing is flagged.
								If CopyItems.Contains(ItemsToCopy.SNMP_Enabled) Then
									If Rslt.Item("SnmpEnabled") <> SrcRec.SnmpEnabled Then
										Rslt.Item("SnmpEnabled") = SrcRec.SnmpEnabled
										RecsChanged = True
									End If
								End If
							End If

							If PerfOK Then
								If CopyItems.Contains(ItemsToCopy.SNMP_Port) Then
									If Rslt.Item("SnmpPort") <> SrcRec.SnmpPort Then
										Rslt.Item("SnmpPort") = SrcRec.SnmpPort
										RecsChanged = True
									End If
								End If
							End If

							If PerfOK Then
								If CopyItems.Contains(ItemsToCopy.SNMP_Community) Then
									If Rslt.Item("SnmpCommunity") <> SrcRec.SnmpCommunity Then
										Rslt.Item("SnmpCommunity") = SrcRec.SnmpCommunity
										RecsChanged = True
									End If
								End If
							End If

							If PerfOK Then
								If CopyItems.Contains(ItemsToCopy.SNMP_Location) Then
									If Rslt.Item("SysLocation") <> SrcRec.SysLocation Then
										Rslt.Item("SysLocation") = SrcRec.SysLocation
										RecsChanged = True
									End If
								End If
							End If

							If PerfOK Then
								If CopyItems.Contains(ItemsToCopy.SNMP_Contact) Then
									If Rslt.Item("SysContact") <> SrcRec.SysContact Then
										Rslt.Item("SysContact") = SrcRec.SysContact
										RecsChanged = True
									End If
								End If
							End If

							If PerfOK Then
								' The update is sent only when at least one field changed, so an
								' identical copy causes no database write.
								If RecsChanged Then
									Using MyCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DBAdapter)
										DBAdapter.UpdateCommand = MyCmdBuilder.GetUpdateCommand
										PerformUpdate(DBAdapter, Adapter)
									End Using
								End If
							End If

						End If
					End Using
				End Using
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			PerfOK = False
		End Try

		Return PerfOK
	End Function

	''' <summary>
	''' Removes the device's SNMP row. RecsChanged is True only when the delete reports affected
	''' rows, and the return is True unless an exception occurs.
	''' </summary>
	Public Function SNMP_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

		Dim SQL As String

		Try

			RecsChanged = False

			SQL = "DELETE FROM SNMP WHERE (MacNum='" & FixString(MacNum) & "')"
			If PerformCommand(SQL) > 0 Then RecsChanged = True

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function
	''' <summary>
	''' True when at least one SNMP row exists for the device. An exception returns False.
	''' </summary>
	Public Function SNMP_Exists(ByVal MacNum As String) As Boolean
		Dim SQL As String
		Dim RetVal As Boolean = False

		Try

			SQL = "SELECT COUNT(*) FROM SNMP WHERE (MacNum='" & FixString(MacNum) & "')"
			If ExecuteIntQuery(SQL) > 0 Then RetVal = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Rec is assigned only when a row exists, so with no row the caller's Rec is left as it was
	''' and False is returned. If a cast fails partway through, Rec is already a new, partly filled
	''' object while False is returned.
	''' </summary>
	Public Function SNMP_GetItem(ByVal MacNum As String, ByRef Rec As dbSNMP) As Boolean

		Dim PerfOK As Boolean
		Dim SQL As String

		Try
			PerfOK = False

			SQL = "SELECT * FROM SNMP WHERE (MacNum='" & FixString(MacNum) & "')"

			Using Adapter As DataTable = FillDataTable("SNMP", SQL)
				If Adapter.Rows.Count > 0 Then
					With Adapter.Rows(0)

						Rec = New dbSNMP

						Rec.MacNum = CType(.Item("MacNum"), String)
						Rec.SnmpEnabled = CType(.Item("SnmpEnabled"), Boolean)
						Rec.SnmpPort = CType(.Item("SnmpPort"), Integer)
						Rec.SnmpCommunity = CType(.Item("SnmpCommunity"), String)
						Rec.SysLocation = CType(.Item("SysLocation"), String)
						Rec.SysContact = CType(.Item("SysContact"), String)

						PerfOK = True

					End With
				End If
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK

	End Function

	''' <summary>
	''' A port of 0 or less returns False without querying. The check covers every device's row,
	''' including any row for the device being edited.
	''' </summary>
	Public Function SNMP_PortInUse(ByVal Port As Integer) As Boolean
		Dim PerfOK As Boolean
		Dim SQL As String

		Try
			PerfOK = False

			If Port > 0 Then
				SQL = "SELECT COUNT(*) FROM SNMP WHERE (SnmpPort=" & Port & ")"
				If ExecuteIntQuery(SQL) > 0 Then PerfOK = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function

	''' <summary>
	''' Sets every loaded device that matches the SNMP device conditions to NewState, and first
	''' flags those whose setting will actually flip as needing an update. If DevConds_Build returns
	''' an empty string, nothing runs and False is returned.
	''' </summary>
	Public Function SNMP_SetEnabled(ByVal NewState As Boolean, ByRef AnyChanged As Boolean) As Boolean

		Dim SQL As String
		Dim PerfOK As Boolean

		Try
			PerfOK = False

			AnyChanged = False

			'Start with all available checks
			Dim Params As DevConditionParams
			Dim DevConds As String

			Params = New DevConditionParams(DevConditionTypes.SNMP)
			DevConds = DevConds_Build(Params)

			If DevConds.Length > 0 Then

				' This must run before the SNMP update. It picks boxes through SNMP rows still in
				' the old state (BoolCond with NewState = False); after the flip, no such rows
				' would remain and no box would be flagged. Boxes already flagged are skipped, so
				' their count does not set AnyChanged.
				SQL = "UPDATE BOXES SET " &
			"UpdateRequired=" & FixBool(True) & " " &
			"WHERE " &
			BoolCond("UpdateRequired", False) & " AND " &
			"(ScanState=" & CStr(ScanStates.StateLoaded) & ") AND " &
			DevConds & " AND " &
			"(MacNum IN (SELECT DISTINCT MacNum " &
			"FROM SNMP " &
			"WHERE " & BoolCond("SnmpEnabled", NewState = False) & "))"

				If PerformCommand(SQL) > 0 Then AnyChanged = True

				' This flips only rows in the opposite state, for boxes that are loaded and match
				' the same conditions. AnyChanged becomes True if either statement affected rows.
				SQL = "UPDATE SNMP SET " &
			"SnmpEnabled=" & FixBool(NewState) & " " &
			"WHERE " &
			BoolCond("SnmpEnabled", NewState = False) & " AND " &
			"(MacNum IN (SELECT MacNum " &
				"FROM BOXES " &
				"WHERE " &
					"(ScanState=" & CStr(ScanStates.StateLoaded) & ") AND " &
					DevConds & "))"

				If PerformCommand(SQL) > 0 Then AnyChanged = True

				PerfOK = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK

	End Function
#End Region	'SNMP Table

#Region "StaticCache Table"

	''' <summary>
	''' Values are written straight into the statement text: strings go through FixString and are
	''' quoted, and Channel and DevType are concatenated as numbers. Returns True only when exactly
	''' one row was inserted.
	''' </summary>
	Public Function StaticCache_Add(ByVal CacheRec As dbStaticCache) As Boolean

		Dim PerfOK As Boolean
		Dim SQL As String

		Try
			PerfOK = False

			SQL = "INSERT INTO STATICCACHE (" &
				"[MacNum], " &
				"[DialCode], " &
				"[IPAddress], " &
				"[Channel], " &
				"[DevType]" &
				") " &
				"VALUES (" &
				"'" & FixString(CacheRec.MacNum) & "', " &
				"'" & FixString(CacheRec.DialCode) & "', " &
				"'" & FixString(CacheRec.IPAddr) & "', " &
				CacheRec.Channel & ", " &
				CacheRec.DevType &
				")"

			If PerformCommand(SQL) = 1 Then
				PerfOK = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return PerfOK
	End Function

#End Region	'StaticCache Table

End Class
