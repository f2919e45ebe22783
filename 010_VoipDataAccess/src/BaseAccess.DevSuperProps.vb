' Partial data-access routines on BaseAccess for per-device supervision settings in the
' DEVSUPERPROPS table, keyed by MacNum, plus lookups in the DEVTYPES table and one dial-code
' length check. Each routine builds SQL, runs it through helpers inherited from AccessHost
' (PerformCommand, ExecuteIntQuery, FillDataTable and similar), and converts result rows into
' dbDevSuperProps or dbDevType items. Every routine catches its own exceptions, writes them to
' Trace and reports failure through its return value rather than throwing. The single-field
' setters return success separately from a ByRef RecsChanged flag, so a call that matched no row
' still succeeds. Parent-type resolution comes in two forms: one reads from the database on each
' call, and the other works on a dictionary filled once by the dictionary overload of
' DevTypes_GetAll.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports System.Data.Common
Partial Public Class BaseAccess
	Inherits AccessHost

#Region "DEVSUPERPROPS CRUD"

	''' <summary>
	''' Inserts one new row and returns True only when PerformCommand reports exactly one affected
	''' row; any exception, such as a duplicate key, yields False.
	''' </summary>
	Public Function DevSuperProps_Add(ByVal Rec As dbDevSuperProps) As Boolean
		Dim OkayVal As Boolean = False
		Try
			OkayVal = False
			Dim CmdStr As String = "INSERT INTO DEVSUPERPROPS ([MacNum], [SuperEnabled], [SuperMode], [FailThreshold], " &
 "[SyslogErrors], [SyslogFailMsg], [SyslogPassMsg], [SyslogSummary], [SummaryFailMsg], [SummaryPassMsg]) " &
 "VALUES (?,?,?,?,?,?,?,?,?,?)"
			' The ? placeholders bind by position, not by the @ names, so the Add calls below must
			' stay in the same order as the column list.
			Using Cmd As DbCommand = Me.GetDbCommand(CmdStr)
				Cmd.Parameters.Clear()
				Cmd.Parameters.Add(Me.GetDbParameter("@MacNum", Rec.MacNum))
				Cmd.Parameters.Add(Me.GetDbParameter("@SuperEnabled", Rec.SuperEnabled))
				Cmd.Parameters.Add(Me.GetDbParameter("@SuperMode", Rec.SuperMode))
				Cmd.Parameters.Add(Me.GetDbParameter("@FailThreshold", Rec.FailThreshold))
				Cmd.Parameters.Add(Me.GetDbParameter("@SyslogErrors", Rec.SyslogErrors))
				Cmd.Parameters.Add(Me.GetDbParameter("@SyslogFailMsg", Rec.SyslogFailMsg))
				Cmd.Parameters.Add(Me.GetDbParameter("@SyslogPassMsg", Rec.SyslogPassMsg))
				Cmd.Parameters.Add(Me.GetDbParameter("@SyslogSummary", Rec.SyslogSummary))
				Cmd.Parameters.Add(Me.GetDbParameter("@SummaryFailMsg", Rec.SummaryFailMsg))
				Cmd.Parameters.Add(Me.GetDbParameter("@SummaryPassMsg", Rec.SummaryPassMsg))
				If Me.PerformCommand(Cmd) = 1 Then OkayVal = True
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' Upserts a record: it loads the row for Rec.MacNum, edits it in place or creates it, and lets
	''' a command builder generate the INSERT or UPDATE.
	''' </summary>
	Public Function DevSuperProps_AddEdit(ByVal Rec As dbDevSuperProps) As Boolean
		Dim AddNew As Boolean = False
		Dim OkayVal As Boolean
		Try
			OkayVal = True
			' A blank or whitespace MacNum returns False before any database access.
			If String.IsNullOrWhiteSpace(Rec.MacNum) Then
				OkayVal = False
			Else
				Dim CmdStr As String = "SELECT * FROM DEVSUPERPROPS WHERE (MacNum='" & FixString(Rec.MacNum) & "')"
				Using RecTable As New DataTable("DEVSUPERPROPS")
					Using RecAdapt As DbDataAdapter = Me.GetDbDataAdapter(CmdStr)
						' FillSchema copies the source key and column information into the table,
						' which the command builder needs to generate the UPDATE for an existing
						' row.
						RecAdapt.FillSchema(RecTable, SchemaType.Source)
						RecAdapt.Fill(RecTable)
						Dim NewRec As DataRow
						If RecTable.Rows.Count = 0 Then
							AddNew = True
							NewRec = RecTable.NewRow
							' MacNum is assigned only for a new row, because an existing row
							' already carries the key it was selected by.
							NewRec("MacNum") = Rec.MacNum
						Else
							NewRec = RecTable.Rows(0)
						End If
						NewRec("SuperEnabled") = Rec.SuperEnabled
						NewRec("SuperMode") = Rec.SuperMode
						NewRec("FailThreshold") = Rec.FailThreshold
						NewRec("SyslogErrors") = Rec.SyslogErrors
						NewRec("SyslogFailMsg") = Rec.SyslogFailMsg
						NewRec("SyslogPassMsg") = Rec.SyslogPassMsg
						NewRec("SyslogSummary") = Rec.SyslogSummary
						NewRec("SummaryFailMsg") = Rec.SummaryFailMsg
						NewRec("SummaryPassMsg") = Rec.SummaryPassMsg
						Using CmdBuild As DbCommandBuilder = Me.GetDbCommandBuilder(RecAdapt)
							If AddNew Then
								' The new row must be added to the table before the update so that
								' it is in the Added state and is sent through InsertCommand.
								RecTable.Rows.Add(NewRec)
								RecAdapt.InsertCommand = CmdBuild.GetInsertCommand
							Else
								RecAdapt.UpdateCommand = CmdBuild.GetUpdateCommand
							End If
							' OkayVal stays True after this call unless an exception is raised;
							' the result of PerformUpdate is not checked.
							Me.PerformUpdate(RecAdapt, RecTable)
						End Using
					End Using
				End Using
			End If
		Catch ex As Exception
			OkayVal = False
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' Returns True whenever the DELETE runs without error, including when no row matched;
	''' RecsChanged is True only if at least one row was removed.
	''' </summary>
	Public Function DevSuperProps_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
		Dim OkayVal As Boolean
		Try
			RecsChanged = False
			Dim CmdStr As String = "DELETE FROM DEVSUPERPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
			If Me.PerformCommand(CmdStr) > 0 Then RecsChanged = True
			OkayVal = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			OkayVal = False
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' True when COUNT(*) for the MacNum is above zero; errors also give False, so False does not
	''' distinguish "absent" from "query failed".
	''' </summary>
	Public Function DevSuperProps_Exists(ByVal MacNum As String) As Boolean
		Dim OkayVal As Boolean = False
		Try
			Dim CmdStr As String = "SELECT COUNT(*) FROM DEVSUPERPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
			If Me.ExecuteIntQuery(CmdStr) > 0 Then OkayVal = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' Reads only the SuperEnabled column; an exception leaves the result False.
	''' </summary>
	Public Function DevSuperProps_GetEnabled(ByVal MacNum As String) As Boolean
		Dim OkayVal As Boolean = False
		Try
			Dim CmdStr As String = "SELECT SuperEnabled FROM DEVSUPERPROPS " _
				   & "WHERE (MacNum='" & FixString(MacNum) & "')"
			OkayVal = Me.ExecuteBoolQuery(CmdStr)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary> Return a single data item, by passing the fields from a table row. </summary>
	Public Function DevSuperProps_GetItem(ByVal MacNum As String, ByRef Rec As dbDevSuperProps) As Boolean
		Dim OkayVal As Boolean = False
		Try
			Dim CmdStr As String = "SELECT * FROM DEVSUPERPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
			Using RecTable As DataTable = Me.FillDataTable("DEVSUPERPROPS", CmdStr)
				If RecTable.Rows.Count > 0 Then
					Dim RecRow As DataRow = RecTable.Rows(0)
					Rec = New dbDevSuperProps
					Rec.MacNum = CStr(RecRow("MacNum"))
					Rec.SuperEnabled = CBool(RecRow("SuperEnabled"))
					Rec.SuperMode = CInt(RecRow("SuperMode"))
					Rec.FailThreshold = CInt(RecRow("FailThreshold"))
					Rec.SyslogErrors = CBool(RecRow("SyslogErrors"))
					Rec.SyslogFailMsg = CStr(RecRow("SyslogFailMsg"))
					Rec.SyslogPassMsg = CStr(RecRow("SyslogPassMsg"))
					Rec.SyslogSummary = CBool(RecRow("SyslogSummary"))
					Rec.SummaryFailMsg = CStr(RecRow("SummaryFailMsg"))
					Rec.SummaryPassMsg = CStr(RecRow("SummaryPassMsg"))
					OkayVal = True
				End If
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' The condition appended through BoolCond is built from the opposite of the requested value,
	''' so the UPDATE is limited to rows whose flag is currently the other way, and RecsChanged then
	''' reports whether the flag actually flipped.
	''' </summary>
	Public Function DevSuperProps_SetEnabled(ByVal MacNum As String, ByVal SuperEnabled As Boolean,
	  ByRef RecsChanged As Boolean) As Boolean
		Dim OkayVal As Boolean
		Try
			RecsChanged = False
			Dim CmdStr As String = "UPDATE DEVSUPERPROPS SET SuperEnabled=" & FixBool(SuperEnabled) _
				   & " WHERE (MacNum='" & FixString(MacNum) & "')" _
				   & " AND " & BoolCond("SuperEnabled", Not SuperEnabled)
			If Me.PerformCommand(CmdStr) > 0 Then RecsChanged = True
			OkayVal = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			OkayVal = False
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' The &lt;&gt; guard skips rows that already hold the value. With UseMaxValue the value can
	''' only rise: requesting 3 updates a stored 2 but leaves a stored 5 unchanged, and RecsChanged
	''' stays False.
	''' </summary>
	Public Function DevSuperProps_SetFailThreshold(ByVal MacNum As String, ByVal FailThreshold As Integer,
	  ByVal UseMaxValue As Boolean, ByRef RecsChanged As Boolean) As Boolean
		Dim OkayVal As Boolean
		Try
			RecsChanged = False
			Dim CmdStr As String = "UPDATE DEVSUPERPROPS SET FailThreshold=" & FailThreshold _
				   & " WHERE (MacNum='" & FixString(MacNum) & "') AND (FailThreshold <> " & FailThreshold & ")"
			If UseMaxValue Then
				CmdStr &= " AND (FailThreshold < " & FailThreshold & ")"
			End If
			If Me.PerformCommand(CmdStr) > 0 Then RecsChanged = True
			OkayVal = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			OkayVal = False
		End Try
		Return OkayVal
	End Function

	Public Function DevSuperProps_SetMode(ByVal MacNum As String, ByVal SuperMode As DevSuperModes,
	  ByRef RecsChanged As Boolean) As Boolean
		Dim OkayVal As Boolean
		Try
			RecsChanged = False
			' The enum is written as its integer value, and the <> guard makes RecsChanged False
			' when the mode is already set.
			Dim CmdStr As String = "UPDATE DEVSUPERPROPS SET SuperMode=" & CInt(SuperMode) _
				   & " WHERE (MacNum='" & FixString(MacNum) & "') AND (SuperMode <> " & CInt(SuperMode) & ")"
			If Me.PerformCommand(CmdStr) > 0 Then RecsChanged = True
			OkayVal = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			OkayVal = False
		End Try
		Return OkayVal
	End Function

#End Region

#Region "DEVTYPES"

	''' <summary>
	''' Returns an empty string when the query raises an exception.
	''' </summary>
	Public Function DevTypes_GetDesc(ByVal DevType As Integer) As String
		Dim OkayVal As String = ""
		Try
			Dim CmdStr As String = "SELECT Description FROM DevTypes WHERE DevType=" & DevType
			OkayVal = Me.ExecuteStrQuery(CmdStr)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary> Fill a single data item from the matching database record. </summary>
	Public Function DevTypes_GetItem(ByVal DevType As Integer, ByRef TypeRec As dbDevType) As Boolean
		Dim OkayVal As Boolean
		Try
			Dim CmdStr As String = "SELECT * FROM DEVTYPES WHERE DevType=" & DevType
			Using RecTable As DataTable = Me.FillDataTable("DEVTYPES", CmdStr)
				Dim RecRow As DataRow
				If RecTable.Rows.Count = 1 Then
					RecRow = RecTable.Rows(0)
					TypeRec = New dbDevType
					TypeRec.DevType = DevType
					TypeRec.Description = CStr(RecRow("Description"))
					TypeRec.ReqVersMajor = CInt(RecRow("ReqVersMajor"))
					TypeRec.ReqVersMinor = CInt(RecRow("ReqVersMinor"))
					TypeRec.CurrVersMajor = CInt(RecRow("CurrVersMajor"))
					TypeRec.CurrVersMinor = CInt(RecRow("CurrVersMinor"))
					TypeRec.CurrVersBuild = CInt(RecRow("CurrVersBuild"))
					TypeRec.ParentStyle = CType(RecRow("ParentStyle"), ParentStyles)
					TypeRec.ParentType = CInt(RecRow("ParentType"))
					OkayVal = True
				End If
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	''' <summary> Get a list of ALL device types, including description and version fields. </summary>
	Public Function DevTypes_GetAll(ByRef DevTypes As List(Of dbDevType)) As Boolean
		Dim OkayVal As Boolean = False
		Try
			DevTypes = New List(Of dbDevType)
			Dim CmdStr As String = "SELECT * FROM DEVTYPES ORDER BY Description"
			Using OrgTable As DataTable = Me.FillDataTable("DEVTYPES", CmdStr)
				Dim OrgRow As DataRow
				Dim NewRec As dbDevType
				For Each OrgRow In OrgTable.Rows
					NewRec = New dbDevType
					NewRec.DevType = CInt(OrgRow("DevType"))
					NewRec.Description = CStr(OrgRow("Description"))
					NewRec.ReqVersMajor = CInt(OrgRow("ReqVersMajor"))
					NewRec.ReqVersMinor = CInt(OrgRow("ReqVersMinor"))
					NewRec.CurrVersMajor = CInt(OrgRow("CurrVersMajor"))
					NewRec.CurrVersMinor = CInt(OrgRow("CurrVersMinor"))
					NewRec.CurrVersBuild = CInt(OrgRow("CurrVersBuild"))
					NewRec.ParentStyle = CType(OrgRow("ParentStyle"), ParentStyles)
					NewRec.ParentType = CInt(OrgRow("ParentType"))
					DevTypes.Add(NewRec)
				Next
				OkayVal = True
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' When the read fails partway, the list is emptied, so callers never see a partial
			' list alongside a False result.
			If Not OkayVal Then DevTypes.Clear()
		End Try
		Return OkayVal
	End Function

	''' <summary>
	''' Keyed by DevType for use with DevTypes_FindParentType. A repeated DevType makes Add throw;
	''' the catch returns False, and the dictionary keeps the entries added before that point
	''' because this overload does not clear it.
	''' </summary>
	Public Function DevTypes_GetAll(ByRef DevTypes As Dictionary(Of Integer, dbDevType)) As Boolean
		Dim OkayVal As Boolean
		Try
			DevTypes = New Dictionary(Of Integer, dbDevType)
			Dim CmdStr As String = "SELECT * FROM DEVTYPES ORDER BY DevType"
			Using OrgTable As DataTable = Me.FillDataTable("DEVTYPES", CmdStr)
				Dim OrgRow As DataRow
				Dim NewRec As dbDevType
				Dim TypeValue As Integer
				For Each OrgRow In OrgTable.Rows
					NewRec = New dbDevType
					TypeValue = CInt(OrgRow("DevType"))
					NewRec.DevType = TypeValue
					NewRec.Description = CStr(OrgRow("Description"))
					NewRec.ReqVersMajor = CInt(OrgRow("ReqVersMajor"))
					NewRec.ReqVersMinor = CInt(OrgRow("ReqVersMinor"))
					NewRec.CurrVersMajor = CInt(OrgRow("CurrVersMajor"))
					NewRec.CurrVersMinor = CInt(OrgRow("CurrVersMinor"))
					NewRec.CurrVersBuild = CInt(OrgRow("CurrVersBuild"))
					NewRec.ParentStyle = CType(OrgRow("ParentStyle"), ParentStyles)
					NewRec.ParentType = CInt(OrgRow("ParentType"))
					DevTypes.Add(TypeValue, NewRec)
				Next
				OkayVal = True
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	Public Function DevTypes_FindParentType(ByVal DevType As Integer, ByVal AllTypes As Dictionary(Of Integer, dbDevType),
	  ByVal ForCache As Boolean) As Integer
		' Passes False for AllowByFeature, so CacheByFeature types are never mapped through this
		' overload.
		Return DevTypes_FindParentType(DevType, AllTypes, ForCache, False)
	End Function

	''' <summary>
	''' Resolves one level only: the returned ParentType is not itself looked up again. An unknown
	''' type, a Nothing dictionary or a Nothing entry returns DevType unchanged.
	''' </summary>
	Public Function DevTypes_FindParentType(ByVal DevType As Integer, ByVal AllTypes As Dictionary(Of Integer, dbDevType),
	  ByVal ForCache As Boolean, ByVal AllowByFeature As Boolean) As Integer
		Dim TypeRec As dbDevType = Nothing
		Dim OkayVal As Integer = DevType
		Try
			If AllTypes IsNot Nothing Then
				If AllTypes.TryGetValue(DevType, TypeRec) Then
					If TypeRec IsNot Nothing Then
						' Example: a type with style CacheOnly returns its ParentType when
						' ForCache is True and its own DevType when ForCache is False.
						' CacheByFeature needs both ForCache and AllowByFeature, and any other
						' style always returns DevType.
						Select Case TypeRec.ParentStyle
							Case ParentStyles.Always
								OkayVal = TypeRec.ParentType
							Case ParentStyles.CacheOnly
								If ForCache Then
									OkayVal = TypeRec.ParentType
								End If
							Case ParentStyles.CacheByFeature
								If ForCache And AllowByFeature Then OkayVal = TypeRec.ParentType
						End Select
					End If
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

	Public Function DevTypes_GetParentType(ByVal DevType As Integer, ByVal ForCache As Boolean) As Integer
		Return DevTypes_GetParentType(DevType, ForCache, False)
	End Function

	''' <summary>
	''' Applies the same style rules as DevTypes_FindParentType but queries DEVTYPES on every call.
	''' A missing row or a failed read returns DevType unchanged.
	''' </summary>
	Public Function DevTypes_GetParentType(ByVal DevType As Integer, ByVal ForCache As Boolean,
	  ByVal AllowByFeature As Boolean) As Integer
		Dim OkayVal As Integer = DevType
		Try
			Dim Style As ParentStyles
			Dim PType As Integer
			Dim CmdStr As String = "SELECT * FROM DEVTYPES WHERE DevType=" & DevType
			Using RecTable As DataTable = Me.FillDataTable("DEVTYPES", CmdStr)
				If RecTable.Rows.Count > 0 Then
					Dim RecRow As DataRow = RecTable.Rows(0)
					Style = CType(RecRow("ParentStyle"), ParentStyles)
					PType = CInt(RecRow("ParentType"))
					Select Case Style
						Case ParentStyles.Always
							OkayVal = PType
						Case ParentStyles.CacheOnly
							If ForCache Then OkayVal = PType
						Case ParentStyles.CacheByFeature
							If ForCache And AllowByFeature Then OkayVal = PType
					End Select
				End If
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return OkayVal
	End Function

#End Region

#Region "DIALCODES"

	''' <summary>
	''' Delegates to the three-argument overload with False as the second argument and maps any
	''' exception thrown there to a False result.
	''' </summary>
	Public Function DialCodes_CheckLengths(ByVal CodeLength As Integer,
	  ByRef InvalidCodes As List(Of dbCodeItem)) As Boolean
		Dim OkayVal As Boolean
		Try
			OkayVal = DialCodes_CheckLengths(CodeLength, False, InvalidCodes)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			OkayVal = False
		End Try
		Return OkayVal
	End Function

#End Region

End Class
