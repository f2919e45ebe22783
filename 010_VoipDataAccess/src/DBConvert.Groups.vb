' Copies group, group-member, group-select, hardware-setting and hybrid-input tables from the old
' database (m_HostOld) into the new one (m_HostNew) during a conversion. Each import method
' follows the same path. It reads every source row into a DataTable and opens a transaction on the
' new host. It builds an empty destination table from the new schema and copies each row that
' DoDropRow keeps, filling columns the old version lacked with defaults. It then inserts the rows
' through a command builder and commits, or rolls back on any failure. Each returns False if the
' transaction cannot start, a step fails, the commit fails or an exception is thrown.
#Region "Imports"
Imports VoipDataAccess.DataSupport.MiscSupport
#End Region

Partial Public Class DBConvert
	Implements Nortavio.Common.IProgressEvent, IDisposable

#Region "Version Constants"
	''' <summary>
	''' Oldest source database version whose HYBRIDINPUTS table has a SetSysTime column; older
	''' sources get an empty string in ImportHybridInputs.
	''' </summary>
	Private Const VERS_HYBRID_INPUTS_SYS_TIME As Integer = 230

#End Region

#Region "Conversion Support"

	''' <summary>
	''' Merges per-device GROUPS rows into one shared definition per GroupID, stored under MacNum
	''' "00-00-00-00-00-00". A device row is kept separately only where its settings differ from
	''' that definition. The method also expands each row's GroupData member string into
	''' GROUPMEMLIST rows, with ItemMac recording the device the members came from.
	''' </summary>
	Private Function ImportGroupsOLD(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean

		Dim Group As DataItems.dbGroup
		Dim GroupMem As DataItems.dbGroupMember

		' First definition seen for each GroupID, keyed by GroupID; later rows are compared
		' against it to decide whether a per-device row is needed.
		Dim Groups As Dictionary(Of String, DataItems.dbGroup)

		Dim OldSource As DataTable
		Dim NewDest As DataTable
		Dim NewMem As DataTable

		Dim DataAdapter As Data.Common.DbDataAdapter = Nothing
		Dim DataAdapterMem As Data.Common.DbDataAdapter = Nothing

		Dim RowOld As DataRow
		Dim RowNew As DataRow
		Dim RowNewMem As DataRow
		Dim CmdText As String
		Dim CmdTextMem As String
		' MacNum whose old GROUPMEMLIST rows were last deleted; because the source is ordered by
		' MacNum, each device triggers one delete.
		Dim OldMac As String = ""
		Dim MacNum As String
		Dim ErrTag As String = ""
		Dim RetVal As Boolean = True
		Dim Index As Integer
		Dim DataMap As Integer
		Dim NumMaps As Integer
		Dim Limit As Integer
		Dim GroupID As String
		Dim Priority As Integer
		Dim GroupName As String
		Dim GroupData As String
		Dim MulticastAddr As String
		Dim MulticastPort As Integer
		Dim ScopeID As Integer

		Try
			RetVal = True
			OldMac = ""
			' The ORDER BY matters: the first row met for a GroupID becomes the shared definition,
			' and OldMac relies on rows of one device being adjacent.
			CmdText = "SELECT * FROM GROUPS ORDER BY MacNum, GroupID"
			CmdTextMem = "SELECT * FROM GROUPMEMLIST"

			OldSource = m_HostOld.FillDataTable("GROUPS", CmdText, True)

			Try
				If OldSource.Rows.Count > 0 Then
					If Not m_HostNew.Transaction_Begin(ErrTag) Then
						RetVal = False
					Else
						Groups = New Dictionary(Of String, DataItems.dbGroup)
						NewDest = New DataTable("GROUPS")

						Try
							DataAdapter = m_HostNew.GetDbDataAdapter(CmdText)

							Try
								NewMem = New DataTable("GROUPMEMLIST")

								Try
									DataAdapterMem = m_HostNew.GetDbDataAdapter(CmdTextMem)

									' FillSchema gives both empty tables the destination's
									' columns, so NewRow yields rows with every column the insert
									' command expects.
									DataAdapter.FillSchema(NewDest, SchemaType.Source)
									DataAdapterMem.FillSchema(NewMem, SchemaType.Source)

									For Each RowOld In OldSource.Rows
										MacNum = CStr(RowOld("MacNum"))

										' A dropped row is not copied, but it still reaches the
										' OldMac check below, so that device's old member rows are
										' deleted too.
										If DoDropRow(RowOld, DropMacs) = False Then
											GroupID = CStr(RowOld("GroupID"))
											Priority = CInt(RowOld("Priority"))
											GroupData = CStr(RowOld("GroupData"))

											' Columns are read only from source versions that have
											' them: GroupName from 8, multicast address and port
											' from 11, ScopeID from VERS_SCOPE_VALUES; earlier
											' versions get empty strings or zero.
											If OldDBVersion >= 8 Then
												GroupName = CStr(RowOld("GroupName"))
											Else
												GroupName = ""
											End If

											If OldDBVersion >= 11 Then
												MulticastAddr = CStr(RowOld("MulticastAddr"))
												MulticastPort = CInt(RowOld("MulticastPort"))
											Else
												MulticastAddr = ""
												MulticastPort = 0
											End If

											If OldDBVersion >= VERS_SCOPE_VALUES Then
												ScopeID = CInt(RowOld("ScopeID"))
											Else
												ScopeID = 0
											End If

											' Example: devices A and B both hold group "5" with
											' priority 3. A's row creates the shared row and B's
											' identical row adds nothing. If B had priority 4, a
											' second row with MacNum B would be added. Each row is
											' compared with the shared definition, not with other
											' device rows.
											If Groups.ContainsKey(GroupID) Then
												Group = Groups(GroupID)

												If Priority <> Group.Priority _
												Or MulticastAddr <> Group.MulticastAddr _
												Or MulticastPort <> Group.MulticastPort _
												Or ScopeID <> Group.ScopeID _
												Or StrComp(GroupName, Group.GroupName) <> 0 Then
													RowNew = NewDest.NewRow
													RowNew("MacNum") = MacNum
													RowNew("GroupID") = GroupID
													RowNew("Priority") = Priority
													RowNew("GroupName") = GroupName
													RowNew("MulticastAddr") = MulticastAddr
													RowNew("MulticastPort") = MulticastPort
													RowNew("ScopeID") = ScopeID
													NewDest.Rows.Add(RowNew)
												End If
											Else
												' First sighting of this GroupID: write the shared
												' row and remember its values for comparing later
												' devices.
												RowNew = NewDest.NewRow
												RowNew("MacNum") = "00-00-00-00-00-00"
												RowNew("GroupID") = GroupID
												RowNew("Priority") = Priority
												RowNew("GroupName") = GroupName
												RowNew("MulticastAddr") = MulticastAddr
												RowNew("MulticastPort") = MulticastPort
												RowNew("ScopeID") = ScopeID
												NewDest.Rows.Add(RowNew)

												Group = New DataItems.dbGroup
												Group.MacNum = "00-00-00-00-00-00"
												Group.GroupID = GroupID
												Group.Priority = Priority
												Group.GroupName = GroupName
												Group.MulticastAddr = MulticastAddr
												Group.MulticastPort = MulticastPort
												Group.ScopeID = ScopeID
												Groups.Add(GroupID, Group)
											End If

											' Each data map with a raw value above zero becomes
											' one member row under the shared MAC, with DataIndex
											' as its position. Example: maps 0, 7, 0 give a single
											' row with DataIndex 1 and DataMap 7.
											If DataItems.dbGroupMember.DataStringHasMembers(GroupData) Then
												GroupMem = New DataItems.dbGroupMember

												' A member string that fails to parse marks the
												' whole import as failed, yet the loop carries on;
												' the transaction is rolled back after the loop.
												If Not GroupMem.SetMemberData(GroupData) Then
													RetVal = False
												Else
													NumMaps = GroupMem.NumDataMaps

													If NumMaps > 0 Then
														For Index = 0 To NumMaps - 1
															Limit = GroupMem.GetRawDataMap(Index)

															If Limit > 0 Then
																RowNewMem = NewMem.NewRow
																RowNewMem("MacNum") = "00-00-00-00-00-00"
																RowNewMem("ItemMac") = MacNum
																RowNewMem("GroupID") = GroupID
																RowNewMem("DataIndex") = Index
																RowNewMem("DataMap") = Limit
																NewMem.Rows.Add(RowNewMem)
															End If
														Next Index
													End If
												End If
											End If
										End If

										' Runs once per device, whether or not its rows were
										' dropped. Sources from version 11 on have their
										' GROUPMEMLIST rows for this ItemMac deleted. The delete
										' runs on the old host, so rolling back the new host's
										' transaction does not undo it.
										If OldMac <> MacNum Then
											If OldDBVersion >= 11 Then
												CmdText = "DELETE FROM GROUPMEMLIST WHERE (ItemMac='" & FixString(MacNum) & "')"
												m_HostOld.PerformCommand(CmdText)
											End If

											OldMac = MacNum
										End If
									Next RowOld

									' The insert command is generated from the adapter's SELECT,
									' and PerformUpdate writes the added rows within the open
									' transaction.
									If NewDest.Rows.Count > 0 Then
										Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapter)
											DataAdapter.InsertCommand = CmdBldr.GetInsertCommand()
											m_HostNew.PerformUpdate(DataAdapter, NewDest)
										End Using
									End If

									If NewMem.Rows.Count > 0 Then
										Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapterMem)
											DataAdapterMem.InsertCommand = CmdBldr.GetInsertCommand()
											m_HostNew.PerformUpdate(DataAdapterMem, NewMem)
										End Using
									End If
								Finally
									' The nested Finally blocks release adapters and tables in
									' reverse order of creation, even when an exception continues
									' on to the outer Catch.
									If DataAdapterMem IsNot Nothing Then
										DataAdapterMem.Dispose()
										DataAdapterMem = Nothing
									End If
								End Try
							Finally
								If NewMem IsNot Nothing Then
									NewMem.Dispose()
									NewMem = Nothing
								End If
							End Try
						Finally
							If DataAdapter IsNot Nothing Then
								DataAdapter.Dispose()
								DataAdapter = Nothing
							End If
							If NewDest IsNot Nothing Then
								NewDest.Dispose()
								NewDest = Nothing
							End If
						End Try

						' The commit is attempted only when every step succeeded, and its own
						' result becomes the return value.
						If RetVal Then
							RetVal = m_HostNew.Transaction_Commit()
						Else
							m_HostNew.Transaction_Rollback()
						End If

						Groups.Clear()
					End If
				End If
			Finally
				If OldSource IsNot Nothing Then
					OldSource.Dispose()
					OldSource = Nothing
				End If
			End Try


			Return RetVal
		Catch ex As Exception
			' Any exception, including one from reading the old source, rolls back the new host,
			' is traced, and reports failure.
			m_HostNew.Transaction_Rollback(ErrTag)
			Trace.WriteLine(ex.ToString)

			Return False
		End Try
	End Function

	''' <summary>
	''' Expands each old GROUPMEMLIST row's GroupData into one row per data map with a value above
	''' zero. MacNum, ItemMac and GroupID are kept from the source row, and DataIndex is the map
	''' position.
	''' </summary>
	Private Function ImportGroupMemListOLD(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean

		Dim GroupMem As DataItems.dbGroupMember

		Dim OldSource As DataTable
		Dim NewDest As DataTable

		Dim DataAdapter As Data.Common.DbDataAdapter = Nothing

		Dim RowOld As DataRow
		Dim RowNew As DataRow
		Dim CmdText As String
		Dim ErrTag As String = ""
		Dim RetVal As Boolean = True
		Dim Index As Integer
		Dim Limit As Integer
		Dim NumMaps As Integer
		Dim GroupData As String
		' Starts False and is set once any member row is added.
		Dim AddedGroupMember As Boolean

		Try
			RetVal = True
			CmdText = "SELECT * FROM GROUPMEMLIST ORDER BY MacNum, ItemMac, GroupID"
			OldSource = m_HostOld.FillDataTable("GROUPMEMLIST", CmdText, True)

			Try
				If OldSource.Rows.Count > 0 Then
					If Not m_HostNew.Transaction_Begin(ErrTag) Then
						RetVal = False
					Else
						NewDest = New DataTable("GROUPMEMLIST")

						Try
							DataAdapter = m_HostNew.GetDbDataAdapter(CmdText)

							Try
								DataAdapter.FillSchema(NewDest, SchemaType.Source)

								For Each RowOld In OldSource.Rows
									If DoDropRow(RowOld, DropMacs) = False Then
										GroupData = CStr(RowOld("GroupData"))

										GroupMem = New DataItems.dbGroupMember

										' A parse failure marks the import as failed but later
										' rows are still processed; the transaction is rolled back
										' at the end.
										If Not GroupMem.SetMemberData(GroupData) Then
											RetVal = False
										Else
											NumMaps = GroupMem.NumDataMaps

											If NumMaps > 0 Then
												For Index = 0 To NumMaps - 1
													Limit = GroupMem.GetRawDataMap(Index)

													If Limit > 0 Then
														RowNew = NewDest.NewRow
														RowNew("MacNum") = RowOld("MacNum")
														RowNew("ItemMac") = RowOld("ItemMac")
														RowNew("GroupID") = RowOld("GroupID")
														RowNew("DataIndex") = Index
														RowNew("DataMap") = Limit
														NewDest.Rows.Add(RowNew)
														AddedGroupMember = True
													End If
												Next Index
											End If
										End If
									End If
								Next RowOld

								' Inserts happen only when at least one member row was produced;
								' otherwise the empty transaction is simply committed.
								If NewDest.Rows.Count > 0 And AddedGroupMember Then
									Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapter)
										DataAdapter.InsertCommand = CmdBldr.GetInsertCommand()
										m_HostNew.PerformUpdate(DataAdapter, NewDest)
									End Using
								End If
							Finally
								If DataAdapter IsNot Nothing Then
									DataAdapter.Dispose()
									DataAdapter = Nothing
								End If
							End Try
						Finally
							If NewDest IsNot Nothing Then
								NewDest.Dispose()
								NewDest = Nothing
							End If
						End Try

						If RetVal Then
							RetVal = m_HostNew.Transaction_Commit()
						Else
							m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			Finally
				If OldSource IsNot Nothing Then
					OldSource.Dispose()
					OldSource = Nothing
				End If
			End Try

			Return RetVal
		Catch ex As Exception
			m_HostNew.Transaction_Rollback(ErrTag)
			Trace.WriteLine(ex.ToString)

			Return False
		End Try
	End Function

	''' <summary>
	''' Copies GROUPSELECT rows for devices that are not dropped. Sources from version 144 on supply
	''' BaseIndex; older ones have no such column and get 0.
	''' </summary>
	Private Function ImportGroupSelect(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean

		Dim OldSource As DataTable
		Dim NewDest As DataTable

		Dim DataAdapter As Data.Common.DbDataAdapter = Nothing

		Dim RowOld As DataRow
		Dim RowNew As DataRow
		Dim CmdText As String
		Dim ErrTag As String = ""
		Dim RetVal As Boolean = True

		Try
			RetVal = True

			' The same text later builds the new host's adapter, whose SELECT * yields the full
			' new schema whichever ORDER BY is used.
			If OldDBVersion >= 144 Then
				CmdText = "SELECT * FROM GROUPSELECT ORDER BY MacNum, BaseIndex, InputNum"
			Else
				CmdText = "SELECT * FROM GROUPSELECT ORDER BY MacNum, InputNum"
			End If

			OldSource = m_HostOld.FillDataTable("GROUPSELECT", CmdText, True)

			Try
				If OldSource.Rows.Count > 0 Then
					If Not m_HostNew.Transaction_Begin(ErrTag) Then
						RetVal = False
					Else
						NewDest = New DataTable("GROUPSELECT")

						Try
							DataAdapter = m_HostNew.GetDbDataAdapter(CmdText)

							Try
								DataAdapter.FillSchema(NewDest, SchemaType.Source)

								For Each RowOld In OldSource.Rows
									If DoDropRow(RowOld, DropMacs) = False Then
										RowNew = NewDest.NewRow
										RowNew("MacNum") = RowOld("MacNum")

										If OldDBVersion >= 144 Then
											RowNew("BaseIndex") = RowOld("BaseIndex")
										Else
											' Sources older than 144 have no BaseIndex, so every
											' input lands at base 0.
											RowNew("BaseIndex") = 0
										End If

										RowNew("InputNum") = RowOld("InputNum")
										RowNew("GroupID") = RowOld("GroupID")
										NewDest.Rows.Add(RowNew)
									End If
								Next RowOld

								If NewDest.Rows.Count > 0 Then
									Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapter)
										DataAdapter.InsertCommand = CmdBldr.GetInsertCommand()
										m_HostNew.PerformUpdate(DataAdapter, NewDest)
									End Using
								End If
							Finally
								If DataAdapter IsNot Nothing Then
									DataAdapter.Dispose()
									DataAdapter = Nothing
								End If
							End Try
						Finally
							If NewDest IsNot Nothing Then
								NewDest.Dispose()
								NewDest = Nothing
							End If
						End Try

						If RetVal Then
							RetVal = m_HostNew.Transaction_Commit()
						Else
							m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			Finally
				If OldSource IsNot Nothing Then
					OldSource.Dispose()
					OldSource = Nothing
				End If
			End Try

			Return RetVal
		Catch ex As Exception
			m_HostNew.Transaction_Rollback(ErrTag)
			Trace.WriteLine(ex.ToString)

			Return False
		End Try
	End Function

	''' <summary>
	''' Copies HWSETTINGS rows, ordered by MacNum, for devices that are not dropped. Paging and
	''' timeout columns come across as they are, while MusicVolume and AlertVolume are read only
	''' from version 207 on and set to zero before that.
	''' </summary>
	Private Function ImportHWSettings(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
		Dim OldSource As DataTable
		Dim NewDest As DataTable

		Dim DataAdapter As Data.Common.DbDataAdapter = Nothing

		Dim RowOld As DataRow
		Dim RowNew As DataRow
		Dim CmdText As String
		Dim ErrTag As String = ""
		Dim RetVal As Boolean = True

		Try
			RetVal = True
			CmdText = "SELECT * FROM HWSETTINGS ORDER BY MacNum"
			OldSource = m_HostOld.FillDataTable("HWSETTINGS", CmdText, True)

			Try
				If OldSource.Rows.Count > 0 Then
					If Not m_HostNew.Transaction_Begin(ErrTag) Then
						RetVal = False
					Else
						NewDest = New DataTable("HWSETTINGS")

						Try
							DataAdapter = m_HostNew.GetDbDataAdapter(CmdText)

							Try
								DataAdapter.FillSchema(NewDest, SchemaType.Source)

								For Each RowOld In OldSource.Rows
									If DoDropRow(RowOld, DropMacs) = False Then
										RowNew = NewDest.NewRow
										RowNew("MacNum") = RowOld("MacNum")
										RowNew("PageSource") = RowOld("PageSource")
										RowNew("PageDest") = RowOld("PageDest")
										RowNew("AbsoluteTimeout") = RowOld("AbsoluteTimeout")
										RowNew("SilenceTimeout") = RowOld("SilenceTimeout")

										If OldDBVersion >= 207 Then
											RowNew("MusicVolume") = RowOld("MusicVolume")
											RowNew("AlertVolume") = RowOld("AlertVolume")
										Else
											RowNew("MusicVolume") = 0
											RowNew("AlertVolume") = 0
										End If

										NewDest.Rows.Add(RowNew)
									End If
								Next RowOld

								If NewDest.Rows.Count > 0 Then
									Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapter)
										DataAdapter.InsertCommand = CmdBldr.GetInsertCommand()
										m_HostNew.PerformUpdate(DataAdapter, NewDest)
									End Using
								End If
							Finally
								If DataAdapter IsNot Nothing Then
									DataAdapter.Dispose()
									DataAdapter = Nothing
								End If
							End Try
						Finally
							If NewDest IsNot Nothing Then
								NewDest.Dispose()
								NewDest = Nothing
							End If
						End Try

						If RetVal Then
							RetVal = m_HostNew.Transaction_Commit()
						Else
							m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			Finally
				If OldSource IsNot Nothing Then
					OldSource.Dispose()
					OldSource = Nothing
				End If
			End Try

			Return RetVal
		Catch ex As Exception
			m_HostNew.Transaction_Rollback(ErrTag)
			Trace.WriteLine(ex.ToString)

			Return False
		End Try

	End Function

	''' <summary>
	''' Copies HYBRIDINPUTS rows for devices that are not dropped. GroupID and RelayNum are read
	''' from version 83 on, and SetSysTime from VERS_HYBRID_INPUTS_SYS_TIME on. Older sources get an
	''' empty GroupID, relay 0 and an empty SetSysTime.
	''' </summary>
	Private Function ImportHybridInputs(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean

		Dim OldSource As DataTable
		Dim NewDest As DataTable

		Dim DataAdapter As Data.Common.DbDataAdapter = Nothing

		Dim RowOld As DataRow
		Dim RowNew As DataRow
		Dim CmdText As String
		Dim ErrTag As String = ""
		Dim RetVal As Boolean = True

		Try
			RetVal = True
			CmdText = "SELECT * FROM HYBRIDINPUTS ORDER BY MacNum, InputNum"
			OldSource = m_HostOld.FillDataTable("HYBRIDINPUTS", CmdText, True)

			Try
				If OldSource.Rows.Count > 0 Then
					If Not m_HostNew.Transaction_Begin(ErrTag) Then
						RetVal = False
					Else
						NewDest = New DataTable("HYBRIDINPUTS")

						Try
							DataAdapter = m_HostNew.GetDbDataAdapter(CmdText)

							Try
								DataAdapter.FillSchema(NewDest, SchemaType.Source)

								For Each RowOld In OldSource.Rows
									If DoDropRow(RowOld, DropMacs) = False Then
										RowNew = NewDest.NewRow
										RowNew("MacNum") = RowOld("MacNum")
										RowNew("InputNum") = RowOld("InputNum")
										RowNew("InputFunction") = RowOld("InputFunction")

										' Inputs from sources before version 83 are left unlinked
										' to any group or relay.
										If OldDBVersion >= 83 Then
											RowNew("GroupID") = RowOld("GroupID")
											RowNew("RelayNum") = RowOld("RelayNum")
										Else
											RowNew("GroupID") = ""
											RowNew("RelayNum") = 0
										End If
										If OldDBVersion >= VERS_HYBRID_INPUTS_SYS_TIME Then
											RowNew("SetSysTime") = RowOld("SetSysTime")
										Else
											RowNew("SetSysTime") = ""
										End If

										NewDest.Rows.Add(RowNew)
									End If
								Next RowOld

								If NewDest.Rows.Count > 0 Then
									Using CmdBldr = m_HostNew.GetDbCommandBuilder(DataAdapter)
										DataAdapter.InsertCommand = CmdBldr.GetInsertCommand()
										m_HostNew.PerformUpdate(DataAdapter, NewDest)
									End Using
								End If
							Finally
								If DataAdapter IsNot Nothing Then
									DataAdapter.Dispose()
									DataAdapter = Nothing
								End If
							End Try
						Finally
							If NewDest IsNot Nothing Then
								NewDest.Dispose()
								NewDest = Nothing
							End If
						End Try

						' The commit is attempted only when every step succeeded, and its own
						' result becomes the return value.
						If RetVal Then
							RetVal = m_HostNew.Transaction_Commit()
						Else
							m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			Finally
				If OldSource IsNot Nothing Then
					OldSource.Dispose()
					OldSource = Nothing
				End If
			End Try

			Return RetVal
		Catch ex As Exception
			m_HostNew.Transaction_Rollback(ErrTag)
			Trace.WriteLine(ex.ToString)

			Return False
		End Try
	End Function

#End Region

End Class
