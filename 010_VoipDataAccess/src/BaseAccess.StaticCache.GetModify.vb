' Reads and maintains the STATICCACHE table, where each row ties a dial code to an IP address,
' channel and device type under a MAC number. Rows with the all-zero MAC "00-00-00-00-00-00" are
' network-wide entries, and rows with any other MAC are per-box entries for the same code. The
' read methods build SQL text with values passed through FixString, fill a DataTable and copy its
' rows into dbStaticCache records or sets; each traces any exception and reports failure through
' its return value. The modify methods keep the network-wide rows in step with channel codes:
' StaticCache_ModifyForNetwork calls StaticCache_Modify for each channel of a box, and
' StaticCache_Modify deletes, adds or updates the zero-MAC row and removes per-box conflicts. The
' changed codes are then passed to Boxes_SetUpdateRequiredForStaticCache so that affected boxes
' are flagged.
Imports System.Data.Common
Imports VDF = VoipDeviceInfo.DeviceSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
	Inherits AccessHost

#Region "Static Cache Methods"

#Region "Get Methods"

	''' <summary>
	''' Returns the network-wide rows merged with the rows for one box, keeping one record per dial
	''' code; where both exist, the box's own row replaces the network row. On success the list is
	''' empty rather than Nothing when no rows match.
	''' </summary>
	Public Function StaticCache_GetAll(ByVal MacNum As String, ByVal MappedOnly As Boolean,
	  ByRef CacheRecs As List(Of DataItems.dbStaticCache)) As Boolean

		Try
			Dim RetVal As Boolean = True
			Dim CacheRec As DataItems.dbStaticCache = Nothing

			Dim GetAllForOneBox As Boolean = False
			CacheRecs = New List(Of DataItems.dbStaticCache)

			' A blank MAC or the all-zero MAC means only network-wide rows are read, and no
			' per-box merging or mapped-code filter applies.
			If (Not String.IsNullOrWhiteSpace(MacNum)) AndAlso (MacNum <> "00-00-00-00-00-00") Then
				GetAllForOneBox = True
			End If

			Dim SqlQuery As String = _
			  "SELECT * FROM STATICCACHE WHERE (MacNum='00-00-00-00-00-00') "
			If GetAllForOneBox Then
				SqlQuery &= "OR (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') "
			End If
			' Ordering by DialCode puts all rows for one code next to each other, so the loop
			' below only has to compare each row with the last record it kept.
			SqlQuery &= "ORDER BY DialCode, MacNum DESC"

			Using cacheTable As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				If (cacheTable.Rows.Count > 0) Then
					Dim UseRecs As Boolean = True

					Dim RowMac As String
					Dim RowCode As String
					Dim GetRec As Boolean
					Dim ValidCodes As HashSet(Of String) = Nothing
					' The mapped-only filter applies only when a real box MAC is given. A failed
					' lookup returns False with an empty list, and a box with no mapped codes
					' returns True with an empty list.
					If GetAllForOneBox And MappedOnly Then
						If (Not Channels_GetMappedCodes(MacNum, ValidCodes)) Then
							RetVal = False
						ElseIf (ValidCodes.Count = 0) Then
							UseRecs = False
						End If
					End If

					If RetVal And UseRecs Then
						For Each Row As DataRow In cacheTable.Rows
							GetRec = True
							RowMac = CStr(Row("MacNum"))
							RowCode = CStr(Row("DialCode"))

							' ValidCodes is only read under the same condition that filled it, so
							' it is never Nothing here.
							If GetRec AndAlso (GetAllForOneBox And MappedOnly) AndAlso (Not ValidCodes.Contains(RowCode)) Then
								GetRec = False
							End If

							If GetRec Then
								' Worked case: code "100" has a zero-MAC row and a row for MacNum.
								' If the zero row was kept first, it is removed from the end of
								' the list and the box row is added. If the box row came first,
								' the zero row is skipped. A repeated code with any other pairing
								' is dropped.
								If GetAllForOneBox AndAlso (Not (CacheRec Is Nothing)) AndAlso (RowCode = CacheRec.DialCode) Then
									GetRec = False
									If (RowMac = MacNum) And (CacheRec.MacNum = "00-00-00-00-00-00") Then
										CacheRecs.RemoveAt(CacheRecs.Count - 1)
										GetRec = True
									End If
								End If
							End If

							If GetRec Then
								CacheRec = New DataItems.dbStaticCache()
								CacheRec.MacNum = CStr(Row("MacNum"))
								CacheRec.DialCode = CStr(Row("DialCode"))
								CacheRec.IPAddr = CStr(Row("IPAddress"))
								CacheRec.Channel = CInt(Row("Channel"))
								CacheRec.DevType = CInt(Row("DevType"))
								CacheRecs.Add(CacheRec)
							End If
						Next
					End If
				End If
			End Using

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Returns every row for one dial code, ordered by MAC, so the zero-MAC network row sorts ahead
	''' of any per-box rows. With ConflictsOnly the network row is left out, leaving only per-box
	''' rows. If nothing matches, the result is True with an empty list.
	''' </summary>
	Public Function StaticCache_GetAllForCode(ByVal DialCode As String, ByVal ConflictsOnly As Boolean,
	  ByRef Recs As List(Of DataItems.dbStaticCache)) As Boolean

		Try
			Dim RetVal As Boolean = True
			Dim CacheRec As DataItems.dbStaticCache

			Recs = New List(Of DataItems.dbStaticCache)

			Dim SqlQuery As String = _
			  "SELECT * FROM STATICCACHE WHERE (DialCode='" & DataSupport.MiscSupport.FixString(DialCode) & "') "

			If ConflictsOnly Then
				SqlQuery &= "AND (MacNum <> '00-00-00-00-00-00') "
			End If
			SqlQuery &= "ORDER BY MacNum"

			Using cacheTable As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				For Each Row As DataRow In cacheTable.Rows
					CacheRec = New DataItems.dbStaticCache()
					CacheRec.MacNum = CStr(Row("MacNum"))
					CacheRec.DialCode = CStr(Row("DialCode"))
					CacheRec.IPAddr = CStr(Row("IPAddress"))
					CacheRec.Channel = CInt(Row("Channel"))
					CacheRec.DevType = CInt(Row("DevType"))
					Recs.Add(CacheRec)
				Next
			End Using

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Collects the network-wide rows that clash with CodeItem and turns each into a dbCodeItem.
	''' The dbCodeItem reuses ItemIndex for the channel and CurrentCode for the row's own code. Only
	''' zero-MAC rows are ever examined.
	''' </summary>
	Private Function StaticCache_GetCodeConflicts(ByRef Conflicts As List(Of DataItems.dbCodeItem),
	  ByVal CodeItem As DataItems.dbCodeItem, ByVal DevTypes As Dictionary(Of Integer, DataItems.dbDevType)) As Boolean

		Dim RetVal As Boolean = False

		Try
			Conflicts = New List(Of DataItems.dbCodeItem)

			'Get rid of any existing Conflicts
			Conflicts.Clear()

			Dim SqlQuery As String = "SELECT * FROM STATICCACHE WHERE (MacNum='00-00-00-00-00-00') "

			Select Case CodeItem.CodeType
				Case DeviceEnums.CodeTypes.ChannelCode
					Dim DevType As Integer = CodeItem.DevType
					' DevTypes_FindParentType resolves the parent from the supplied dictionary.
					' When the type has no distinct parent, it returns the type itself, which
					' selects the simpler condition below.
					Dim ParentType As Integer = DevTypes_FindParentType(DevType, DevTypes, True, True)

					' This clause opens an OR group that is closed only by the text appended in
					' the If below, so both branches must keep their closing parentheses.
					SqlQuery &= "AND (DialCode='" & DataSupport.MiscSupport.FixString(CodeItem.DialCode) & "') " & _
					  "AND ((IPAddress <> '" & DataSupport.MiscSupport.FixString(CodeItem.IPAddr) & "') OR (Channel <> " & CodeItem.ItemIndex & ") "

					' For channel codes, a row conflicts if it has the same code but a different
					' address, channel or type. The child type and its parent both count as the
					' same type.
					If (DevType = ParentType) Then
						SqlQuery &= "OR (DevType <> " & DevType & "))"
					Else
						' Example: DevType 5 with parent 3 gives "DevType <> 5 AND DevType <> 3".
						' A cached row of type 3 at the same address and channel is then not
						' reported as a conflict.
						SqlQuery &= "OR ((DevType <> " & DevType & ") AND (DevType <> " & ParentType & ")))"
					End If

				' A translation code also conflicts with every cached code that starts with it.
				Case DeviceEnums.CodeTypes.TranslateCode
					' LIKE 'code%' matches cached codes such as "12" and "123" for a translation
					' code "12". The OR adds whatever DialCodes_GetCodeCondition produces for the
					' same code.
					SqlQuery &= "AND ((DialCode LIKE '" & DataSupport.MiscSupport.FixString(CodeItem.DialCode) & "%') OR " & _
					  DialCodes_GetCodeCondition("DialCode", CodeItem.DialCode) & ")"

				' All other code types conflict only on an exact code match.
				Case Else
					SqlQuery &= "AND (DialCode='" & DataSupport.MiscSupport.FixString(CodeItem.DialCode) & "')"
			End Select

			Dim Code As String
			Using cacheTable As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				For Each Row As DataRow In cacheTable.Rows
					Code = CStr(Row("DialCode"))
					' Static cache codes do not treat their own current code as a conflict. Every
					' returned item is marked as a static cache code.
					If ((CodeItem.CodeType <> DeviceEnums.CodeTypes.StaticCacheCode) Or
					  ((CodeItem.CodeType = DeviceEnums.CodeTypes.StaticCacheCode) And (Code <> CodeItem.CurrentCode))) Then

						Dim TempItem As New DataItems.dbCodeItem()
						TempItem.DialCode = Code
						TempItem.CodeType = DeviceEnums.CodeTypes.StaticCacheCode
						TempItem.CurrentCode = Code
						TempItem.IPAddr = CStr(Row("IPAddress"))
						TempItem.ItemIndex = CInt(Row("Channel"))
						TempItem.DevType = CInt(Row("DevType"))
						Conflicts.Add(TempItem)
					End If
				Next

				'If we got to here, the operation was successful
				RetVal = True
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try

		' On an exception RetVal stays False, and Conflicts may hold only the rows added before
		' the failure.
		Return RetVal

	End Function

	''' <summary>
	''' Gathers each dial code that has at least one per-box row, meaning some box holds its own
	''' entry for that code.
	''' </summary>
	Public Function StaticCache_GetCodesWithConflicts(ByRef ConfCodes As HashSet(Of String)) As Boolean

		Try
			Dim RetVal As Boolean = True
			Dim UseCode As String

			ConfCodes = New HashSet(Of String)

			Dim SqlQuery As String = _
			  "SELECT DISTINCT DialCode FROM STATICCACHE WHERE (MacNum <> '00-00-00-00-00-00') " & _
			  "ORDER BY DialCode"
			Using Tbl As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				For Each Row As DataRow In Tbl.Rows
					UseCode = CStr(Row("DialCode"))
					ConfCodes.Add(UseCode)
				Next
			End Using

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Looks up one row by MAC and code. A missing row gives True with CacheRec Nothing, while an
	''' error gives False, so callers must check both the result and the record.
	''' </summary>
	Public Function StaticCache_GetItem(ByVal MacNum As String, ByVal DialCode As String,
	  ByRef CacheRec As DataItems.dbStaticCache) As Boolean

		Dim RetVal As Boolean = True

		Try
			CacheRec = Nothing

			Dim SqlQuery As String = "SELECT * FROM STATICCACHE WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') " & _
			  "AND (DialCode='" & DataSupport.MiscSupport.FixString(DialCode) & "')"

			Using Tbl As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				If Tbl.Rows.Count > 0 Then
					Dim Row As DataRow = Tbl.Rows(0)
					CacheRec = New DataItems.dbStaticCache()
					CacheRec.MacNum = CStr(Row("MacNum"))
					CacheRec.DialCode = CStr(Row("DialCode"))
					CacheRec.IPAddr = CStr(Row("IPAddress"))
					CacheRec.Channel = CInt(Row("Channel"))
					CacheRec.DevType = CInt(Row("DevType"))
				End If
			End Using
		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString())
		Finally
			' Ensures that a failure never leaves a partly filled record in CacheRec.
			If (Not RetVal) Then CacheRec = Nothing
		End Try

		Return RetVal

	End Function

	Public Function StaticCache_GetLargeChannels(ByVal MacNum As String, ByVal ChannelSize As Integer,
	  ByRef LargeCache As HashSet(Of String)) As Boolean

		Try
			Dim RetVal As Boolean = True

			LargeCache = New HashSet(Of String)

			Dim SqlQuery As String = _
			  "SELECT DISTINCT DevType, IPAddress FROM STATICCACHE WHERE (Channel >=" & ChannelSize & ") AND ((MacNum='00-00-00-00-00-00') OR " & _
			  "(MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "'))"

			Dim DevType As Integer, IPAddress As String, ItemVal As String
			Using Tbl As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				For Each Row As DataRow In Tbl.Rows
					DevType = CInt(Row("DevType"))
					IPAddress = CStr(Row("IPAddress"))
					ItemVal = CStr(DevType) & ";" & IPAddress
					LargeCache.Add(ItemVal)
				Next
			End Using

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Returns 0 when the query throws, so a failure cannot be told apart from a zero result.
	''' </summary>
	Public Function StaticCache_GetMaxChannel() As Integer

		Dim RetVal As Integer = 0

		Try
			Dim SqlQuery As String = "SELECT MAX(Channel) FROM STATICCACHE"
			RetVal = ExecuteIntQuery(SqlQuery)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try

		Return RetVal

	End Function

	''' <summary>
	''' Returns 0 when the query throws, which looks the same as an empty table.
	''' </summary>
	Public Function StaticCache_GetNumEntries() As Integer

		Dim RetVal As Integer = 0

		Try
			Dim SqlQuery As String = "SELECT COUNT(*) FROM STATICCACHE"
			RetVal = ExecuteIntQuery(SqlQuery)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try

		Return RetVal

	End Function

	''' <summary>
	''' Collects the distinct device types used by any row. On failure it returns False, and the set
	''' may be partly filled.
	''' </summary>
	Public Function StaticCache_GetUsedTypes(ByRef UsedTypes As HashSet(Of Integer)) As Boolean

		Dim RetVal As Boolean = False

		Try
			Dim DevType As Integer
			UsedTypes = New HashSet(Of Integer)

			Dim SqlQuery As String = "SELECT DISTINCT DevType FROM STATICCACHE"
			Using CacheTable As DataTable = FillDataTable("STATICCACHE", SqlQuery)
				For Each Row As DataRow In CacheTable.Rows
					DevType = CInt(Row("DevType"))
					UsedTypes.Add(DevType)
				Next

				'If we got to here, the operation was successful
				RetVal = True
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try

		Return RetVal

	End Function

#End Region

#Region "Modify Methods"

	''' <summary>
	''' Does nothing and returns True with AnyChanged False unless some box meets the static-cache
	''' condition. The parent type is worked out once for all channels, and whether a parent may be
	''' used depends on the feature set and version. A failure on one channel sets False but does
	''' not stop the loop, and channels with an empty code are skipped.
	''' </summary>
	Public Function StaticCache_ModifyForNetwork(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet,
	  ByVal VersObj As Version, ByVal StaticIP As String, ByVal ValidCodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean

		Try
			Dim RetVal As Boolean = True
			Dim ChanList As List(Of DataItems.dbChannel) = Nothing
			AnyChanged = False

			If Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.StaticCache) Then
				If (Not Channels_GetAll(MacNum, ChanList)) Then
					RetVal = False
				Else
					Dim AllowParentType As Boolean = DEVINFO(DevType).AllowParentTypeByFeature(FeatSet, VersObj)
					Dim ParentType As Integer = DevTypes_GetParentType(DevType, True, AllowParentType)

					For Each Chan As DataItems.dbChannel In ChanList
						Dim AnyChanged_Temp As Boolean = False
						Dim DialCode As String = Chan.DialCode
						Dim ChanNum As Integer = Chan.Channel

						If DialCode.Length > 0 Then
							' The channel's code is passed as both the new and the old code.
							' StaticCache_Modify therefore never treats this as a rename: it adds
							' the row, updates it in place, or deletes it when StaticIP is not a
							' defined address.
							If (Not StaticCache_Modify(DialCode, StaticIP, ChanNum, ParentType, DialCode, ValidCodeLength, AnyChanged_Temp)) Then RetVal = False
							If AnyChanged_Temp Then AnyChanged = True
						End If
					Next
				End If
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Applies one code, address, channel and type to the network-wide row that is keyed by
	''' OldCode. Per-box rows are only touched as conflicts. ValidCodeLength limits which new codes
	''' get boxes flagged: 0 flags any length, while 3 flags "123" but not "1234". A removed or
	''' renamed old code is flagged regardless of length.
	''' </summary>
	Public Function StaticCache_Modify(ByVal DialCode As String, ByVal IPAddr As String, ByVal Channel As Integer, ByVal DevType As Integer, ByVal OldCode As String,
	  ByVal ValidCodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean

		Dim Conflicts As Boolean
		Dim CacheRec As DataItems.dbStaticCache = Nothing
		Dim NewCacheRec As DataItems.dbStaticCache = Nothing

		Try
			Dim RetVal As Boolean = True
			AnyChanged = False
			' A negative length is clamped to 0, which turns the length filter off.
			ValidCodeLength = Math.Max(ValidCodeLength, 0)

			'Device types excluded from the cache are not saved
			If DEVINFO(DevType).ExcludeFromCache Then Return True

			'Save only the parent device type in full cached entries
			Dim ParentType As Integer = DevTypes_GetParentType(DevType, True)
			' Both the given type and its parent are checked for exclusion, and the row is always
			' stored under the parent type. A child type therefore never appears in network-wide
			' rows written here.
			If DEVINFO(ParentType).ExcludeFromCache Then Return True
			DevType = ParentType

			'Check whether any live audio channels are present on the network
			If Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.StaticCache) Then
				'Get a cache rec for the old code (if specified)
				If (Not String.IsNullOrWhiteSpace(OldCode)) Then
					' If OldCode has no row, CacheRec stays Nothing and the add path below is
					' taken. A lookup error instead skips every change and returns False.
					If (Not StaticCache_GetItem("00-00-00-00-00-00", OldCode, CacheRec)) Then RetVal = False
				End If

				'Make modifications

				If RetVal Then
					Dim Temp As Boolean
					Const ZeroMac As String = "00-00-00-00-00-00"
					Dim ChangedCodes As New HashSet(Of String)

					' An address that is not defined is a request to remove the old code's row. If
					' no row exists, nothing changes.
					If (Not VDF.IsDefinedAddress(IPAddr)) Then
						'If we're supposed to delete this code, do it now

						If (CacheRec IsNot Nothing) Then
							If (Not StaticCache_DeleteEntry(OldCode, Temp)) Then
								RetVal = False
							ElseIf Temp Then
								AnyChanged = True
								ChangedCodes.Add(OldCode)
							End If
						End If
					Else

						' A defined address with a blank code counts as failure and makes no
						' change.
						If String.IsNullOrWhiteSpace(DialCode) Then
							RetVal = False

						ElseIf (DialCode <> OldCode) Then
							'Delete any existing entry for the new code
							If (Not StaticCache_DeleteEntry(DialCode, Temp)) Then
								RetVal = False
							ElseIf Temp Then
								AnyChanged = True
								' When renaming, any row already holding the new code is deleted
								' first, so the update or add below cannot leave two network rows
								' for one code.
								If (ValidCodeLength = 0) Or (ValidCodeLength = DialCode.Length) Then
									ChangedCodes.Add(DialCode)
								End If
							End If
						End If

						If RetVal Then
							'Create the address record template based on the passed parameters
							NewCacheRec = New DataItems.dbStaticCache()
							' Rows written by this method always use the all-zero MAC, which makes
							' them network-wide entries.
							NewCacheRec.MacNum = ZeroMac
							NewCacheRec.DialCode = DialCode
							NewCacheRec.IPAddr = IPAddr
							NewCacheRec.Channel = Channel
							NewCacheRec.DevType = DevType

							If (CacheRec Is Nothing) Then
								'If the address for that code is not already entered, add it
								If (Not StaticCache_Add(NewCacheRec)) Then
									RetVal = False

								Else
									AnyChanged = True
									If (ValidCodeLength = 0) Or (ValidCodeLength = DialCode.Length) Then
										ChangedCodes.Add(DialCode)
									End If
								End If
							Else
								'Code was cached with a different address
								If ((CacheRec.DialCode <> DialCode) Or (CacheRec.IPAddr <> IPAddr) Or
								  (CacheRec.Channel <> Channel) Or (CacheRec.DevType <> DevType)) Then

									' The update is keyed by OldCode, so a rename moves the
									' existing row to the new code instead of creating a second
									' row. Both codes are then flagged.
									If (Not StaticCache_Update(ZeroMac, OldCode, NewCacheRec)) Then
										RetVal = False
									Else
										AnyChanged = True
										If (OldCode <> DialCode) Then
											ChangedCodes.Add(OldCode)
										End If
										If (ValidCodeLength = 0) Or (ValidCodeLength = DialCode.Length) Then
											ChangedCodes.Add(DialCode)
										End If
									End If
								End If

								'If there are any conflicts with the new code, delete them as well
								If (Not StaticCache_DeleteConflicts(NewCacheRec, Conflicts)) Then
									RetVal = False
								ElseIf Conflicts Then
									' Conflict removal runs on the update path even when the row
									' itself was unchanged, but not after a fresh add. Deleted
									' conflicts set AnyChanged but add nothing to ChangedCodes.
									AnyChanged = True
								End If

								'If there are any conflicts with the old code, delete them as well
								If (OldCode <> DialCode) Then
									If (Not StaticCache_DeleteConflicts(OldCode, Conflicts)) Then
										RetVal = False
									ElseIf Conflicts Then
										AnyChanged = True
									End If
								End If
							End If
						End If
					End If

					'Make sure we update required boxes if necessary
					If (ChangedCodes.Count > 0) Then Boxes_SetUpdateRequiredForStaticCache(ChangedCodes)
				End If
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Finds rows whose device type has ParentStyle Always or CacheOnly and rewrites each row's
	''' type to that type's ParentType. The changes are saved through a data adapter. Boxes owning
	''' changed per-box rows are flagged by MAC, and changed network-wide rows are flagged by code.
	''' </summary>
	Public Function StaticCache_SetParentTypes() As Boolean

		Try
			Dim RetVal As Boolean = True
			Dim SqlQuery As String

			Dim MacNum As String
			Dim CurCode As String
			Dim DevType As Integer
			Dim ParentStyles As List(Of Integer)
			Dim NeedUpdate As Boolean = False
			Dim DevTypeRec As DataItems.dbDevType
			Dim DevTypes As Dictionary(Of Integer, DataItems.dbDevType) = Nothing

			'First look for all entries using Family or Group style
			ParentStyles = New List(Of Integer)
			ParentStyles.Add(DeviceEnums.ParentStyles.Always)
			ParentStyles.Add(DeviceEnums.ParentStyles.CacheOnly)
			Dim TypeCond As String = Build_FieldMatchCond("B.ParentStyle", ParentStyles)
			SqlQuery = "SELECT A.* FROM STATICCACHE AS A WHERE EXISTS (SELECT B.DevType " & _
			  "FROM DEVTYPES AS B WHERE (B.DevType=A.DevType) AND " & TypeCond & ")"

			'Use a data adapter to update the table
			Using CacheTable As New DataTable("STATICCACHE")
				Using DA As DbDataAdapter = GetDbDataAdapter(SqlQuery)
					'Fill the table
					DA.FillSchema(CacheTable, SchemaType.Source)
					DA.Fill(CacheTable)
					If (CacheTable.Rows.Count <= 0) Then Return True

					'We got some - get existing device type fields if necessary
					If (Not ((DevTypes IsNot Nothing) OrElse DevTypes_GetAll(DevTypes))) Then RetVal = False

					If RetVal Then
						'We got the device type fields if necessary - now modify the records
						Dim ReqdBoxes As New HashSet(Of String)
						Dim ReqdStaticCache As New HashSet(Of String)

						For Each Row As DataRow In CacheTable.Rows
							DevTypeRec = Nothing
							MacNum = CStr(Row("MacNum"))
							CurCode = CStr(Row("DialCode"))
							DevType = CInt(Row("DevType"))
							' A row whose type is missing from the dictionary makes the result
							' False, but the loop goes on and other rows are still rewritten and
							' saved.
							If (Not DevTypes.TryGetValue(DevType, DevTypeRec)) Then
								RetVal = False
							ElseIf ParentStyles.Contains(DevTypeRec.ParentStyle) Then
								Row("DevType") = DevTypeRec.ParentType
								NeedUpdate = True
								If MacNum = "00-00-00-00-00-00" Then
									ReqdStaticCache.Add(CurCode)
								Else
									ReqdBoxes.Add(MacNum)
								End If
							End If
						Next

						'If we got to here, we should write back any changes
						If NeedUpdate Then
							Using CB As DbCommandBuilder = GetDbCommandBuilder(DA)
								DA.UpdateCommand = CB.GetUpdateCommand()
								PerformUpdate(DA, CacheTable)
							End Using
						End If

						If (ReqdBoxes.Count > 0) Then
							Boxes_SetUpdateRequired(True, ReqdBoxes)
						End If
						If (ReqdStaticCache.Count > 0) Then
							Boxes_SetUpdateRequiredForStaticCache(ReqdStaticCache)
						End If
					End If
				End Using
			End Using

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Rewrites every field except the MAC for the row matching MacNum and CurrentCode. The result
	''' is True only when exactly one row changed, so a missing row gives False.
	''' </summary>
	Public Function StaticCache_Update(ByVal MacNum As String, ByVal CurrentCode As String,
	  ByVal CacheRec As DataItems.dbStaticCache) As Boolean

		Try
			Dim RetVal As Boolean = False

			'Update the specified address item
			Dim SqlQuery As String = "UPDATE STATICCACHE SET DialCode='" & DataSupport.MiscSupport.FixString(CacheRec.DialCode) & "', " & _
			  "IPAddress='" & DataSupport.MiscSupport.FixString(CacheRec.IPAddr) & "', Channel=" & CacheRec.Channel & ", DevType=" & CacheRec.DevType & " " & _
			  "WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (DialCode='" & DataSupport.MiscSupport.FixString(CurrentCode) & "')"

			Dim NumChanged As Integer = PerformCommand(SqlQuery)
			If NumChanged = 1 Then
				RetVal = True
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

	''' <summary>
	''' Renames a network-wide row from CacheRec.DialCode to NewCode. This happens only when the
	''' address is defined and exactly one zero-MAC row matches every field of CacheRec. In every
	''' other case it returns True with no change. Len treats a Nothing NewCode as length 0.
	''' </summary>
	Public Function StaticCache_UpdateCode(ByVal NewCode As String, ByVal CacheRec As DataItems.dbStaticCache, ByRef AnyChanged As Boolean) As Boolean

		Try
			Dim RetVal As Boolean = True
			AnyChanged = False

			If (CacheRec.DialCode.Length > 0) And (Len(NewCode) > 0) And
			  (CacheRec.DialCode <> NewCode) AndAlso VDF.IsDefinedAddress(CacheRec.IPAddr) Then
				Dim CheckCond As String = "(MacNum='00-00-00-00-00-00') AND (DialCode='" & DataSupport.MiscSupport.FixString(CacheRec.DialCode) & "') AND " & _
				  "(IPAddress='" & DataSupport.MiscSupport.FixString(CacheRec.IPAddr) & "') AND (Channel=" & CacheRec.Channel & ") AND (DevType=" & CacheRec.DevType & ")"

				Dim SqlQuery As String = "SELECT COUNT(*) FROM STATICCACHE WHERE " & CheckCond
				If ExecuteIntQuery(SqlQuery) = 1 Then
					'Get rid of any conflicts
					Dim DeleteOK As Boolean
					' Any row already holding NewCode is removed first, so the rename cannot
					' create a duplicate code.
					If (Not StaticCache_DeleteEntry(NewCode, DeleteOK)) Then
						RetVal = False
					Else
						Dim ChangedCodes As New HashSet(Of String)
						If DeleteOK Then
							AnyChanged = True
							ChangedCodes.Add(NewCode)
						End If

						'The one and only match - modify it
						SqlQuery = "UPDATE STATICCACHE SET DialCode='" & DataSupport.MiscSupport.FixString(NewCode) & "' WHERE " & CheckCond
						If PerformCommand(SqlQuery) <> 1 Then
							RetVal = False
						Else
							AnyChanged = True
							ChangedCodes.Add(NewCode)
							' Both codes are flagged for the boxes, and per-box rows still using
							' the old code are then removed as conflicts.
							ChangedCodes.Add(CacheRec.DialCode)
							If (Not StaticCache_DeleteConflicts(CacheRec.DialCode, DeleteOK)) Then RetVal = False
						End If

						If (ChangedCodes.Count > 0) Then
							If (Not Boxes_SetUpdateRequiredForStaticCache(ChangedCodes)) Then RetVal = False
						End If
					End If
				End If
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try

	End Function

#End Region

#End Region

End Class
