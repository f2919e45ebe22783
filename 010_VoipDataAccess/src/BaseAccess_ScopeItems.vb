Imports Nortavio.Common
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports System.Data.Common

Partial Public Class BaseAccess
	Inherits AccessHost

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Add a new ScopeItems record with a given ItemRec (ScopeID ignored)
	''' OR edit all ScopeItems record(s) with the input ScopeID.
	''' </summary>
	''' <param name="ScopeID">ScopeID of records to edit (ignored if 0)</param>
	''' <returns>True if records added/edited</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_AddEdit(ByVal ItemRec As dbScopeItem, ByVal ScopeID As Integer) As Boolean
		Const FN As String = "ScopeItems_AddEdit: "
		Dim TrueFail As Boolean
		Dim SQL As String
		Dim DataRow As DataRow
		Dim MacNum As String
		Dim ReqdFound As Boolean
		Dim DevCond As String
		Dim StCond As String
		Dim UpdateMacList As Boolean
		Dim UpdateBoxTable As Boolean
		Dim MacList As HashSet(Of String)

		Try

			TrueFail = False
			ReqdFound = True
			UpdateMacList = False
			UpdateBoxTable = False

			' If either condition string comes back empty, nothing is read or written and the
			' method returns False.
			DevCond = DevConds_Build(New DevConditionParams(DevConditionTypes.ScopeDefs))
			StCond = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)

			'Continue only if search criteria exist
			If (Len(DevCond) > 0) And (Len(StCond) > 0) Then

				'Build SQL to get ONLY BOXES marked ALREADY NEEDING CONFIG UPDATE
				'This is important (don't want double re-syncs for some reason...)
				SQL = "SELECT MacNum, UpdateRequired FROM BOXES WHERE "
				' Only boxes not yet flagged are loaded. A box already awaiting a resend is never
				' touched, and the flag loop below only sees False in UpdateRequired.
				SQL += BoolCond("UpdateRequired", False) & " AND "
				SQL += DevCond & " AND "  'Allow ANY device type (NOT just LVF)
				SQL += StCond
				SQL += " ORDER BY MacNum"

				'Gets all "updatable" boxes (not already flagged for update)
				Using DtBoxes As New DataTable("BOXES")
					Using DaBoxes As DbDataAdapter = GetDbDataAdapter(SQL)
						' FillSchema with SchemaType.Source brings in the key columns. The command
						' builder needs them to build the UPDATE used for the UpdateRequired
						' flags.
						DaBoxes.FillSchema(DtBoxes, SchemaType.Source)
						DaBoxes.Fill(DtBoxes)
						MacList = New HashSet(Of String)

						'Put all "updatable" MacNums from the Boxes table into our HashSet
						For Each DataRow In DtBoxes.Rows
							MacNum = CStr(DataRow.Item("MacNum"))
							MacList.Add(MacNum)
						Next

						If ScopeID > 0 Then
							'Build SQL to get ALL records with same ScopeID
							SQL = "SELECT * FROM SCOPEITEMS WHERE ScopeID=" & ScopeID & " ORDER BY MacNum"
						Else
							'Build SQL to get no records (make into a template for adding a new item)
							SQL = "SELECT * FROM SCOPEITEMS WHERE 1=2"
						End If

						Using DtScopeItems As New DataTable("SCOPEITEMS")
							Using DaScopeItems As DbDataAdapter = GetDbDataAdapter(SQL)
								' Without key info here, the builder cannot produce the UPDATE and
								' DELETE commands used below.
								DaScopeItems.FillSchema(DtScopeItems, SchemaType.Source)
								DaScopeItems.Fill(DtScopeItems)

								For Each DataRow In DtScopeItems.Rows
									MacNum = CStr(DataRow.Item("MacNum"))

									'Compare non-key values currently in each record with ItemRec values
									If (DataRow.Item("ScopeID") = ItemRec.ScopeID) And
										 (DataRow.Item("ScopeType") = ItemRec.ScopeType) And
										 (StrComp(CStr(DataRow.Item("Description")), ItemRec.Description) = 0) And
										 (DataRow.Item("Address1") = ItemRec.Address1) And
										 (DataRow.Item("Port1") = ItemRec.Port1) And
										 (DataRow.Item("Address2") = ItemRec.Address2) And
										 (DataRow.Item("Port2") = ItemRec.Port2) Then
										'All non-key data the same (don't need to update!)

										If MacNum = "00-00-00-00-00-00" Then
											' The master row matches ItemRec, so every box is
											' dropped from the flag list. ORDER BY MacNum puts the
											' all-zero master ahead of box rows that use the same
											' dashed format. Box rows that differ and come later
											' are added back at the Else branch below.
											MacList.Clear()
										Else
											'Record for which we need NO updates
											MacList.Remove(MacNum)
										End If
									Else
										'Non-key data different from ItemRec (need an update/insert)

										If MacNum = "00-00-00-00-00-00" Then
											'Update Master Record with new values
											DataRow.Item("ScopeID") = ItemRec.ScopeID
											DataRow.Item("ScopeType") = ItemRec.ScopeType
											DataRow.Item("Description") = ItemRec.Description
											DataRow.Item("Address1") = ItemRec.Address1
											DataRow.Item("Port1") = ItemRec.Port1
											DataRow.Item("Address2") = ItemRec.Address2
											DataRow.Item("Port2") = ItemRec.Port2
											UpdateBoxTable = True
										Else
											'Need to check to see if we are supposed to update the box record
											If Not MacList.Contains(MacNum) Then
												' A box whose own row differed is flagged. MACs that
												' are not among the loaded, unflagged boxes are
												' ignored when flags are set.
												MacList.Add(MacNum)
											End If
										End If
									End If

									If MacNum = "00-00-00-00-00-00" Then
										'Master record exists (no insert needed)
										ReqdFound = False
									Else
										'Delete Secondary Records
										DataRow.Delete()
										' Every box-specific row of this scope is deleted, whether
										' it matched or not. After an edit only the master row
										' remains, and each box falls back to it.
										UpdateBoxTable = True
									End If
								Next

								' True when no master row was seen. That is always the case for an
								' add, and for an edit of a scope that has only box rows.
								If ReqdFound Then
									'Add/Insert new master record with input data
									'ScopeID & MacNum must be unique! (Insert will fail!)
									DataRow = DtScopeItems.NewRow

									DataRow.Item("MacNum") = "00-00-00-00-00-00"
									DataRow.Item("ScopeID") = ItemRec.ScopeID
									DataRow.Item("ScopeType") = ItemRec.ScopeType
									DataRow.Item("Description") = ItemRec.Description
									DataRow.Item("Address1") = ItemRec.Address1
									DataRow.Item("Port1") = ItemRec.Port1
									DataRow.Item("Address2") = ItemRec.Address2
									DataRow.Item("Port2") = ItemRec.Port2

									DtScopeItems.Rows.Add(DataRow)
									UpdateBoxTable = True
								End If

								' Flags are set only when scope rows will be written and at least
								' one box remains in the list.
								If UpdateBoxTable And MacList.Count > 0 Then
									'Need to update the "UPDATEREQD" Flag
									For Each DataRow In DtBoxes.Rows
										MacNum = CStr(DataRow.Item("MacNum"))
										If Not DataRow.Item("UpdateRequired") AndAlso MacList.Contains(MacNum) Then
											'Need to update this row!
											DataRow.Item("UpdateRequired") = True
											UpdateMacList = True
										End If
									Next
								End If

								If UpdateBoxTable Then

									'Updates, Inserts, or Deletes done here
									Using CmdBldr As DbCommandBuilder = GetDbCommandBuilder(DaScopeItems)
										' DeleteCommand is needed because box-specific rows were
										' removed in the loop. Scope rows are written before the
										' box flags.
										DaScopeItems.DeleteCommand = CmdBldr.GetDeleteCommand
										DaScopeItems.InsertCommand = CmdBldr.GetInsertCommand
										DaScopeItems.UpdateCommand = CmdBldr.GetUpdateCommand
										PerformUpdate(DaScopeItems, DtScopeItems)
									End Using
								End If

								' An edit returns True even when nothing changed. An add always
								' inserts the master row, because its template query returns no
								' rows, so it returns True once the writes succeed.
								If ScopeID > 0 Then
									TrueFail = True
								Else
									TrueFail = UpdateBoxTable
								End If

								' TrueFail is already set at this point, so an exception while
								' writing the box flags still returns that value.
								If UpdateMacList Then
									'Update 'UpdateRequired' flag in Boxes table
									Using CmdBldr As DbCommandBuilder = GetDbCommandBuilder(DaBoxes)
										DaBoxes.UpdateCommand = CmdBldr.GetUpdateCommand
										PerformUpdate(DaBoxes, DtBoxes)
									End Using
								End If
							End Using
						End Using
					End Using
				End Using
			End If

			Return TrueFail

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return TrueFail
		End Try

	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Add a boxes' ScopeItem records based on the ItemRecs input(only if in the 
	''' correct scope and needed).
	''' </summary>
	''' <param name="MacNum">Mac Address of record to add</param>
	''' <param name="ItemRecs">List of candidate records</param>
	''' <param name="NeedsUpdate">Item list needs to be resent to the box(es).</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_AddForBoxOnLoad(ByVal MacNum As String,
																						 ByVal ItemRecs As List(Of dbScopeItem),
																						 ByRef NeedsUpdate As Boolean) As Boolean

		Const FN As String = "ScopeItems_AddForBoxOnLoad: "
		Dim TrueFail As Boolean
		Dim SQL As String
		Dim DataRow As DataRow, FoundDataRows As DataRow()
		Dim ScopeID As Integer, ScopeType As Integer, Description As String
		Dim Address1 As String, Port1 As Integer, Address2 As String, Port2 As Integer
		Dim MasterAddress1 As String, MasterPort1 As Integer, MasterAddress2 As String, MasterPort2 As Integer
		Dim MasterDescription As String
		Dim nExistingMaster As Integer
		Dim nAddedMaster As Integer, nAddedForBox As Integer

		Try

			TrueFail = False
			NeedsUpdate = False

			'Initialize counters
			nAddedMaster = 0
			nAddedForBox = 0
			nExistingMaster = 0

			'Delete any and all OLD ScopeItems records for this Box
			SQL = "DELETE FROM SCOPEITEMS WHERE MacNum='" & FixString(MacNum) & "'"
			' Starting with no rows for this box means any box row kept below differs from its
			' master. Overrides for scopes the box no longer reports are gone.
			PerformCommand(SQL)

			'Get all current records for master, insert into DataTable
			SQL = "SELECT * FROM SCOPEITEMS WHERE MacNum='00-00-00-00-00-00'"

			Using DtBoxes As New DataTable("SCOPEITEMS")
				Using DaBoxes As DbDataAdapter = GetDbDataAdapter(SQL)
					DaBoxes.FillSchema(DtBoxes, SchemaType.Source)
					DaBoxes.Fill(DtBoxes)
					nExistingMaster = DtBoxes.Rows.Count

					' A missing list and an empty list both count as success. The box then needs
					' an update only if master scopes exist for it to receive.
					If ItemRecs Is Nothing Then
						TrueFail = True
					ElseIf ItemRecs.Count = 0 Then
						TrueFail = True
					End If

					If TrueFail Then
						'No new records: if master records exist, an update is needed
						If nExistingMaster > 0 Then
							NeedsUpdate = True
						End If
					Else

						'Process each new record, adding master or box records as needed
						For Each DbItem In ItemRecs
							ScopeID = DbItem.ScopeID
							ScopeType = DbItem.ScopeType
							Description = DbItem.Description
							Address1 = DbItem.Address1
							Port1 = DbItem.Port1
							Address2 = DbItem.Address2
							Port2 = DbItem.Port2

							FoundDataRows = Nothing
							SQL = "MacNum='00-00-00-00-00-00' AND ScopeID=" & ScopeID
							FoundDataRows = DtBoxes.Select(SQL) 'MUST BE an array!?!
							' An unknown ScopeID becomes a new master using the box's values. The
							' box gets no row of its own for it.
							If FoundDataRows.Length = 0 Then
								'Not found, add a master record ONLY if it does NOT exist already
								DataRow = DtBoxes.NewRow
								DataRow.Item("MacNum") = "00-00-00-00-00-00"
								DataRow.Item("ScopeID") = ScopeID
								DataRow.Item("ScopeType") = ScopeType
								DataRow.Item("Description") = Description
								DataRow.Item("Address1") = Address1
								DataRow.Item("Port1") = Port1
								DataRow.Item("Address2") = Address2
								DataRow.Item("Port2") = Port2
								DtBoxes.Rows.Add(DataRow)
								nAddedMaster = nAddedMaster + 1
							Else
								'See if any existing master data changed
								DataRow = FoundDataRows(0)
								Dim MasterScopeType As Integer = CInt(DataRow.Item("ScopeType"))
								MasterDescription = CStr(DataRow.Item("Description"))
								MasterAddress1 = CStr(DataRow.Item("Address1"))
								MasterPort1 = CInt(DataRow.Item("Port1"))
								MasterAddress2 = CStr(DataRow.Item("Address2"))
								MasterPort2 = CInt(DataRow.Item("Port2"))
								' A box-specific row is stored only when the box's values differ
								' from the master. Identical values rely on the master row.
								If ((MasterScopeType <> ScopeType) Or
										(MasterAddress1 <> Address1) Or
										(MasterPort1 <> Port1) Or
										(MasterAddress2 <> Address2) Or
										(MasterPort2 <> Port2) Or
										StrComp(MasterDescription, Description) <> 0) Then
									FoundDataRows = Nothing
									' DtBoxes holds only master rows plus rows added in this loop,
									' because this box's rows were deleted at the start. A match
									' here means ItemRecs repeated this ScopeID.
									SQL = "MacNum='" & FixString(MacNum) & "' AND ScopeID=" & ScopeID
									FoundDataRows = DtBoxes.Select(SQL) 'MUST BE an array!?!
									If FoundDataRows.Length = 0 Then
										'Not found, add NEW record!
										DataRow = DtBoxes.NewRow
										DataRow.Item("MacNum") = MacNum
										DataRow.Item("ScopeID") = ScopeID
										DataRow.Item("ScopeType") = ScopeType
										DataRow.Item("Description") = Description
										DataRow.Item("Address1") = Address1
										DataRow.Item("Port1") = Port1
										DataRow.Item("Address2") = Address2
										DataRow.Item("Port2") = Port2
										DtBoxes.Rows.Add(DataRow)
										nAddedForBox = nAddedForBox + 1
									Else
										'Found (This can't be!)
									End If  'If FoundRows.Length = 0
								End If  'If ((DataRow...
							End If  'If FoundRows.Length = 0
						Next

						' Nothing is written if every item matched an existing master.
						If (nAddedMaster > 0) Or (nAddedForBox > 0) Then
							'Write them ALL to the database

							Using CmdBldr As DbCommandBuilder = GetDbCommandBuilder(DaBoxes)
								DaBoxes.InsertCommand = CmdBldr.GetInsertCommand
								DaBoxes.UpdateCommand = CmdBldr.GetUpdateCommand
								PerformUpdate(DaBoxes, DtBoxes)
							End Using
						End If

						' Worked example: 3 masters existed and the box reported 2 items that all
						' matched, so 3 + 0 ≠ 2 and NeedsUpdate is set. With 4 items, one of them
						' new, 3 + 1 = 4 and it is not set. Box-specific rows added in the loop
						' never set NeedsUpdate here, and with no existing masters this check
						' never sets it.
						If nExistingMaster > 0 Then
							'Did we add one or more??
							If (nExistingMaster + nAddedMaster) <> ItemRecs.Count Then
								'If yes, flag for an update!
								NeedsUpdate = True
							End If
						End If
						TrueFail = True

						' A new master scope applies to every box, so all devices meeting the
						' ScopeDefs condition are flagged, not only this box.
						If nAddedMaster > 0 Then Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ScopeDefs)
					End If  'If TrueFail
				End Using
			End Using

			Return TrueFail

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return TrueFail
		End Try

	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Compares counts of table records and ITEMS=1 records.
	''' </summary>
	''' <remarks>
	''' Compares the count of ScopeItems items with the count of ScopeItems records.
	''' If the Counts DON'T match or "Multicast" conflicts exist, then return True!
	''' </remarks>
	''' <returns>True if conflicts found</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_DataConflictsExist() As Boolean
		Const FN As String = "NotifDestTables_DataConflictsExist: "
		Dim TrueFail As Boolean
		Dim Count1 As Integer, Count2 As Integer

		Try

			TrueFail = False
			Count1 = ScopeItems_GetNumItems()

			' The item/record count comparison runs only when ScopeItems_GetNumItems returns more
			' than 0. The multicast check runs only if the counts agree.
			If Count1 > 0 Then
				Count2 = ScopeItems_GetNumRecords()
				If Count1 <> Count2 Then TrueFail = True
			End If

			'If ScopeItems ok so far....
			If Not TrueFail Then
				'... check for other types of conflicts
				If ScopeItems_MulticastConflictsExist() Then TrueFail = True
			End If

			Return TrueFail

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return TrueFail
		End Try

	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Delete all/some records from the ScopeItems table.
	''' </summary>
	''' <param name="ScopeID">ScopeID of records to delete. If 0, all are deleted</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_Delete(ByVal ScopeID As Integer) As Boolean
		Dim SQL As String
		Try

			SQL = "DELETE FROM SCOPEITEMS"
			' A ScopeID of 0 or below deletes every record, masters included.
			If ScopeID > 0 Then
				SQL = SQL & " WHERE ScopeID=" & ScopeID
			End If
			PerformCommand(SQL)

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Delete all records from a given box _AND_
	''' Set 'RecsRemoved' to true if records were found and removed.
	''' </summary>
	''' <param name="MacNum">Box to delete for</param>
	''' <param name="RecsRemoved">True if records are removed, False if no records found to remove</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_Delete(ByVal MacNum As String, ByRef RecsRemoved As Boolean) As Boolean
		Dim SQL As String
		Try

			RecsRemoved = False
			SQL = "DELETE FROM SCOPEITEMS WHERE (MacNum='" & FixString(MacNum) & "')"
			' RecsRemoved is set only when PerformCommand returns a count above zero. The call
			' still returns True when nothing was deleted.
			If PerformCommand(SQL) > 0 Then RecsRemoved = True

			Return True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return ALL scope item Records of given type - one record per scope 
	''' </summary>
	''' <param name="ScopeType">Scope Type to Read</param>
	''' <param name="ItemRecs">Return record values (list empty if no records found).</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_GetAllAvail(ByVal ScopeType As Integer, ByRef ItemRecs As List(Of dbScopeItem)) As Boolean

		Dim OK As Boolean
		Dim SQL As String
		Dim DataRow As DataRow
		Dim ScopeID As Integer, Description As String
		Try

			OK = True
			ItemRecs = New List(Of dbScopeItem)

			'Build SQL to get all master items - all boxes
			SQL = "SELECT * FROM SCOPEITEMS" &
						" WHERE (ScopeID > 0) AND (ScopeType=" & ScopeType & ")" &
						" ORDER BY ScopeID, MacNum"

			' ScopeID > 0 leaves out rows with ScopeID 0 or below.
			Using DtScopeItems As DataTable = FillDataTable("SCOPEITEMS", SQL)
				Dim NewItemRec As dbScopeItem
				Dim LastScopeID As Integer = 0
				Dim LastIndex As Integer = 0
				For Each DataRow In DtScopeItems.Rows
					ScopeID = CInt(DataRow.Item("ScopeID"))
					Description = CStr(DataRow.Item("Description"))
					' The first row of each ScopeID supplies all values. Later rows of that scope
					' are checked only on Description, and any mismatch blanks it. Example: master
					' "Lobby" and box "Front" give Description "".
					If ScopeID = LastScopeID Then
						If (ItemRecs.Count > 0) AndAlso
							 (StrComp(Description, ItemRecs(LastIndex).Description) <> 0) Then
							'Verify that ALL boxes have SAME description for the scope
							ItemRecs(LastIndex).Description = ""
						Else
							'MustCheck: Means there are records that are for Description only!
						End If
					Else
						NewItemRec = New dbScopeItem
						NewItemRec.MacNum = CStr(DataRow.Item("MacNum"))
						NewItemRec.ScopeID = ScopeID
						NewItemRec.ScopeType = CInt(DataRow.Item("ScopeType"))
						NewItemRec.Description = Description
						NewItemRec.Address1 = CStr(DataRow.Item("Address1"))
						NewItemRec.Port1 = CInt(DataRow.Item("Port1"))
						NewItemRec.Address2 = CStr(DataRow.Item("Address2"))
						NewItemRec.Port2 = CInt(DataRow.Item("Port2"))
						ItemRecs.Add(NewItemRec)
						LastScopeID = ScopeID
						LastIndex = ItemRecs.Count - 1
					End If
				Next
			End Using

			Return OK

		Catch ex As Exception
			OK = False
			Trace.WriteLine(ex.ToString())
			Return OK
		Finally
			' A False return always comes with an empty list, never partial results.
			If OK = False Then
				'Get rid of possibly "partial" data
				ItemRecs.Clear()
			End If
		End Try
	End Function


	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return ALL distinct scope item Records - master records first for each scope.
	''' </summary>
	''' <param name="ItemRecs">List of records (empty if no records)</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_GetAllDistinct(ByRef ItemRecs As List(Of dbScopeItem)) As Boolean

		Dim OK As Boolean
		Dim SQL As String
		Dim DataRow As DataRow
		Try
			OK = True
			ItemRecs = New List(Of dbScopeItem)

			'Build SQL to get all distinct records (master records first per scope)
			SQL = "SELECT DISTINCT ScopeID, ScopeType, Description, Address1, Port1, Address2, Port2, 1 AS EntryType FROM SCOPEITEMS WHERE (MacNum='" &
						FixString("00-00-00-00-00-00") & "') UNION ALL SELECT DISTINCT ScopeID, ScopeType, Description, Address1, Port1, Address2, Port2, 2 AS EntryType FROM SCOPEITEMS WHERE (MacNum <> '" &
						FixString("00-00-00-00-00-00") & "') ORDER BY ScopeID, EntryType"

			' EntryType 1 marks master rows, and the sort puts them ahead of box rows within each
			' ScopeID. UNION ALL keeps a box row identical to its master as a second entry.
			Using DtScopeItems As DataTable = FillDataTable("SCOPEITEMS", SQL)
				For Each DataRow In DtScopeItems.Rows
					Dim NewItemRec As New dbScopeItem
					' Every record gets the master MAC, so a box row becomes an extra entry with
					' the same ScopeID and its MAC is lost.
					NewItemRec.MacNum = "00-00-00-00-00-00"
					NewItemRec.ScopeID = CInt(DataRow.Item("ScopeID"))
					NewItemRec.ScopeType = CInt(DataRow.Item("ScopeType"))
					NewItemRec.Description = CStr(DataRow.Item("Description"))
					NewItemRec.Address1 = CStr(DataRow.Item("Address1"))
					NewItemRec.Port1 = CInt(DataRow.Item("Port1"))
					NewItemRec.Address2 = CStr(DataRow.Item("Address2"))
					NewItemRec.Port2 = CInt(DataRow.Item("Port2"))
					ItemRecs.Add(NewItemRec)
				Next
			End Using

			Return OK

		Catch ex As Exception
			OK = False
			Trace.WriteLine(ex.ToString())
			Return OK
		Finally
			If OK = False Then
				'Get rid of possibly "partial" data
				ItemRecs.Clear()
			End If
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return scope item Records for a single box - unique by scope ID only!
	''' A box's own record replaces the master record of the same scope.
	''' </summary>
	''' <param name="MacNum">Mac Address</param>
	''' <param name="ItemRecs">Return record values (list empty if no records found)</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_GetByBox(ByVal MacNum As String, ByRef ItemRecs As List(Of dbScopeItem)) As Boolean
		Const FN As String = "ScopeItems_GetByBox: "
		Dim OK As Boolean
		Dim SQL As String
		Dim AddThisRecord As Boolean
		Dim DataRow As DataRow
		Dim NewItemRec As dbScopeItem
		Try

			OK = True
			ItemRecs = New List(Of dbScopeItem)

			'Build SQL to get all unique records - may be duplicate scope data (repeat ScopeID)
			SQL = "SELECT S.* FROM SCOPEITEMS AS S WHERE (S.MacNum='00-00-00-00-00-00'" &
						") OR (S.MacNum='" & FixString(MacNum) & "') ORDER BY S.ScopeID, S.MacNum DESC"

			' With MacNum DESC, the box's row comes before the master row of the same scope for
			' MACs in the same dashed format, so the master row is skipped. The replace branch
			' below covers the reverse order. Example: rows (5, box) and (5, master) give one
			' record, the box's.
			Using DtScopeItems As DataTable = FillDataTable("SCOPEITEMS", SQL)
				NewItemRec = Nothing
				For Each DataRow In DtScopeItems.Rows
					AddThisRecord = True
					If Not (NewItemRec Is Nothing) Then
						' Only consecutive rows are compared, which works because rows are sorted
						' by ScopeID. A second row with the same ScopeID and MacNum is dropped.
						If DataRow.Item("ScopeID") = NewItemRec.ScopeID Then
							AddThisRecord = False
							If (NewItemRec.MacNum <> MacNum) Then
								If (DataRow.Item("MacNum") = MacNum) Then
									'In this case we definitely need to add/replace a record!
									ItemRecs.RemoveAt(ItemRecs.Count - 1)
									AddThisRecord = True
								End If
							End If
						End If
					End If
					If AddThisRecord Then
						NewItemRec = New dbScopeItem()
						NewItemRec.MacNum = CStr(DataRow.Item("MacNum"))
						NewItemRec.ScopeID = CInt(DataRow.Item("ScopeID"))
						NewItemRec.ScopeType = CInt(DataRow.Item("ScopeType"))
						NewItemRec.Description = CStr(DataRow.Item("Description"))
						NewItemRec.Address1 = CStr(DataRow.Item("Address1"))
						NewItemRec.Port1 = CInt(DataRow.Item("Port1"))
						NewItemRec.Address2 = CStr(DataRow.Item("Address2"))
						NewItemRec.Port2 = CInt(DataRow.Item("Port2"))
						ItemRecs.Add(NewItemRec)
					End If
				Next
			End Using

			Return OK

		Catch ex As Exception
			OK = False
			Trace.WriteLine(ex.ToString())
			Return False
		Finally
			If OK = False Then
				'Get rid of possibly "partial" data
				ItemRecs.Clear()
			End If
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return ALL scope item Records of given ID 
	''' </summary>
	''' <param name="ScopeID">Scope ID to Read</param>
	''' <param name="ItemRecs">Return record values (list empty if no records found)</param>
	''' <returns>True if successful</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_GetByID(ByRef ItemRecs As List(Of dbScopeItem), ByVal ScopeID As Integer) As Boolean
		Const FN As String = "ScopeItems_GetByID: "
		Dim OK As Boolean
		Dim SQL As String
		Dim DataRow As DataRow
		Try

			OK = True
			ItemRecs = New List(Of dbScopeItem)

			'Build SQL to get all data for the ScopeID
			SQL = "SELECT * FROM SCOPEITEMS" &
						" WHERE ScopeID=" & CStr(ScopeID) &
						" ORDER BY MacNum"


			Using DtScopeItems As DataTable = FillDataTable("SCOPEITEMS", SQL)
				For Each DataRow In DtScopeItems.Rows
					Dim NewItemRec As New dbScopeItem
					NewItemRec.MacNum = CStr(DataRow.Item("MacNum"))
					NewItemRec.ScopeID = CInt(DataRow.Item("ScopeID"))
					NewItemRec.ScopeType = CInt(DataRow.Item("ScopeType"))
					NewItemRec.Description = CStr(DataRow.Item("Description"))
					NewItemRec.Address1 = CStr(DataRow.Item("Address1"))
					NewItemRec.Port1 = CInt(DataRow.Item("Port1"))
					NewItemRec.Address2 = CStr(DataRow.Item("Address2"))
					NewItemRec.Port2 = CInt(DataRow.Item("Port2"))
					ItemRecs.Add(NewItemRec)
				Next
			End Using

			Return OK

		Catch ex As Exception
			OK = False
			Trace.WriteLine(ex.ToString())
			Return OK
		Finally
			If OK = False Then
				'Get rid of possibly "partial" data
				ItemRecs.Clear()
			End If
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return the next ScopeID that should be assigned to a NEW scope 
	''' </summary>
	''' <returns>New ScopeID</returns>
	''' -----------------------------------------------------------------------------
	Public Function ScopeItems_GetNextID() As Integer

		Dim Result As Integer
		Dim SQL As String
		Dim Value As Integer
		Try
			Result = 0

			SQL = "SELECT MAX(ScopeID) FROM SCOPEITEMS"
			Value = ExecuteIntQuery(SQL)

			' A result of 0 starts numbering at 1.
			If Value = 0 Then
				Result = VoipDeviceInfo.DeviceConstants.FIRST_SCOPE_ID
			ElseIf Value < Integer.MaxValue Then
				Result = Value + 1
			Else
				'Find first unused record
				Value = 0
				SQL = "SELECT ScopeID FROM SCOPEITEMS WHERE (ScopeID=" & VoipDeviceInfo.DeviceConstants.FIRST_SCOPE_ID & ")"
				Value = ExecuteIntQuery(SQL)
				' Once the top ID is Integer.MaxValue, ID 1 is reused when its lookup returns 0.
				If Value = 0 Then
					Result = VoipDeviceInfo.DeviceConstants.FIRST_SCOPE_ID
				Else
					Value = 0
					' The first ID with no successor marks the lowest gap. Example: IDs 1, 2, 3, 7
					' and MaxValue give 3, so 4 is returned.
					SQL = "SELECT A.ScopeID FROM SCOPEITEMS AS A WHERE NOT EXISTS" &
								" (SELECT B.ScopeID FROM SCOPEITEMS AS B WHERE (B.ScopeID=(A.ScopeID + 1)))" &
								" ORDER BY A.ScopeID"
					Value = ExecuteIntQuery(SQL)
					' If no usable gap is found, or an exception occurs, 0 is returned; callers
					' must treat 0 as no ID.
					If (Value >= 1) And (Value < Integer.MaxValue) Then
						Result = Value + 1
					End If
				End If
			End If

			Return Result

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return Result
		End Try

	End Function


End Class
