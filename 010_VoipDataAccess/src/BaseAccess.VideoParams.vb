' Partial BaseAccess members read and write per-device rows in the video tables (VIDEOPARAMS,
' VIDEOVERSION, VIDEODEFS) and in VIRTCODES and VIRTRELAYS, all keyed by MacNum. Most methods
' build SQL text, passing text values through FixString and joining integers in directly, then run
' it through the host's PerformCommand, ExecuteStrQuery, ExecuteIntQuery or FillDataTable helpers.
' Bulk inserts and the virtual-code upsert instead fill a DataTable through a DbDataAdapter, let a
' DbCommandBuilder derive the insert or update command, and hand both to PerformUpdate. The
' private GetRowValues/SetRowValues pairs copy fields between DataRow columns and record objects
' for those paths. VideoSupport_SaveInfo chains the video delete and add methods to replace one
' device's video data. Every method traps exceptions, writes them to Trace, and returns False, or
' an empty string for the two string lookups.
Imports System.Data
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
	Inherits AccessHost

#Region "Table VideoParams Access Procedures"

	''' <summary>
	''' Copies the six VIDEOPARAMS columns into Rec. A DBNull or unconvertible column makes
	''' CStr/CInt throw, which is caught and reported as False, and Rec may then hold only the
	''' fields copied before the failing one.
	''' </summary>
	Private Function VideoParams_GetRowValues(ByRef dbRow As System.Data.DataRow, ByRef Rec As dbVideoParam) As Boolean

		Try
			' Assigning the function name sets the default result, so a Nothing row or record
			' falls through and returns False.
			VideoParams_GetRowValues = False

			If dbRow IsNot Nothing And Rec IsNot Nothing Then
				Rec.MacNum = CStr(dbRow("MacNum"))
				Rec.ParamType = CInt(dbRow("ParamType"))
				Rec.ItemValue = CInt(dbRow("ItemValue"))
				Rec.ItemDesc = CStr(dbRow("ItemDesc"))
				Rec.RelValue = CInt(dbRow("RelValue"))
				Rec.OrderNum = CInt(dbRow("OrderNum"))

				VideoParams_GetRowValues = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Mirrors VideoParams_GetRowValues in the other direction. It only fills the row; the caller
	''' decides whether to add it to a table. A value the column cannot hold throws and returns
	''' False.
	''' </summary>
	Private Function VideoParams_SetRowValues(ByRef dbRow As System.Data.DataRow, ByRef Rec As dbVideoParam) As Boolean

		Try
			VideoParams_SetRowValues = False

			If dbRow IsNot Nothing And Rec IsNot Nothing Then
				dbRow("MacNum") = Rec.MacNum
				dbRow("ParamType") = Rec.ParamType
				dbRow("ItemValue") = Rec.ItemValue
				dbRow("ItemDesc") = Rec.ItemDesc
				dbRow("RelValue") = Rec.RelValue
				dbRow("OrderNum") = Rec.OrderNum

				VideoParams_SetRowValues = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Inserts a batch of parameter records in one adapter update. A Nothing or empty list does no
	''' database work and returns True.
	''' </summary>
	Public Function VideoParams_Add(ByVal Recs As List(Of dbVideoParam)) As Boolean
		Dim dbRow As DataRow
		Dim SQLtext As String
		Dim retVal As Boolean
		Dim Rec As dbVideoParam

		Try
			retVal = True
			If Not Recs Is Nothing AndAlso Recs.Count > 0 Then
				' The condition 1=2 matches no row, so the table gets the real column layout but
				' no data. Every row added below is therefore in the Added state and only an
				' insert command is needed.
				SQLtext = "SELECT * FROM VIDEOPARAMS WHERE 1=2"
				Using objTable As New DataTable("VIDEOPARAMS")
					Using objAdapter As DbDataAdapter = GetDbDataAdapter(SQLtext)
						' FillSchema supplies the columns and their types so NewRow produces a row
						' with the VIDEOPARAMS columns.
						objAdapter.FillSchema(objTable, SchemaType.Source)
						objAdapter.Fill(objTable)

						For Each Rec In Recs
							dbRow = objTable.NewRow()
							' A record that fails to map is skipped rather than aborting the
							' batch, so the other records are still inserted.
							If VideoParams_SetRowValues(dbRow, Rec) Then
								objTable.Rows.Add(dbRow)
							Else
								retVal = False
							End If
						Next

						' The builder derives the INSERT from the adapter's SELECT, which is why
						' the adapter must keep that SELECT until PerformUpdate runs.
						Using objBuilder As DbCommandBuilder = GetDbCommandBuilder(objAdapter)
							objAdapter.InsertCommand = objBuilder.GetInsertCommand()
							' Perform the update on the database.
							PerformUpdate(objAdapter, objTable)
						End Using
					End Using
				End Using
			End If

			' False here means at least one record was skipped, even though the rest were written.
			VideoParams_Add = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Returns True whether zero or many rows were deleted; only an exception from the command
	''' gives False.
	''' </summary>
	Public Function VideoParams_Delete(ByVal MacNum As String) As Boolean
		Dim SQLtext As String

		Try
			'  Build the SQL string to be used to delete existing version info for the specified MacNum...
			SQLtext = "DELETE FROM VIDEOPARAMS WHERE (MacNum='" & FixString(MacNum) & "')"

			'  Delete any existing video params version info for this MacNum...
			PerformCommand(SQLtext)
			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Fetches the single row matching MacNum, ParamType and ItemValue. If several match, only the
	''' first is used. When none match, Rec is left exactly as the caller passed it and the result
	''' is False.
	''' </summary>
	Public Function VideoParams_GetItem(ByVal MacNum As String,
	 ByVal ParamType As Integer, ByVal ItemValue As Integer, ByRef Rec As dbVideoParam) As Boolean
		Dim SQLtext As String
		Dim dbRow As DataRow
		' Nothing for a Boolean is False, so the result stays False unless a row is found and
		' mapped.
		Dim retVal As Boolean = Nothing

		Try
			SQLtext = "SELECT * FROM VIDEOPARAMS WHERE (MacNum='" & FixString(MacNum) & "') AND " &
			 "(ParamType=" & ParamType & ") AND (ItemValue=" & ItemValue & ")"

			Using objTable As DataTable = FillDataTable("VIDEOPARAMS", SQLtext)
				If objTable.Rows.Count > 0 Then
					dbRow = objTable.Rows(0)

					Rec = New dbVideoParam
					If VideoParams_GetRowValues(dbRow, Rec) Then
						retVal = True
					End If
				End If
			End Using

			Return retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

	''' <summary>
	''' Returns all rows for a MacNum and ParamType in OrderNum order, replacing whatever list the
	''' caller passed in.
	''' </summary>
	Public Function VideoParams_GetItems(ByVal MacNum As String, ByVal ParamType As Integer,
	 ByRef Recs As List(Of dbVideoParam)) As Boolean
		Dim retVal As Boolean
		Dim SQLtext As String
		Dim dbRow As DataRow
		Dim Rec As dbVideoParam

		Try
			retVal = True
			Recs = New List(Of dbVideoParam)

			SQLtext = "SELECT * FROM VIDEOPARAMS WHERE (MacNum='" & FixString(MacNum) & "')" &
			 " AND (ParamType=" & ParamType & ")" &
			 " ORDER BY OrderNum"

			Using objTable As DataTable = FillDataTable("VIDEOPARAMS", SQLtext)
				For Each dbRow In objTable.Rows
					Rec = New dbVideoParam
					If VideoParams_GetRowValues(dbRow, Rec) Then
						Recs.Add(Rec)
					Else
						retVal = False
					End If
				Next
			End Using

			Return retVal
		Catch ex As Exception
			retVal = False
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			' All-or-nothing result: if any row failed to map, or an exception occurred, the
			' caller's list is emptied. For example, 5 rows where row 3 has a DBNull ItemDesc give
			' a False result and 0 items, not 4.
			If Not retVal AndAlso Not Recs Is Nothing Then Recs.Clear()
		End Try

	End Function

	''' <summary>
	''' Same query as the list overload, keyed by ItemValue. Two rows with the same ItemValue make
	''' Dictionary.Add throw; that is caught, returns False, and empties the dictionary through the
	''' Finally block.
	''' </summary>
	Public Function VideoParams_GetItems(ByVal MacNum As String, ByVal ParamType As Integer,
	 ByRef Recs As Dictionary(Of Integer, dbVideoParam)) As Boolean
		Dim retVal As Boolean
		Dim SQLtext As String
		Dim dbRow As DataRow
		Dim Rec As dbVideoParam

		Try
			retVal = True
			Recs = New Dictionary(Of Integer, dbVideoParam)

			SQLtext = "SELECT * FROM VIDEOPARAMS WHERE (MacNum='" & FixString(MacNum) & "')" &
			 " AND (ParamType=" & ParamType & ")" &
			 " ORDER BY OrderNum"

			Using objTable As DataTable = FillDataTable("VIDEOPARAMS", SQLtext)
				For Each dbRow In objTable.Rows
					Rec = New dbVideoParam
					If VideoParams_GetRowValues(dbRow, Rec) Then
						Recs.Add(Rec.ItemValue, Rec)
					Else
						retVal = False
					End If
				Next
			End Using

			Return retVal
		Catch ex As Exception
			retVal = False
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			If Not retVal AndAlso Not Recs Is Nothing Then Recs.Clear()
		End Try

	End Function

	''' <summary>
	''' True only when ExecuteStrQuery returns non-blank text for a matching row. An exception is
	''' traced and leaves the result False.
	''' </summary>
	Public Function VideoParams_IsValid(ByVal MacNum As String, ByVal ParamType As Integer, ByVal ItemValue As Integer) As Boolean
		Dim retVal As Boolean = Nothing
		Dim SQLtext As String

		Try
			SQLtext = "SELECT MacNum FROM VIDEOPARAMS WHERE (MacNum='" & FixString(MacNum) & "') AND" &
			 " (ParamType=" & ParamType & ") AND (ItemValue=" & ItemValue & ")"

			If Not String.IsNullOrWhiteSpace(ExecuteStrQuery(SQLtext)) Then retVal = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return retVal

	End Function

#End Region '  Table VideoParams Access Procedures

#Region "Video Info Tables Support Procedures"

	''' <summary>
	''' Reports whether a MacNum has a row in any of the three video tables, checked in the order
	''' VIDEOVERSION, VIDEOPARAMS, VIDEODEFS. The first hit ends the loop: with no version row but
	''' parameter rows present, table 1 misses, table 2 hits, and VIDEODEFS is never queried.
	''' </summary>
	Public Function VideoSupport_DefsExist(MacNum As String) As Boolean
		Dim TableName As String
		Dim TableNum As Integer
		Dim SQLtext As String
		Dim retVal As Boolean = Nothing

		Try
			TableNum = 1
			Do
				Select Case TableNum
					Case 1
						TableName = "VIDEOVERSION"
					Case 2
						TableName = "VIDEOPARAMS"
					Case 3
						TableName = "VIDEODEFS"
					Case Else
						TableName = ""
				End Select
				If Not retVal And TableName.Length > 0 Then
					SQLtext = "SELECT MacNum FROM " & TableName & " WHERE MacNum='" & FixString(MacNum) & "'"
					If Not String.IsNullOrWhiteSpace(ExecuteStrQuery(SQLtext)) Then
						retVal = True
						Exit Do
					End If
				End If
				TableNum += 1
			Loop While TableNum <= 3
		Catch ex As Exception
			' A failed query ends the whole check, so an error on one table returns False even if
			' a later table has rows.
			Trace.WriteLine(ex.ToString)
		End Try

		Return retVal

	End Function

	''' <summary>
	''' Replaces all video data for one device. A Nothing Rec throws and returns False. Each step
	''' runs only if every earlier step succeeded, and nothing done before a failure is reversed.
	''' The version row is deleted first and written last, so it is only present once the params and
	''' defs inserts have succeeded.
	''' </summary>
	Public Function VideoSupport_SaveInfo(ByVal Rec As dbVideoSupport) As Boolean
		Dim MacNum As String
		Dim Success As Boolean

		Try
			Success = True
			MacNum = Rec.MacNum
			If Success Then
				' A blank MacNum, or one that differs from VersRec.MacNum, stops the method before
				' anything is deleted.
				If String.IsNullOrWhiteSpace(MacNum) Then
					Success = False
				Else
					If Not MacNum = Rec.VersRec.MacNum Then
						Success = False
					End If
				End If
			End If

			'  Delete any existing VideoVersion info for this MacNum...
			If Success AndAlso Not VideoVersion_Delete(MacNum) Then Success = False

			'  Delete any existing VideoDefs info for this MacNum...
			If Success AndAlso Not VideoDefs_Delete(MacNum) Then Success = False

			'  Delete any existing VideoParams info for this MacNum...
			If Success AndAlso Not VideoParams_Delete(MacNum) Then Success = False

			'  Add the new VideoParams info for this MacNum...
			If Success AndAlso Not VideoParams_Add(Rec.ParamRecs) Then Success = False

			'  Add the new VideoDefs info for this MacNum...
			If Success AndAlso Not VideoDefs_Add(Rec.DefRecs) Then Success = False

			'  Add the new VideoVersion info for this MacNum...
			If Success AndAlso Not VideoVersion_Add(Rec.VersRec) Then Success = False

			VideoSupport_SaveInfo = Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

#End Region '  Video Info Tables Support Procedures

#Region "Video Version Table Access Procedures"

	''' <summary>
	''' Inserts one version row and returns True only when exactly one row was affected.
	''' </summary>
	Public Function VideoVersion_Add(ByVal Rec As dbVideoVersion) As Boolean
		Dim SQLtext As String
		Dim retVal As Boolean = Nothing

		Try
			retVal = False

			SQLtext = "INSERT INTO VIDEOVERSION ([MacNum], [VersionNum]) VALUES ('" &
			 FixString(Rec.MacNum) & "', '" & FixString(Rec.VersionNum) & "')"

			If PerformCommand(SQLtext) = 1 Then retVal = True

			Return retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

	''' <summary>
	''' Like VideoParams_Delete, this succeeds even when the device had no version row.
	''' </summary>
	Public Function VideoVersion_Delete(ByVal MacNum As String) As Boolean
		Dim SQLtext As String

		Try
			'  Build the SQL string to be used to delete existing version info for the specified MacNum...
			SQLtext = "DELETE FROM VIDEOVERSION WHERE (MacNum='" & FixString(MacNum) & "')"

			'  Delete any existing video version info for this MacNum...
			PerformCommand(SQLtext)
			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Returns the VersionNum text for a device as ExecuteStrQuery gives it, or an empty string
	''' after an exception.
	''' </summary>
	Public Function VideoVersion_GetVersion(MacNum As String) As String
		Dim SQLtext As String

		Try
			'  Build the SQL string to be used to obtain the current version of video params info for the specified MacNum...
			SQLtext = "SELECT VersionNum FROM VIDEOVERSION WHERE (MacNum='" & FixString(MacNum) & "')"

			'  Get any existing video params version info for this MacNum...
			Return ExecuteStrQuery(SQLtext)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return ""
		End Try

	End Function

#End Region '  Video Version Table Access Procedures

#Region "Table VirtCodes Access Procedures"

	''' <summary>
	''' Inserts or updates the single VIRTCODES row for a MacNum. An empty MacNum returns False with
	''' no database access; Len also returns 0 for Nothing.
	''' </summary>
	Public Function VirtCodes_AddEdit(ByVal Rec As dbVirtCode) As Boolean
		Dim dbRow As DataRow
		Dim SQLtext As String
		Dim retVal As Boolean
		Dim NewRec As Boolean

		Try
			retVal = True
			If Len(Rec.MacNum) = 0 Then
				retVal = False
			Else
				SQLtext = "SELECT * FROM VIRTCODES WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

				Using objTable As New DataTable("VIRTCODES")
					Using objAdapter As DbDataAdapter = GetDbDataAdapter(SQLtext)
						objAdapter.FillSchema(objTable, SchemaType.Source)
						objAdapter.Fill(objTable)

						' If no row exists, a new row is built with the key set; otherwise the
						' first existing row is edited in place, which marks it Modified.
						If objTable.Rows.Count = 0 Then
							NewRec = True
							dbRow = objTable.NewRow()
							dbRow("MacNum") = Rec.MacNum
						Else
							dbRow = objTable.Rows(0)
						End If

						dbRow("DialCode") = Rec.DialCode

						Using objBuilder As DbCommandBuilder = GetDbCommandBuilder(objAdapter)
							' Only a new row is attached to the table, so an existing device's row
							' is updated instead of duplicated. The builder generates only the
							' command that matches that row state.
							If NewRec Then
								objTable.Rows.Add(dbRow)
								objAdapter.InsertCommand = objBuilder.GetInsertCommand()
							Else
								objAdapter.UpdateCommand = objBuilder.GetUpdateCommand()
							End If
							' Perform the update on the database.
							PerformUpdate(objAdapter, objTable)
						End Using
					End Using
				End Using
			End If

			VirtCodes_AddEdit = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' RecsChanged tells the caller whether any row was removed. The return value only reports
	''' whether the command ran without an exception.
	''' </summary>
	Public Function VirtCodes_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
		Dim SQLtext As String

		Try
			RecsChanged = False

			SQLtext = "DELETE FROM VIRTCODES WHERE (MacNum='" & FixString(MacNum) & "')"
			If PerformCommand(SQLtext) > 0 Then RecsChanged = True

			VirtCodes_Delete = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Blank or Nothing codes return False without querying. Any row for any MacNum with this code
	''' counts as used.
	''' </summary>
	Public Function VirtCodes_DialCodeUsed(ByVal DialCode As String) As Boolean
		Dim retVal As Boolean = Nothing
		Dim SQLtext As String
		Dim Cnt As Integer

		Try
			retVal = False

			If Not String.IsNullOrWhiteSpace(DialCode) Then
				SQLtext = "SELECT COUNT(*) FROM VIRTCODES WHERE (DialCode='" & FixString(DialCode) & "')"
				Cnt = ExecuteIntQuery(SQLtext)
				If Cnt > 0 Then retVal = True
			End If

			VirtCodes_DialCodeUsed = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

	''' <summary>
	''' Collects existing virtual codes that clash with CodeItem and returns True whenever the query
	''' ran, so True with an empty list means no conflicts.
	''' </summary>
	Private Function VirtCodes_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem),
	  ByVal CodeItem As dbCodeItem) As Boolean
		Dim retVal As Boolean = Nothing
		Dim SQLstr As String
		Dim DialCode As String
		Dim objRow As DataRow
		Dim objCode As dbCodeItem

		Try
			retVal = False
			Conflicts = New List(Of dbCodeItem)
			Conflicts.Clear()

			' The inner join with BOXES supplies DevType, so VIRTCODES rows with no matching BOXES
			' row never appear as conflicts.
			SQLstr = "SELECT A.MacNum, A.DialCode, B.DevType" &
			 " FROM VIRTCODES AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE "

			' Translation codes clash with any virtual code that starts with them (LIKE prefix, so "12"
			' matches "123") or meets the extra DialCodes condition; virtual codes clash only with
			' the same code on another MacNum, so a device's own code is never reported; any other
			' type clashes with an exact match, including the same device.
			Select Case CodeItem.CodeType
				Case CodeTypes.TranslateCode
					SQLstr &= "((A.DialCode LIKE '" & FixString(CodeItem.DialCode) & "%') OR " &
					 DialCodes_GetCodeCondition("A.DialCode", CodeItem.DialCode) & ")"
				Case CodeTypes.VirtRelayCode
					SQLstr &= "(A.DialCode='" & FixString(CodeItem.DialCode) & "') AND (A.MacNum <> '" &
					 FixString(CodeItem.MacNum) & "')"
				Case Else
					SQLstr &= "(A.DialCode='" & FixString(CodeItem.DialCode) & "')"
			End Select

			Using objTable As DataTable = FillDataTable("VIRTCODES", SQLstr)
				For Each objRow In objTable.Rows
					DialCode = CStr(objRow("DialCode"))
					objCode = New dbCodeItem
					objCode.DialCode = DialCode
					' Every conflict is typed VirtRelayCode whatever CodeItem's type is, because
					' all rows come from VIRTCODES. CurrentCode is set to the stored code itself.
					objCode.CodeType = CodeTypes.VirtRelayCode
					objCode.CurrentCode = DialCode
					objCode.MacNum = CStr(objRow("MacNum"))
					objCode.DevType = CInt(objRow("DevType"))
					Conflicts.Add(objCode)
				Next

				retVal = True
			End Using

			Return retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

	''' <summary>
	''' Reads the first VIRTCODES row for a MacNum. When there is none, Rec is left as passed and
	''' the result is False.
	''' </summary>
	Public Function VirtCodes_GetItem(ByVal MacNum As String, ByRef Rec As dbVirtCode) As Boolean
		Dim SQLtext As String
		Dim dbRow As DataRow
		Dim retVal As Boolean = Nothing

		Try
			retVal = False

			SQLtext = "SELECT * FROM VIRTCODES WHERE (MacNum='" & FixString(MacNum) & "')"
			Using objTable As DataTable = FillDataTable("VIRTCODES", SQLtext)
				If objTable.Rows.Count > 0 Then
					dbRow = objTable.Rows(0)

					Rec = New dbVirtCode
					Rec.MacNum = CStr(dbRow("MacNum"))
					Rec.DialCode = CStr(dbRow("DialCode"))

					retVal = True
				End If
			End Using

			VirtCodes_GetItem = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

	''' <summary>
	''' Returns a MacNum only when exactly one row holds the code. If two devices both hold the same
	''' code, the result is an empty string, the same as for no match or an error.
	''' </summary>
	Public Function VirtCodes_GetMacForCode(ByVal DialCode As String) As String
		Dim SQLtext As String
		Dim retVal As String = ""

		Try
			If Not String.IsNullOrWhiteSpace(DialCode) Then
				SQLtext = "SELECT MacNum FROM VIRTCODES WHERE (DialCode='" & FixString(DialCode) & "')"
				Using objTable As DataTable = FillDataTable("VIRTCODES", SQLtext)
					If objTable.Rows.Count = 1 Then
						retVal = CStr(objTable.Rows(0)("MacNum"))
					End If
				End Using
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return retVal

	End Function

	''' <summary>
	''' Updates only an existing row: with no row for the MacNum, zero rows change and the result is
	''' False. Unlike VirtCodes_AddEdit, it never inserts a row.
	''' </summary>
	Public Function VirtCodes_SetDialCode(ByVal MacNum As String, ByVal DialCode As String) As Boolean
		Dim retVal As Boolean = Nothing
		Dim SQLtext As String

		Try
			retVal = False

			SQLtext = "UPDATE VIRTCODES SET DialCode='" & FixString(DialCode) & "' WHERE MacNum='" & FixString(MacNum) & "'"
			If PerformCommand(SQLtext) > 0 Then retVal = True

			VirtCodes_SetDialCode = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return retVal
		End Try

	End Function

#End Region '  Table VirtCodes Access Procedures

#Region "Table VirtRelays Access Procedures"

	''' <summary>
	''' Maps one VIRTRELAYS row into Rec. CBool on NeedsPasswd throws for DBNull, which is caught
	''' and returns False.
	''' </summary>
	Private Function VirtRelays_GetRowValues(ByRef dbRow As System.Data.DataRow, ByRef Rec As dbVirtRelay) As Boolean

		Try
			VirtRelays_GetRowValues = False

			If dbRow IsNot Nothing And Rec IsNot Nothing Then
				Rec.MacNum = CStr(dbRow("MacNum"))
				Rec.RelayNum = CInt(dbRow("RelayNum"))
				Rec.Description = CStr(dbRow("Description"))
				Rec.NeedsPasswd = CBool(dbRow("NeedsPasswd"))

				VirtRelays_GetRowValues = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Mirror of VirtRelays_GetRowValues. It only fills the row; VirtRelays_Add decides whether to
	''' add it.
	''' </summary>
	Private Function VirtRelays_SetRowValues(ByRef dbRow As System.Data.DataRow, ByRef Rec As dbVirtRelay) As Boolean

		Try
			VirtRelays_SetRowValues = False

			If dbRow IsNot Nothing And Rec IsNot Nothing Then
				dbRow("MacNum") = Rec.MacNum
				dbRow("RelayNum") = Rec.RelayNum
				dbRow("Description") = Rec.Description
				dbRow("NeedsPasswd") = Rec.NeedsPasswd

				VirtRelays_SetRowValues = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Same batch-insert pattern as VideoParams_Add: an empty or Nothing list returns True, and a
	''' record that fails to map is skipped and makes the result False while the others are still
	''' inserted.
	''' </summary>
	Public Function VirtRelays_Add(ByVal Recs As List(Of dbVirtRelay)) As Boolean
		Dim dbRow As DataRow
		Dim SQLtext As String
		Dim retVal As Boolean
		Dim Rec As dbVirtRelay

		Try
			retVal = True
			If Not Recs Is Nothing AndAlso Recs.Count > 0 Then
				' The false condition loads the VIRTRELAYS column layout with no rows, so every
				' added row is inserted.
				SQLtext = "SELECT * FROM VIRTRELAYS WHERE 1=2"
				Using objTable As New DataTable("VIRTRELAYS")
					Using objAdapter As DbDataAdapter = GetDbDataAdapter(SQLtext)
						objAdapter.FillSchema(objTable, SchemaType.Source)
						objAdapter.Fill(objTable)

						For Each Rec In Recs
							dbRow = objTable.NewRow()
							If VirtRelays_SetRowValues(dbRow, Rec) Then
								objTable.Rows.Add(dbRow)
							Else
								retVal = False
							End If
						Next

						Using objBuilder As DbCommandBuilder = GetDbCommandBuilder(objAdapter)
							objAdapter.InsertCommand = objBuilder.GetInsertCommand()
							' Perform the update on the database.
							PerformUpdate(objAdapter, objTable)
						End Using
					End Using
				End Using
			End If

			VirtRelays_Add = retVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

#End Region '  Table VirtRelays Access Procedures

End Class
