' Data-access methods on the shared BaseAccess class that read and write the security tables:
' per-port flags in SECUREPORTS, the single settings row in SECURESYSTEM, and user credentials in
' SECUREUSERS joined to SECUREIDS. Each method builds SQL text, runs it through the inherited
' helpers (FillDataTable, PerformCommand, ExecuteIntQuery, ExecuteBoolQuery) and catches every
' exception, writing it to Trace and reporting failure through its return value. The inherited
' AllowSecurity flag overrides the stored UseSecurity setting whenever it is False. New PINs and
' passwords come from a cryptographic random source, and PINs are checked against the ones already
' stored.
Imports System.Data.Common
Imports System.Security.Cryptography
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
	Inherits AccessHost

	''' <summary>
	''' Inner joins drop any port whose MacNum has no SECUREBOXES row or whose SecureID has no
	''' SECUREIDS row. The left join keeps ports with no CHANNELS entry. On an exception the result
	''' is False, and PortRecs may hold only the rows read so far.
	''' </summary>
	Public Function SecurePorts_GetAll(ByRef PortRecs As List(Of dbSecurePort)) As Boolean
		Dim Success As Boolean = False

		Try

			PortRecs = New List(Of dbSecurePort)
			Dim Sql As String = "SELECT A.*, B.BoxName, C.SuperSource, D.Description FROM ((SECUREPORTS AS A INNER JOIN SECUREBOXES AS B ON B.MacNum=A.MacNum) INNER JOIN SECUREIDS AS C ON C.SecureID=A.SecureID) LEFT OUTER JOIN CHANNELS AS D ON ((D.MacNum=A.MacNum) AND (D.Channel=A.Channel)) ORDER BY A.MacNum, A.Channel"
			Using dt As DataTable = FillDataTable("SECUREPORTS", Sql)
				For Each dr As DataRow In dt.Rows
					Dim rec As New dbSecurePort
					rec.MacNum = dr("MacNum")
					rec.Channel = dr("Channel")
					rec.SecureID = dr("SecureID")
					rec.AllowOverride = dr("AllowOverride")
					rec.RequireID = dr("RequireID")
					rec.UserOverPort = dr("UserOverPort")
					rec.SuperSource = dr("SuperSource")
					rec.BoxName = dr("BoxName")
					' The left join yields DBNull for ports without a channel row, so it is mapped
					' to an empty string.
					If IsDBNull(dr("Description")) Then
						rec.Description = ""
					Else
						rec.Description = dr("Description")
					End If
					PortRecs.Add(rec)
				Next
				Success = True
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return Success
	End Function

	''' <summary>
	''' The result starts at True and becomes False only when an exception is thrown. An empty table
	''' gives an empty set and True.
	''' </summary>
	Public Function SecurePorts_GetMacs(ByRef BoxMacs As HashSet(Of String)) As Boolean
		Dim funcReturn As Boolean = True

		Try

			BoxMacs = New HashSet(Of String)
			Dim Sql As String = "SELECT DISTINCT MacNum FROM SECUREPORTS ORDER BY MacNum"
			Using dt As DataTable = FillDataTable("SECUREPORTS", Sql)
				For Each row As DataRow In dt.Rows
					Dim Mac As String = row.Item("MacNum")
					BoxMacs.Add(Mac)
				Next
			End Using

		Catch ex As Exception
			funcReturn = False
			Trace.WriteLine(ex.ToString)

		End Try

		Return funcReturn
	End Function

	''' <summary>
	''' The UPDATE carries extra OR conditions built from the inverse of each new flag, so it can
	''' affect zero rows even when the port exists. The COUNT fallback tells the two cases apart. An
	''' existing port returns True with RecsChanged False, and a missing port returns False.
	''' </summary>
	Public Function SecurePorts_Update(PortRec As dbSecurePort, ByRef RecsChanged As Boolean) As Boolean
		Dim Success As Boolean = False

		Try

			RecsChanged = False
			Dim Sql As String = "UPDATE SECUREPORTS" _
			  & " SET AllowOverride=" & FixBool(PortRec.AllowOverride) _
			  & ", RequireID=" & FixBool(PortRec.RequireID) _
			  & ", UserOverPort=" & FixBool(PortRec.UserOverPort) _
			  & " WHERE (MacNum='" & FixString(PortRec.MacNum) & "')" _
			  & " AND (Channel=" & PortRec.Channel & ")" _
			  & " AND (" & BoolCond("AllowOverride", Not PortRec.AllowOverride) _
			  & " OR " & BoolCond("RequireID", Not PortRec.RequireID) _
			  & " OR " & BoolCond("UserOverPort", Not PortRec.UserOverPort) & ")"
			If (PerformCommand(Sql) = 1) Then
				Success = True
				RecsChanged = True
			Else
				Sql = "SELECT COUNT(*) FROM SECUREPORTS" _
				  & " WHERE (MacNum='" & FixString(PortRec.MacNum) & "')" _
				  & " AND (Channel=" & PortRec.Channel & ")"
				If (ExecuteIntQuery(Sql) > 0) Then Success = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return Success
	End Function

	''' <summary>
	''' Returns 0 if the query throws, which cannot be told apart from a stored value of 0.
	''' </summary>
	Public Function SecureSystem_GetDefaultUserType() As Integer
		Dim rVal As Integer = 0

		Try
			Dim Sql As String = "SELECT DefUserType FROM SECURESYSTEM"
			rVal = ExecuteIntQuery(Sql)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return rVal
	End Function

	''' <summary>
	''' Reads only the first SECURESYSTEM row. With no rows it returns False and leaves SysRec
	''' untouched.
	''' </summary>
	Public Function SecureSystem_GetItem(ByRef SysRec As dbSecureSystem) As Boolean
		Dim Success As Boolean = False

		Try

			Dim Sql As String = "SELECT * FROM SECURESYSTEM"
			Using tt As DataTable = FillDataTable("SECURESYSTEM", Sql)
				If (tt.Rows.Count > 0) Then
					Dim row As DataRow = tt.Rows(0)
					SysRec = New dbSecureSystem
					SysRec.IDNumber = row("IDNumber")
					' When AllowSecurity is False, UseSecurity reads as False whatever the table
					' holds.
					If (AllowSecurity) Then
						SysRec.UseSecurity = row("UseSecurity")
					Else
						SysRec.UseSecurity = False
					End If
					SysRec.PinLength = row("PinLength")
					SysRec.PasswdLength = row("PasswdLength")
					SysRec.HideGlobal = row("HideGlobal")
					SysRec.DefUserType = row("DefUserType")
					SysRec.DefSourceUser = row("DefSourceUser")
					SysRec.DefSourceChannel = row("DefSourceChannel")
					SysRec.DefDestChannel = row("DefDestChannel")
					SysRec.DefDestGroup = row("DefDestGroup")
					SysRec.DefAllowOverride = row("DefAllowOverride")
					SysRec.DefRequireID = row("DefRequireID")
					SysRec.DefUserOverPort = row("DefUserOverPort")
					SysRec.DefAcceptInsecure = row("DefAcceptInsecure")
					Success = True
				End If
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try

		Return Success
	End Function

	''' <summary>
	''' When AllowSecurity is False, no query is run: UseSecurity is False and the method still
	''' returns True.
	''' </summary>
	Public Function SecureSystem_GetUseSecurity(ByRef UseSecurity As Boolean) As Boolean
		Dim Success As Boolean

		Try

			UseSecurity = False
			If (AllowSecurity) Then
				Dim Sql As String = "SELECT UseSecurity FROM SECURESYSTEM"
				UseSecurity = ExecuteBoolQuery(Sql)
			End If
			Success = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Success = False

		End Try

		Return Success
	End Function

	''' <summary>
	''' The UPDATE has no WHERE clause, so it sets every SECURESYSTEM row. With PermissionsOnly
	''' True, only the five source, destination and insecure defaults change. The user-type,
	''' port-flag and HideGlobal defaults keep their stored values.
	''' </summary>
	Public Function SecureSystem_SetDefaults(SysRec As dbSecureSystem, PermissionsOnly As Boolean) As Boolean
		Dim Success As Boolean = False

		Try

			Dim Sql As String = "UPDATE SECURESYSTEM" _
			  & " SET DefSourceUser=" & FixBool(SysRec.DefSourceUser) _
			  & ", DefSourceChannel=" & FixBool(SysRec.DefSourceChannel) _
			  & ", DefDestChannel=" & FixBool(SysRec.DefDestChannel) _
			  & ", DefDestGroup=" & FixBool(SysRec.DefDestGroup) _
			  & ", DefAcceptInsecure=" & FixBool(SysRec.DefAcceptInsecure)
			If Not PermissionsOnly Then
				Sql = Sql _
				  & ", DefUserType=" & SysRec.DefUserType _
				  & ", DefAllowOverride=" & FixBool(SysRec.DefAllowOverride) _
				  & ", DefRequireID=" & FixBool(SysRec.DefRequireID) _
				  & ", DefUserOverPort=" & FixBool(SysRec.DefUserOverPort) _
				  & ", HideGlobal=" & FixBool(SysRec.HideGlobal)
			End If
			If (PerformCommand(Sql) > 0) Then Success = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return Success
	End Function

	''' <summary>
	''' The per-user length change runs only if the system row was updated. If that second step
	''' fails, the new system length stays stored but the method returns False.
	''' </summary>
	Public Function SecureSystem_SetPasswdLength(NewLength As Integer) As Boolean
		Try

			Dim success As Boolean = True
			Dim Sql As String = "UPDATE SECURESYSTEM SET PasswdLength=" & NewLength
			If (PerformCommand(Sql) = 0) Then
				success = False
			ElseIf (SecureUsers_SetPasswdLength(NewLength) = False) Then
				success = False
			End If
			Return success

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	''' <summary>
	''' Follows the same two-step order as SecureSystem_SetPasswdLength, applied to PIN length.
	''' </summary>
	Public Function SecureSystem_SetPinNumLength(NewLength As Integer) As Boolean
		Try

			Dim success As Boolean = True
			Dim Sql As String = "UPDATE SECURESYSTEM SET PinLength=" & NewLength
			If (PerformCommand(Sql) = 0) Then
				success = False
			ElseIf (SecureUsers_SetPinNumLength(NewLength) = False) Then
				success = False
			End If
			Return success

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	Public Function SecureSystem_SetUseSecurity(UseSecurity As Boolean) As Boolean
		Dim Success As Boolean = False

		Try

			Dim Sql As String = "UPDATE SECURESYSTEM SET UseSecurity=" & FixBool(UseSecurity)
			If (PerformCommand(Sql) > 0) Then Success = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return Success
	End Function

	''' <summary>
	''' Loads the existing row by SecureID and edits it in place, or adds a new row when none is
	''' found. The adapter then writes back the single change.
	''' </summary>
	Public Function SecureUsers_AddEdit(UserRec As dbSecureUser) As Boolean
		Dim Success As Boolean = False

		Try

			Dim Sql As String = "SELECT * FROM SECUREUSERS WHERE SecureID=" & UserRec.SecureID
			Dim IsNew As Boolean
			Using dt As New DataTable("SECUREUSERS")
				Using da As DbDataAdapter = GetDbDataAdapter(Sql)
					' FillSchema brings in the primary key, which the command builder needs before
					' it can generate an UPDATE command for an existing row.
					da.FillSchema(dt, SchemaType.Source)
					da.Fill(dt)
					Dim dr As DataRow
					If (dt.Rows.Count = 0) Then
						IsNew = True
						dr = dt.NewRow()
						dr("SecureID") = UserRec.SecureID
					Else
						dr = dt.Rows(0)
					End If
					dr("UserDesc") = UserRec.UserDesc
					dr("UserType") = UserRec.UserType
					dr("PinNum") = UserRec.PinNum
					dr("Passwd") = UserRec.Passwd
					dr("HotpToken") = UserRec.HotpToken
					dr("HotpKey") = UserRec.HotpKey
					' IsNew is False by default, so the row is added only when the SELECT found
					' nothing.
					If IsNew Then dt.Rows.Add(dr)
					Using db As DbCommandBuilder = GetDbCommandBuilder(da)
						If IsNew Then
							da.InsertCommand = db.GetInsertCommand
						Else
							da.UpdateCommand = db.GetUpdateCommand
						End If
						PerformUpdate(da, dt)
						Success = True
					End Using
				End Using
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
		Return Success
	End Function

	''' <summary>
	''' Excludes the user's own SecureID, so saving a user under an unchanged description does not
	''' count as a clash. The return value only says whether the query ran, and IsUsed holds the
	''' answer.
	''' </summary>
	Public Function SecureUsers_CheckDescUsed(SecureID As Integer, _
											  UserDesc As String, _
											  ByRef IsUsed As Boolean) As Boolean
		Try

			IsUsed = False
			Dim Sql As String = "SELECT COUNT(*) FROM SECUREUSERS WHERE (UserDesc='" _
			  & FixString(UserDesc) & "') AND (SecureID <> " & SecureID & ")"
			If (ExecuteIntQuery(Sql) > 0) Then IsUsed = True
			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	''' <summary>
	''' Works the same way as SecureUsers_CheckDescUsed, but compares PinNum.
	''' </summary>
	Public Function SecureUsers_CheckPinUsed(SecureID As Integer, _
											 PinNum As String, _
											 ByRef IsUsed As Boolean) As Boolean
		Try

			IsUsed = False
			Dim Sql As String = "SELECT COUNT(*) FROM SECUREUSERS WHERE (PinNum='" _
			  & FixString(PinNum) & "') AND (SecureID <> " & SecureID & ")"
			If (ExecuteIntQuery(Sql) > 0) Then IsUsed = True
			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	''' <summary>
	''' Returns True however many rows were deleted, including none.
	''' </summary>
	Public Function SecureUsers_DeleteAll() As Boolean
		Try

			Dim Sql As String = "DELETE FROM SECUREUSERS"
			PerformCommand(Sql)
			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	''' <summary>
	''' Returns True even when no user had that SecureID.
	''' </summary>
	Public Function SecureUsers_Delete(SecureID As Integer) As Boolean
		Try

			Dim Sql As String = "DELETE FROM SECUREUSERS WHERE SecureID=" & SecureID
			PerformCommand(Sql)
			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		End Try
	End Function

	''' <summary>
	''' The result lies in minValue to maxValue minus one, because the remainder is taken over the
	''' difference. For 1000 and 9999 it ranges from 1000 to 9998. A fresh provider is created for
	''' each call.
	''' </summary>
	Private Shared Function SecureRandomNext(minValue As Integer, maxValue As Integer) As Integer
		If maxValue <= minValue Then Return minValue
		Dim bytes(3) As Byte
		Using rng As New RNGCryptoServiceProvider
			rng.GetBytes(bytes)
		End Using
		Return minValue + CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(maxValue - minValue))
	End Function

	''' <summary>
	''' For StrLength 4, minNum is "1000" and maxNum is "9999", both converted to Integer. A
	''' StrLength of 0 or less makes New String throw, and a length that pushes maxNum past the
	''' Integer range also throws. Either way the method returns an empty string.
	''' </summary>
	Public Function SecureUsers_GetNewPasswd(StrLength As Integer) As String
		Dim retStr As String = ""

		Try

			Dim minNum As Integer = ("1" & New String("0", StrLength - 1))
			Dim maxNum As Integer = New String("9", StrLength)
			Dim rand As Integer = SecureRandomNext(minNum, maxNum)
			retStr = rand

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return retStr
	End Function

	''' <summary>
	''' Loads every stored PIN once, then tries up to 100 random candidates and keeps the first one
	''' not found by DataTable.Select. If all 100 are taken, or the length is invalid as in
	''' SecureUsers_GetNewPasswd, it returns an empty string.
	''' </summary>
	Public Function SecureUsers_GetNewPIN(StrLength As Integer) As String
		Dim retStr As String = ""

		Try

			Dim min As Integer = ("1" & New String("0", StrLength - 1))
			Dim max As Integer = New String("9", StrLength)
			Dim sql As String = "SELECT PinNum FROM SECUREUSERS"
			Using dt As DataTable = FillDataTable("SECUREUSERS", sql, True)
				For i As Integer = 1 To 100
					Dim num As Integer = SecureRandomNext(min, max)
					' With no stored PINs there is nothing to check, so the first candidate is
					' taken.
					If dt.Rows.Count = 0 Then
						retStr = num.ToString
						Exit For
					End If
					sql = "PinNum='" & num.ToString & "'"
					If dt.Select(sql).Length = 0 Then
						retStr = num.ToString
						Exit For
					End If
				Next
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return retStr
	End Function

	''' <summary>
	''' Returns 0 on failure, the same value as for an empty table.
	''' </summary>
	Public Function SecureUsers_GetNumUsers() As Integer
		Dim NumUsers As Integer = 0

		Try

			Dim Sql As String = "SELECT COUNT(*) FROM SECUREUSERS"
			NumUsers = ExecuteIntQuery(Sql)
			Return NumUsers

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return NumUsers

		End Try
	End Function

	''' <summary>
	''' The enum is concatenated as its numeric value to match the UserType column.
	''' </summary>
	Public Function SecureUsers_GetNumUsers(UserType As UserTypes) As Integer
		Dim NumUsers As Integer = 0

		Try

			Dim Sql As String = "SELECT COUNT(*) FROM SECUREUSERS WHERE (UserType=" & UserType & ")"
			NumUsers = ExecuteIntQuery(Sql)
			Return NumUsers

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return NumUsers

		End Try
	End Function

	''' <summary>
	''' The inner join means a user without a SECUREIDS row is reported as not found (False), and
	''' UserRec is left unchanged.
	''' </summary>
	Public Function SecureUsers_GetItem(SecureID As Integer, ByRef UserRec As dbSecureUser) As Boolean
		Dim Success As Boolean = False

		Try

			Dim Sql As String = "SELECT A.*, B.SuperSource" _
			  & " FROM SECUREUSERS AS A INNER JOIN SECUREIDS AS B" _
			  & " ON A.SecureID=B.SecureID" _
			  & " WHERE A.SecureID=" & SecureID
			Using dt As DataTable = FillDataTable("SECUREUSERS", Sql)
				If (dt.Rows.Count > 0) Then
					Dim dr As DataRow = dt.Rows(0)
					UserRec = New dbSecureUser
					UserRec.SecureID = dr("SecureID")
					UserRec.UserDesc = dr("UserDesc")
					UserRec.UserType = dr("UserType")
					UserRec.PinNum = dr("PinNum")
					UserRec.Passwd = dr("Passwd")
					UserRec.HotpToken = dr("HotpToken")
					UserRec.HotpKey = dr("HotpKey")
					UserRec.SuperSource = dr("SuperSource")
					Success = True
				End If
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try

		Return Success
	End Function

	''' <summary>
	''' Defaults to ordering by UserDesc. Any failure in the called overload is already caught there
	''' and comes back as False.
	''' </summary>
	Public Function SecureUsers_GetAll(ByRef UserRecs As List(Of dbSecureUser)) As Boolean
		Dim retVal As Boolean
		Dim success As Boolean
		Try
			success = SecureUsers_GetAll(False, UserRecs)
			retVal = success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			retVal = success
		End Try
		Return retVal
	End Function

	''' <summary>
	''' As in SecureUsers_GetItem, users without a matching SECUREIDS row are left out. OrderByID
	''' picks SecureID order instead of description order.
	''' </summary>
	Public Function SecureUsers_GetAll(OrderByID As Boolean, ByRef UserRecs As List(Of dbSecureUser)) As Boolean
		Dim Success As Boolean = False

		Try

			UserRecs = New List(Of dbSecureUser)
			Dim Sql As String = "SELECT A.*, B.SuperSource" _
			  & " FROM SECUREUSERS AS A INNER JOIN SECUREIDS AS B" _
			  & " ON A.SecureID=B.SecureID "
			If OrderByID Then
				Sql &= "ORDER BY A.SecureID"
			Else
				Sql &= "ORDER BY A.UserDesc"
			End If
			Using dt As DataTable = FillDataTable("SECUREUSERS", Sql)
				For Each dr As DataRow In dt.Rows
					Dim rec As New dbSecureUser
					rec.SecureID = dr("SecureID")
					rec.UserDesc = dr("UserDesc")
					rec.UserType = dr("UserType")
					rec.PinNum = dr("PinNum")
					rec.Passwd = dr("Passwd")
					rec.HotpToken = dr("HotpToken")
					rec.HotpKey = dr("HotpKey")
					rec.SuperSource = dr("SuperSource")
					UserRecs.Add(rec)
				Next
				Success = True
			End Using

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return Success
	End Function

End Class
