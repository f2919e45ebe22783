' Manages the security tables of the VoIP configuration database: resizing stored passwords and
' PINs, reading and writing 64-bit maps split across two columns, wiping or restoring security
' settings, and toggling every source and destination between allowed and prevented. Most public
' methods issue SQL through one shared DbCommand, change rows first and then mark affected boxes
' by writing a freshly built secure stamp. Security_Synchronize is the common follow-up step:
' unless CleanupOnly is set, it loads one feature cache that both box and channel synchronization
' read, then prunes unused IDs and rebuilds the mappings. Failures are collected in Success rather
' than stopping later steps, and any exception is traced and turns into False.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
Inherits VoipDataAccess.AccessHost

#Region "Private Methods"

	''' <summary>
	''' Pads or replaces stored passwords so each is NewLength characters. Only rows with UserType
	''' PinPasswd are touched; rows already at NewLength are left as they are.
	''' </summary>
	Private Function SecureUsers_SetPasswdLength(ByVal NewLength As Integer) As Boolean
		' Nothing is written unless every changed row passes the length check; the adapter update
		' runs once, after the loop.
		Try
			Dim Success As Boolean = True
			Dim SQLQuery As String
			Dim LowRange As Integer
			Dim HighRange As Integer
			Dim Changed As Boolean = False

			' Only PinPasswd users are loaded, so other user types keep their passwords whatever
			' NewLength is.
			SQLQuery = "SELECT SecureID, Passwd FROM SECUREUSERS WHERE UserType=" & CInt(DeviceEnums.UserTypes.PinPasswd)
			Using MyTable As New DataTable("SECUREUSERS")
				Using MyAdapter As DbDataAdapter = GetDbDataAdapter(SQLQuery)
					' FillSchema brings in the key information the DbCommandBuilder needs to
					' generate the UpdateCommand used below.
					MyAdapter.FillSchema(MyTable, SchemaType.Source)
					MyAdapter.Fill(MyTable)
					If (MyTable.Rows.Count > 0) Then

						' The digit strings are converted implicitly to Integer; for NewLength=4
						' this gives LowRange=1000 and HighRange=9999.
						LowRange = "1"c & New String("0"c, NewLength - 1)
						HighRange = New String("9"c, NewLength)

						Dim RandGen As New System.Security.Cryptography.RNGCryptoServiceProvider()
						Dim RandBytes(3) As Byte

						Dim MyRow As DataRow
						Dim StrItem As String
						Dim ExistingLen As Integer
						Dim NewPasswd As String
						' A shorter password is padded on the right with zeros, and a longer one
						' is replaced with a random number of the new length. A password already
						' at NewLength is left unchanged.
						For Each MyRow In MyTable.Rows
							NewPasswd = ""
							ExistingLen = 0
							StrItem = CType(MyRow("Passwd"), String)
							ExistingLen = Len(StrItem)
							If (ExistingLen <> NewLength) Then
								If (ExistingLen < NewLength) Then
									' Example with NewLength=4: "12" becomes "1200".
									NewPasswd = StrItem & New String("0"c, NewLength - ExistingLen)
								Else
									RandGen.GetBytes(RandBytes)
									' Four random bytes become a UInt32, reduced modulo
									' (HighRange-LowRange) and added to LowRange. For NewLength=4
									' the result lies in 1000..9998, so it always has 4 digits.
									NewPasswd = CStr(LowRange + (BitConverter.ToUInt32(RandBytes, 0) Mod CUInt(HighRange - LowRange)))
								End If
								' This guards against a result of the wrong length; one failure
								' stops the loop and cancels the whole write.
								If (Len(NewPasswd) <> NewLength) Then
									Success = False
								Else
									MyRow("Passwd") = NewPasswd
									Changed = True
								End If
							End If
							' Rows already changed in memory stay unsaved, because the update
							' below only runs when Success holds.
							If (Not Success) Then Exit For
						Next
						' Success And Changed avoids generating an update command when every row
						' was already the right length.
						If (Success And Changed) Then
							Using MyBuilder As DbCommandBuilder = GetDbCommandBuilder(MyAdapter)
								MyAdapter.UpdateCommand = MyBuilder.GetUpdateCommand()
								PerformUpdate(MyAdapter, MyTable)
							End Using
						End If
					End If
				End Using
			End Using

			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Resizes every user's PinNum to NewLength, padding short PINs with zeros and replacing long
	''' ones with random PINs, while keeping PINs unique within the table. The table is saved only
	''' if every row was resized without failure.
	''' </summary>
	Private Function SecureUsers_SetPinNumLength(ByVal NewLength As Integer) As Boolean
		Try
			Dim Success As Boolean = True
			Dim SQLQuery As String
			Dim LowRange As Integer
			Dim HighRange As Integer
			Dim Changed As Boolean = False

			' Unlike the password version, every user type is loaded, because PINs must be unique
			' across all users.
			SQLQuery = "SELECT SecureID, PinNum FROM SECUREUSERS"
			Using MyTable As New DataTable("SECUREUSERS")
				Using MyAdapter As DbDataAdapter = GetDbDataAdapter(SQLQuery)
					MyAdapter.FillSchema(MyTable, SchemaType.Source)
					MyAdapter.Fill(MyTable)
					If (MyTable.Rows.Count > 0) Then

						LowRange = "1"c & New String("0"c, NewLength - 1)
						HighRange = New String("9"c, NewLength)

						Dim RandGen As New System.Security.Cryptography.RNGCryptoServiceProvider()
						Dim RandBytes(3) As Byte

						Dim MyRow As DataRow
						Dim StrItem As String
						Dim ExistingLen As Integer
						Dim NewPin As String
						For Each MyRow In MyTable.Rows
							NewPin = ""
							ExistingLen = 0
							StrItem = CType(MyRow("PinNum"), String)
							ExistingLen = Len(StrItem)
							' Each candidate PIN is checked against the in-memory table, which
							' already holds PINs assigned earlier in this loop, so new PINs also
							' stay unique among themselves.
							If (ExistingLen <> NewLength) Then
								Dim Loops As Integer = 1
								Do
									NewPin = ""
									If (ExistingLen < NewLength) Then
										NewPin = StrItem & New String("0"c, NewLength - ExistingLen)
									Else
										RandGen.GetBytes(RandBytes)
										NewPin = CStr(LowRange + (BitConverter.ToUInt32(RandBytes, 0) Mod CUInt(HighRange - LowRange)))
									End If
									' The variable is reused to hold a DataTable.Select filter
									' rather than SQL; the PIN is digits only, either from the
									' stored value plus zeros or from the random generator.
									SQLQuery = "PinNum='" & NewPin & "'"
									If (MyTable.Select(SQLQuery).Length = 0) Then Exit Do
									NewPin = ""
									' A padded PIN is fixed by the existing value, so retrying
									' cannot give another candidate; a collision fails the whole
									' resize.
									If (ExistingLen < NewLength) Then
										Success = False
										Exit Do
									End If
									Loops += 1
								Loop While (Loops <= 200)
								If (Len(NewPin) <> NewLength) Then
									Success = False
								Else
									MyRow("PinNum") = NewPin
									Changed = True
								End If
							End If
							If (Not Success) Then Exit For
						Next
						If (Success And Changed) Then
							Using MyBuilder As DbCommandBuilder = GetDbCommandBuilder(MyAdapter)
								MyAdapter.UpdateCommand = MyBuilder.GetUpdateCommand()
								PerformUpdate(MyAdapter, MyTable)
							End Using
						End If
					End If
				End Using
			End Using

			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Rebuilds a 64-bit map from the HighMap and LowMap columns through DataConvert.GetUInt64. A
	''' Nothing row returns Nothing, which becomes 0 for ULong.
	''' </summary>
	Private Function Security_ReadMap(ByRef dbRow As DataRow) As ULong
		If (dbRow Is Nothing) Then Return Nothing
		Dim HighMap As UInt32
		Dim LowMap As UInt32
		' The columns are read as Decimal and then narrowed to UInt32; a stored value outside
		' UInt32 range raises an overflow.
		HighMap = CType(CType(dbRow("HighMap"), Decimal), UInt32)
		LowMap = CType(CType(dbRow("LowMap"), Decimal), UInt32)
		Return DataConvert.GetUInt64(HighMap, LowMap)
	End Function

	''' <summary>
	''' Counterpart of Security_ReadMap: splits SecureMap with DataConvert into the HighMap and
	''' LowMap columns of the row. Nothing is saved here; the caller must update the table.
	''' </summary>
	Private Sub Security_WriteMap(ByRef dbRow As DataRow, ByVal SecureMap As ULong)
		Dim HighMap As UInt32 = DataConvert.GetHigh32(SecureMap)
		Dim LowMap As UInt32 = DataConvert.GetLow32(SecureMap)
		dbRow("HighMap") = HighMap
		dbRow("LowMap") = LowMap
	End Sub

#End Region

#Region "Public Methods -- Security"

	Public Function Security_RemoveFromSampleDevices() As Boolean
		Try
			Dim Success As Boolean = True
			Dim SQLQuery As String
			' ... Remove any devices that use the Sample Mac-Number ...
			SQLQuery = "DELETE FROM SECUREBOXES WHERE (MacNum LIKE 'FF-FF-FF%')"
			' Synchronization runs only when at least one box was deleted. It runs in cleanup-only
			' mode for all boxes, so only unused IDs, mappings and update flags are refreshed.
			If (PerformCommand(SQLQuery) > 0) Then
				' ... Recycle the security manager for all boxes ...
				If (Not Security_Synchronize("", True)) Then Success = False
			End If
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes every row from the security tables, resets SECURESYSTEM to its default values with
	''' security off, and clears every box's SecureStamp. Counts returned by PerformCommand are
	''' ignored, so the result is True unless an exception occurs.
	''' </summary>
	Public Function Security_RemoveAllSettings() As Boolean
		Try
			Dim SQLQuery As String
			' ... Remove all information from the security tables ...
			Using MyCmd As DbCommand = GetDbCommand()
				' Map tables are cleared before the group and channel tables, and SECUREIDS last,
				' after the tables whose rows carry a SecureID.
				SQLQuery = "DELETE FROM SECUREGROUPMAPS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECUREGROUPS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECURECHANNELMAPS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECURECHANNELS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECUREPORTS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECUREBOXES"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECUREUSERS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "DELETE FROM SECUREIDS"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECURESYSTEM SET UseSecurity=" & FixBool(False) & ", " & _
					"PinLength=" & DefaultConstants.DEF_SECURE_PIN_LEN & ", " & _
					"PasswdLength=" & DefaultConstants.DEF_SECURE_PASSWD_LEN & ", " & _
					"HideGlobal=" & FixBool(False) & ", " & _
					"DefUserType=" & CInt(DefaultConstants.DEF_SECURE_USER_TYPE) & ", " & _
					"DefSourceUser=" & FixBool(False) & ", " & _
					"DefSourceChannel=" & FixBool(False) & ", " & _
					"DefDestChannel=" & FixBool(False) & ", " & _
					"DefDestGroup=" & FixBool(False) & ", " & _
					"DefAllowOverride=" & FixBool(True) & ", " & _
				    "DefRequireID=" & FixBool(False) & ", " & _
				    "DefUserOverPort=" & FixBool(False) & ", " & _
					"DefAcceptInsecure=" & FixBool(False)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				' ... Clear the update requirements for all boxes ...
				SQLQuery = "UPDATE BOXES SET SecureStamp=''"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)
			End Using
			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Resets one device's security rows to the defaults stored in SECURESYSTEM. An empty MacNum or
	''' an unreadable SECURESYSTEM row returns False at once.
	''' </summary>
	Public Function Security_RestoreDefaultsForDevice(ByVal MacNum As String) As Boolean
		Try
			Dim Success As Boolean = True
			Dim DevItem As dbSecureSystem = Nothing
			If (Len(MacNum) = 0) Then Return False
			If (Not SecureSystem_GetItem(DevItem)) Then Return False
			' With security disabled the table updates are skipped, but the main active stamp
			' below is still cleared.
			If (DevItem.UseSecurity) Then
				Dim SQLQuery As String
				Using MyCmd As DbCommand = GetDbCommand()
					' FixString is applied once, and the result is reused in every WHERE clause
					' that embeds the MAC.
					Dim FixedMac As String = FixString(MacNum)
					' Zeroing both halves of the map leaves no source mapped to this device's
					' channels.
					SQLQuery = "UPDATE SECURECHANNELMAPS SET HighMap=0, LowMap=0 WHERE (MacNum='" & FixedMac & "')"
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)

					SQLQuery = "UPDATE SECURECHANNELS SET " & _
						"SuperDest=" & FixBool(DevItem.DefDestChannel) & ", " & _
						"AcceptInsecure=" & FixBool(DevItem.DefAcceptInsecure) & _
						" WHERE (MacNum='" & FixedMac & "')"
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)

					SQLQuery = "UPDATE SECUREPORTS SET " & _
						"AllowOverride=" & FixBool(DevItem.DefAllowOverride) & ", " & _
						"RequireID=" & FixBool(DevItem.DefRequireID) & ", " & _
						"UserOverPort=" & FixBool(DevItem.DefUserOverPort) & _
						" WHERE (MacNum='" & FixedMac & "')"
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)

					' Only Port IDs that belong to a port on this device get the default
					' SuperSource value.
					SQLQuery = "UPDATE SECUREIDS SET " & _
					 "SuperSource=" & FixBool(DevItem.DefSourceChannel) & _
					 " WHERE (SecureType=" & CInt(DeviceEnums.SecureTypes.Port) & ") " & _
					 "AND (EXISTS (SELECT B.MacNum FROM SECUREPORTS AS B WHERE (B.SecureID=SECUREIDS.SecureID) AND (B.MacNum='" & FixedMac & "')))"
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)

					Dim RestoreChanges As Boolean
					' RestoreChanges receives an output flag that this method does not read.
					If (Not SecurePorts_ClearDeviceMaps(MacNum, True, RestoreChanges)) Then Success = False

					' Stamping the box here, after all table changes, marks it for a security
					' update.
					If (Not SecureBoxes_SetSecureStamp(MacNum)) Then Success = False
				End Using
			End If
			If (Not Boxes_SetSecureMainActiveStamp(MacNum, "")) Then Success = False
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' An empty or whitespace SingleMac leaves TargetBoxes as Nothing, so features are fetched for
	''' all boxes. When UseSecurity is off, nothing runs and the method returns True.
	''' </summary>
	Public Function Security_Synchronize(ByVal SingleMac As String, ByVal CleanupOnly As Boolean) As Boolean
		Try
			Dim Success As Boolean = True
			Dim UseSecurity As Boolean
			If (Not SecureSystem_GetUseSecurity(UseSecurity)) Then
				Success = False
			ElseIf (UseSecurity) Then
				Dim AuxPorts As List(Of DeviceEnums.FeatureTypes) = Nothing
				Dim FeatureCache As Dictionary(Of String, FeatureSet) = Nothing
				If (Not CleanupOnly) Then
					' AuxPorts limits the feature query to types in the SecurityDevices group.
					AuxPorts = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.SecurityDevices)
					Dim TargetBoxes As HashSet(Of String) = Nothing
					If (Not String.IsNullOrWhiteSpace(SingleMac)) Then
						TargetBoxes = New HashSet(Of String)
						TargetBoxes.Add(SingleMac)
					End If
					' The cache is filled once here and passed to both box and channel
					' synchronization. A failure is recorded, but the later steps still run with
					' whatever cache was returned.
					If (Not Features_GetMultiSet(FeatureCache, AuxPorts, TargetBoxes, False)) Then Success = False
				End If
				If (Not CleanupOnly) Then
					If (Not SecureBoxes_Synchronize(SingleMac, FeatureCache)) Then Success = False
				End If
				If (Not CleanupOnly) Then
					If (Not SecureChannels_Synchronize(SingleMac, FeatureCache)) Then Success = False
				End If
				If (Not CleanupOnly) Then
					If (Not SecureGroups_Synchronize()) Then Success = False
				End If
				Dim Changed As Boolean
				' These steps run even when CleanupOnly is set: unused IDs are pruned first, so
				' the mapping rebuild and stamp check see the reduced ID set.
				If (Not SecureIDS_DeleteUnused(Changed)) Then Success = False
				If (Not Security_Synchronize_Mappings()) Then Success = False
				If (Not Boxes_SetUpdateRequiredForSecureStamp()) Then Success = False
			End If
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Builds the source high and low maps once and feeds the same arrays to both channel-map and
	''' group-map synchronization. An empty GroupID is passed for the group step.
	''' </summary>
	Public Function Security_Synchronize_Mappings() As Boolean
		Try
			Dim Success As Boolean = True
			Dim UseSecurity As Boolean
			If (Not SecureSystem_GetUseSecurity(UseSecurity)) Then
				Success = False
			ElseIf (UseSecurity) Then
				Dim SourceHighMaps() As ULong = Nothing
				Dim SourceLowMaps() As ULong = Nothing
				If (Not SecureIDS_BuildSourceMaps(SourceHighMaps, SourceLowMaps)) Then
					Success = False
				Else
					If (Not SecureChannelMaps_Synchronize(SourceHighMaps, SourceLowMaps)) Then Success = False
					If (Not SecureGroupMaps_Synchronize(SourceHighMaps, SourceLowMaps, "")) Then Success = False
				End If
			End If
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Like the parameterless overload, but passes GroupID to group-map synchronization and skips
	''' channel maps entirely.
	''' </summary>
	Public Function Security_Synchronize_Mappings(ByVal GroupID As String) As Boolean
		Try
			Dim Success As Boolean = True
			Dim UseSecurity As Boolean
			If (Not SecureSystem_GetUseSecurity(UseSecurity)) Then
				Success = False
			ElseIf (UseSecurity) Then
				Dim SourceHighMaps() As ULong = Nothing
				Dim SourceLowMaps() As ULong = Nothing
				If (Not SecureIDS_BuildSourceMaps(SourceHighMaps, SourceLowMaps)) Then
					Success = False
				ElseIf (Not SecureGroupMaps_Synchronize(SourceHighMaps, SourceLowMaps, GroupID)) Then
					Success = False
				End If
			End If
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Makes every source a super source and every channel and group a super destination. Affected
	''' boxes are stamped first, then a full synchronization runs.
	''' </summary>
	Public Function Security_ToggleAllAllowed(ByVal MakeDefault As Boolean) As Boolean
		Try
			Dim Success As Boolean = True
			Dim SQLQuery As String
			Using MyCmd As DbCommand = GetDbCommand()
				' One stamp value is shared by every box stamped during this call.
				Dim NewStamp As String = Build_SecureStamp()
				If (MakeDefault) Then
					' ... Set the new security defaults ...
					SQLQuery = "UPDATE SECURESYSTEM SET " & _
				    "DefSourceUser=" & FixBool(True) & ", " & _
				    "DefSourceChannel=" & FixBool(True) & ", " & _
				    "DefDestChannel=" & FixBool(True) & ", " & _
				    "DefDestGroup=" & FixBool(True) & ", " & _
				    "DefAcceptInsecure=" & FixBool(True)
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)
				End If
				' ... Check for Destination Groups ...
				SQLQuery = "SELECT COUNT(*) FROM SECUREGROUPS WHERE " & BoolCond("SuperDest", False)
				' These COUNT checks must run before the UPDATEs below set every SuperDest and
				' SuperSource to True. After those updates the counts would be zero and no box
				' would be stamped.
				If (ExecuteIntQuery(SQLQuery) > 0) Then
					' ... Check for non-superuser sources ...
					SQLQuery = "SELECT COUNT(*) FROM SECUREIDS WHERE " & BoolCond("SuperSource", False) & " AND (SecureType=" & CInt(DeviceEnums.SecureTypes.User) & ")"
					' If non-superuser User sources exist, only SecureDest devices are
					' stamped. Otherwise every device with a port for a non-super ID is stamped
					' one by one.
					If (ExecuteIntQuery(SQLQuery) > 0) Then
						' ... Update the minimum boxes if possible ...
						If (Not SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest, NewStamp)) Then Success = False
					Else
						' ... We will have to update all the boxes we can find ...
						Dim BoxSQL As String = "SELECT DISTINCT A.MacNum FROM SECUREPORTS AS A INNER JOIN SECUREIDS AS B ON A.SecureID=B.SecureID WHERE " & BoolCond("B.SuperSource", False)
						' Each MAC that has a port tied to a non-super ID is stamped; DISTINCT
						' keeps a box from being stamped twice.
						Using SecureTable As DataTable = FillDataTable("SECUREPORTS", BoxSQL)
							Dim MacNum As String
							For Each MyRow As DataRow In SecureTable.Rows
								MacNum = CStr(MyRow("MacNum"))
								If (Not SecureBoxes_SetSecureStamp(MacNum, NewStamp)) Then Success = False
							Next
						End Using
					End If
				End If
				SQLQuery = "UPDATE SECURECHANNELS SET " & _
				   "SuperDest=" & FixBool(True) & ", " & _
				   "AcceptInsecure=" & FixBool(True)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECUREGROUPS SET SuperDest=" & FixBool(True)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECUREIDS SET SuperSource=" & FixBool(True)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				' ... Recheck to see if boxes should be updated for security ...
				If (Not Security_Synchronize("", False)) Then Success = False
			End Using
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Clears every channel and group map, and turns off super source, super destination and
	''' insecure acceptance everywhere. Boxes whose maps held any nonzero bits are stamped before
	''' the maps are zeroed.
	''' </summary>
	Public Function Security_ToggleAllPrevented(ByVal MakeDefault As Boolean) As Boolean
		Try
			Dim Success As Boolean = True
			Dim SQLQuery As String
			Using MyCmd As DbCommand = GetDbCommand()
				Dim NewStamp As String = Build_SecureStamp()
				If (MakeDefault) Then
					' ... Set the new security defaults ...
					SQLQuery = "UPDATE SECURESYSTEM SET " & _
				   "DefSourceUser=" & FixBool(False) & ", " & _
				   "DefSourceChannel=" & FixBool(False) & ", " & _
				   "DefDestChannel=" & FixBool(False) & ", " & _
				   "DefDestGroup=" & FixBool(False) & ", " & _
				   "DefAcceptInsecure=" & FixBool(False)
					MyCmd.CommandText = SQLQuery
					PerformCommand(MyCmd)
				End If
				SQLQuery = "SELECT COUNT(*) FROM SECUREGROUPMAPS WHERE (HighMap <> 0) OR (LowMap <> 0)"

				If (ExecuteIntQuery(SQLQuery) > 0) Then
					' ... Updates are required, so we will try to limit the boxes that need update ...

					If (Not SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest, NewStamp)) Then Success = False
				End If

				' This must run before SECURECHANNELMAPS is zeroed on the next statement, since it
				' selects boxes by their nonzero channel maps. The stamp from Build_SecureStamp is
				' embedded directly in the SQL.
				SQLQuery = "UPDATE SECUREBOXES SET SecureStamp='" & NewStamp & "' " & _
					"WHERE (EXISTS (SELECT B.* FROM SECURECHANNELMAPS AS B WHERE (B.MacNum=SECUREBOXES.MacNum) AND ((B.HighMap <> 0) OR (B.LowMap <> 0))))"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECURECHANNELMAPS SET HighMap=0, LowMap=0"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECURECHANNELS SET SuperDest=" & FixBool(False) & ", AcceptInsecure=" & FixBool(False)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECUREGROUPMAPS SET HighMap=0, LowMap=0"
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECUREGROUPS SET SuperDest=" & FixBool(False)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)

				SQLQuery = "UPDATE SECUREIDS SET SuperSource=" & FixBool(False)
				MyCmd.CommandText = SQLQuery
				PerformCommand(MyCmd)
			End Using

			' Unlike Security_ToggleAllAllowed, no full Security_Synchronize follows; only the
			' update-required flags are refreshed from the stamps.
			If (Not Boxes_SetUpdateRequiredForSecureStamp()) Then Success = False
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	''' <summary>
	''' Inserts or updates the SERIALCARDS row keyed by MacNum and CardNum, writing CardType and
	''' DetectedType in both cases. An empty MacNum returns False before any query.
	''' </summary>
	Public Function SerialCards_AddEdit(ByVal CardRec As dbSerialCard) As Boolean
		Try
			Dim Success As Boolean = True
			Dim MacNum As String
			Dim CardNum As Integer
			Dim SQLQuery As String
			Dim AddItem As Boolean
			With CardRec
				MacNum = .MacNum
				CardNum = .CardNum
				If (Len(MacNum) = 0) Then Return False
			End With
			SQLQuery = "SELECT * FROM SERIALCARDS WHERE (MacNum='" & FixString(MacNum) & "') AND (CardNum=" & CardNum & ")"
			Using MyTable As New DataTable("SERIALCARDS")
				Using MyAdapter As DbDataAdapter = GetDbDataAdapter(SQLQuery)
					' Schema and key information must be loaded so the command builder can
					' generate the insert or update command.
					MyAdapter.FillSchema(MyTable, SchemaType.Source)
					MyAdapter.Fill(MyTable)
					Dim dRow As DataRow
					If (MyTable.Rows.Count = 0) Then
						AddItem = True
						' The key columns are set only on a new row; an existing row keeps its key
						' and only has its type columns overwritten.
						dRow = MyTable.NewRow()
						dRow("MacNum") = MacNum
						dRow("CardNum") = CardNum
					Else
						dRow = MyTable.Rows(0)
					End If
					dRow("CardType") = CardRec.CardType
					dRow("DetectedType") = CardRec.DetectedType
					Using cmdBuilder As DbCommandBuilder = GetDbCommandBuilder(MyAdapter)
						If (AddItem) Then
							' The new row joins the table only after its fields are set, so the
							' adapter sees it as a single added row when PerformUpdate runs.
							MyTable.Rows.Add(dRow)
							MyAdapter.InsertCommand = cmdBuilder.GetInsertCommand()
						Else
							MyAdapter.UpdateCommand = cmdBuilder.GetUpdateCommand()
						End If
						PerformUpdate(MyAdapter, MyTable)
					End Using
				End Using
			End Using
			' Success is never set to False in this method, so False comes only from an empty
			' MacNum or an exception.
			Return Success
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

#End Region

End Class
