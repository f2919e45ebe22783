' Handles the copy-settings dialog's buttons and list events, and builds its pick lists. The user
' ticks settings in clbFrom and destination rows in lv1. cmdCopy_Click checks those picks and may
' ask for the web password. It then starts CopySettings on a background delegate, with
' CopyComplete as the callback. FillDestListForChannel loads lv1 from the channel, box, feature
' and device-type tables, then calls FillAvailDevTypes, which, like FillGenericMultiSelect, fills
' cboMultiSelect and sets m_MultiColumn for ToggleMultiChecks to match against. While m_AreCopying
' is set, most handlers ignore input or undo check changes, so the chosen items stay fixed during
' a copy.
Option Explicit On
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipShell
Imports Nortavio.LogWriters

Partial Friend Class frmCopySettings
	Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region

#Region "Private Methods"

#Region "Event Handlers"

	''' <summary>
	''' Checks the picks, resets the result column and starts the background copy; every error here
	''' is only traced, never shown.
	''' </summary>
	Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
		Try
			' A second click while a copy runs is ignored, so this handler never starts a second
			' background copy on top of a running one.
			If m_AreCopying Then Return

			'clear out prior results
			Try
				' Each row's result cell goes back to plain text, normal color and empty, so an
				' earlier run's results never mix with the new ones; EndUpdate sits in Finally so
				' the list repaints even if the reset throws.
				With lv1
					.BeginUpdate()
					Dim fontVal As Font = New Font(.Font, FontStyle.Regular)
					For Each item As ListViewItem In .Items
						item.SubItems(ResultCol).ForeColor = SystemColors.WindowText
						item.SubItems(ResultCol).Font = fontVal
						item.SubItems(ResultCol).Text = String.Empty
					Next
				End With
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				lv1.EndUpdate()
			End Try

			' Each check below runs only while blnOkToRun is still True, so the user sees at most
			' one message per click.
			Dim blnOkToRun As Boolean = True

			Dim iVals As New HashSet(Of DeviceEnums.ItemsToCopy)

			'confirm that something is selected in the list to copy to
			If blnOkToRun AndAlso lv1.CheckedItems.Count = 0 Then
				blnOkToRun = False
				MsgBox("No " & m_ItemDesc & " have been selected to copy the settings to.", MsgBoxStyle.Exclamation, "Selections Required")
			End If

			'confirm that something is selected in the things to copy
			If blnOkToRun AndAlso clbFrom.CheckedItems.Count = 0 Then
				blnOkToRun = False
				MsgBox("No settings have been selected to be included in the copy.", MsgBoxStyle.Exclamation, "Desired Settings Required")
			End If

			' The numeric ItemVal of each ticked setting goes into iVals; the HashSet drops
			' duplicates, and this same set is later handed to the worker.
			If blnOkToRun AndAlso clbFrom.CheckedItems.Count > 0 Then
				Dim idxBegin As Integer = 0
				Dim idxEnd As Integer = clbFrom.CheckedItems.Count - 1
				Dim i As Integer
				Dim iVal As Integer
				For i = idxBegin To idxEnd
					iVal = DirectCast(clbFrom.CheckedItems(i), clsItemForList).ItemVal
					iVals.Add(iVal)
				Next

				'check if trying to copy from both the perms at the same time
				'this is not allowed, because one will get overwritten by the other
				If iVals.Contains(DeviceEnums.ItemsToCopy.ChnlSourcePermissions) And iVals.Contains(DeviceEnums.ItemsToCopy.ChnlDestPermissions) Then
					blnOkToRun = False
					MsgBox("Source and Destination Permissions cannot be copied at the same time.", MsgBoxStyle.Exclamation, "Invalid Selections")
				End If
			End If

			' Copying the stored web password hash needs the user to type the password again
			' first; ConfirmWebPassHash shows its own messages, so none is shown here.
			If blnOkToRun AndAlso iVals.Contains(ItemsToCopy.WebPassHash) Then
				If Not ConfirmWebPassHash() Then
					blnOkToRun = False
				End If
			End If

			'ok to run, so run the copy in another thread
			If blnOkToRun Then
				' SetEnvironmentStart runs before the worker starts; if building the destinations
				' or starting the delegate throws, the Catch below calls SetEnvironmentStop to
				' undo it and reports the failure in the message area.
				SetEnvironmentStart()

				Try
					' The destination list is built here on the UI thread, before BeginInvoke, and
					' is passed as an argument together with iVals. CopySettings then runs on a
					' thread-pool thread with these two values; CopyComplete is the async callback
					' and the state object is Nothing.
					Dim destVals As List(Of CopyDestItem) = GetDestItems()

					copyDeleg = AddressOf CopySettings
					copyDeleg.BeginInvoke(iVals, destVals, AddressOf CopyComplete, Nothing)

				Catch ex As Exception
					UpdateMsgText("The requested settings could not be copied at this time.", FAIL_COLOR)
					SetEnvironmentStop()
					Trace.WriteLine(ex.ToString)

				End Try
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the typed password hashes to the stored hash for box m_MacNum, or
	''' when m_WebPassConfirmed shows this was already confirmed on this form, so a confirmed user
	''' is not asked again. The prompt repeats until the hash matches or the user cancels the dialog
	''' or the retry message. blnCopyFailed marks the cases that already showed a message; any other
	''' False result, such as a failed lookup or an exception, gets the general message in Finally.
	''' </summary>
	Private Function ConfirmWebPassHash() As Boolean
		Dim blnOkToRun As Boolean = False
		Dim blnFinished As Boolean = False
		Dim blnCopyFailed As Boolean = False

		Dim webInfo As dbWebInterface = Nothing
		Try
			If m_WebPassConfirmed Then
				blnOkToRun = True
			Else
				If dbAccess.WebInterface_GetItem(m_MacNum, webInfo) Then
					If String.IsNullOrWhiteSpace(webInfo.WebPassHash) Then
						blnCopyFailed = True
						MsgBox("Web Password is not defined.  Copy cannot continue.", MsgBoxStyle.Exclamation, "Invalid Password")

					Else
						Do While Not blnFinished
							Using dlg As New frmPasswordConfirm
								dlg.MaxLength = 19
								dlg.MessageString = "Please confirm the Web Password that will be copied."
								If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
									blnFinished = True
									blnCopyFailed = True
								Else
									'check if hash the same as item
									If StrComp(DataHelper.BuildWebPassHash(dlg.EnteredPasswd), webInfo.WebPassHash, CompareMethod.Binary) = 0 Then
										blnFinished = True
										blnOkToRun = True
										m_WebPassConfirmed = True
									Else
										' Only OK on this message loops back to the password
										' dialog; Cancel ends the loop as a failure the user has
										' already been told about.
										If MsgBox("Invalid Web Password.  Please try again.", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Invalid Password") <> MsgBoxResult.Ok Then
											blnFinished = True
											blnCopyFailed = True
										End If
									End If
								End If
							End Using
						Loop
					End If
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' Skipped when the user has already seen a specific reason, so one failure never shows
			' two messages.
			If Not blnOkToRun And Not blnCopyFailed Then
				MsgBox("The Web Password could not be confirmed.", MsgBoxStyle.Exclamation, "Copy Failed")
			End If
		End Try
		Return blnOkToRun
	End Function

	''' <summary>
	''' Closing is allowed when no copy is running, or once m_CopyComplete is set after a copy;
	''' while a copy is running the click does nothing.
	''' </summary>
	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try
			If Not m_AreCopying Or m_CopyComplete Then
				Me.Close()
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Only calls SetEnvironmentNormal; an error is traced, not shown.
	''' </summary>
	Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
		Try
			SetEnvironmentNormal()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Ticks every setting except source channel settings, both permission kinds and the web
	''' password hash, which must be ticked one at a time. Existing ticks are kept, since this only
	''' checks and never unchecks, and nothing changes while a copy runs.
	''' </summary>
	Private Sub cmdFromAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFromAll.Click
		Try
			'check all enabled in listbox...
			If Not m_AreCopying AndAlso clbFrom.Items.Count > 0 Then
				Dim iEnd As Integer = clbFrom.Items.Count - 1
				Dim i As Integer
				Dim iVal As Integer
				For i = 0 To iEnd
					iVal = DirectCast(clbFrom.Items(i), clsItemForList).ItemVal
					Select Case iVal
						Case ItemsToCopy.ChnlSourceSettings, ItemsToCopy.ChnlDestPermissions, ItemsToCopy.ChnlSourcePermissions, ItemsToCopy.WebPassHash
							'do nothing
						Case Else
							clbFrom.SetItemCheckState(i, CheckState.Checked)
					End Select
				Next
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Unlike cmdFromAll_Click, this clears every entry, including the ones that button skips.
	''' </summary>
	Private Sub cmdFromNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFromNone.Click
		Try
			'uncheck all enabled in listbox...
			If Not m_AreCopying AndAlso clbFrom.Items.Count > 0 Then
				Dim iEnd As Integer = clbFrom.Items.Count - 1
				Dim i As Integer
				For i = 0 To iEnd
					clbFrom.SetItemCheckState(i, CheckState.Unchecked)
				Next
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	''' <summary>
	''' Both To buttons hand off to ToggleMultiChecks, True to check and False to uncheck the rows
	''' picked by cboMultiSelect.
	''' </summary>
	Private Sub cmdToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToAll.Click
		Try
			ToggleMultiChecks(True)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdToNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToNone.Click
		Try
			ToggleMultiChecks(False)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	''' <summary>
	''' Sets lv1 rows to NewState. An entry with ItemVal -1 (the first "All" entry both fill
	''' functions add), or no selection, affects every row. Any other entry affects only rows whose
	''' text in column m_MultiColumn equals the entry's description, ignoring case; for example,
	''' picking a device type description checks just the rows showing that text in the type column.
	''' Matching never uses ItemVal, so entries sharing one value are told apart by their text. Rows
	''' already in NewState are skipped.
	''' </summary>
	Private Sub ToggleMultiChecks(ByVal NewState As Boolean)
		Dim ItemText As String
		Dim ItemVal As Integer
		Dim blnOkToRun As Boolean

		Dim compText As String
		Try
			If Not m_AreCopying Then
				If cboMultiSelect.SelectedIndex >= 0 Then
					ItemText = DirectCast(cboMultiSelect.SelectedItem, clsItemForList).ItemDesc
					ItemVal = DirectCast(cboMultiSelect.SelectedItem, clsItemForList).ItemVal
				Else
					ItemText = String.Empty
					ItemVal = -1
				End If

				lv1.BeginUpdate()
				' blnOkToRun records that BeginUpdate ran, so Finally calls EndUpdate only then;
				' while a copy runs neither is called.
				blnOkToRun = True
				'should be only one...this will get the last one if more than one.
				Dim firstVisible As ListViewItem = Nothing
				For Each lvItem As ListViewItem In lv1.Items
					If lvItem.Checked <> NewState Then
						If ItemVal = -1 Then
							'all selected, so just do it
							lvItem.Checked = NewState
						Else
							' A blank description, or an m_MultiColumn outside this row's
							' sub-items, leaves the row unmatched instead of raising an index
							' error.
							If String.IsNullOrWhiteSpace(ItemText) = False AndAlso _
							 (m_MultiColumn >= 0 And m_MultiColumn < lvItem.SubItems.Count) Then
								'need to do a check on text
								compText = lvItem.SubItems(m_MultiColumn).Text
								If StrComp(ItemText, compText, CompareMethod.Text) = 0 Then
									lvItem.Checked = NewState
									firstVisible = lvItem
								End If
							End If
						End If
					End If
				Next
				' Scrolling happens only after a text match; the All case leaves the view where it
				' is.
				If firstVisible IsNot Nothing Then
					firstVisible.EnsureVisible()
				End If

			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		Finally
			If blnOkToRun Then lv1.EndUpdate()
		End Try
	End Sub

	''' <summary>
	''' Only sets m_StopPressed and disables the button so it cannot be pressed twice; nothing here
	''' halts the copy itself.
	''' </summary>
	Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
		Try
			m_StopPressed = True
			Me.cmdStop.Enabled = False

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())

		End Try
	End Sub

	''' <summary>
	''' While a copy runs, any tick change is cancelled by putting back the current value.
	''' Otherwise, ticking either permission setting unchecks the entry whose index is stored for
	''' that case (m_DestPermIndex or m_SrcPermIndex), skipped when the index is negative. That
	''' SetItemCheckState call raises this event again with Unchecked, which passes through with no
	''' further action.
	''' </summary>
	Private Sub clbFrom_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbFrom.ItemCheck
		Try
			If m_AreCopying Then
				'do not allow check state change
				e.NewValue = e.CurrentValue
				Return
			ElseIf e.NewValue = CheckState.Checked Then
				Select Case DirectCast(clbFrom.Items(e.Index), clsItemForList).ItemVal
					Case DeviceEnums.ItemsToCopy.ChnlDestPermissions
						If m_DestPermIndex >= 0 Then
							clbFrom.SetItemCheckState(m_DestPermIndex, CheckState.Unchecked)
						End If

					Case DeviceEnums.ItemsToCopy.ChnlSourcePermissions
						If m_SrcPermIndex >= 0 Then
							clbFrom.SetItemCheckState(m_SrcPermIndex, CheckState.Unchecked)
						End If

				End Select
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
		'sort if...
		Try
			If Not m_AreCopying Or m_CopyComplete Then
				'not copying, or is copying and complete
				If IPCol > 0 And e.Column = IPCol Then
					m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)

				ElseIf ItemCol > 0 And e.Column = ItemCol Then
					m_ListSorter.SortOnColumnClick(lv1, e.Column, True, True)

				Else
					m_ListSorter.SortOnColumnClick(lv1, e.Column)

				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	''' <summary>
	''' Ticks in lv1 are frozen during a copy only while lv1 is enabled; when the list is disabled
	''' the new value is left alone.
	''' </summary>
	Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
		Try
			If m_AreCopying And lv1.Enabled Then
				'do not allow check state change
				e.NewValue = e.CurrentValue

			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

#End Region

	''' <summary>
	''' Returns True when both device types are non-negative and either equal or in the same input
	''' family, with positive IDs from DeviceInfo.GetInputFamilyID. For example, two different types
	''' that both map to family 3 may copy, while a type mapping to 0 or below never matches a
	''' different type. Negative types, and an exception, leave the default False.
	''' </summary>
	Private Function AllowInputCopy(ByVal DevType1 As Integer, ByVal DevType2 As Integer) As Boolean
		Dim blnOkToCopy As Boolean
		Try
			If DevType1 >= 0 And DevType2 >= 0 Then
				If DevType1 = DevType2 Then
					blnOkToCopy = True
				Else
					Dim fam1 As Integer = DeviceInfo.GetInputFamilyID(DevType1)
					Dim fam2 As Integer = DeviceInfo.GetInputFamilyID(DevType2)

					If fam1 > 0 And fam2 > 0 Then
						If fam1 = fam2 Then
							blnOkToCopy = True
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		End Try
		Return blnOkToCopy
	End Function

	''' <summary>
	''' Builds "mac;base;value"; for example, ItemMac "M1", ItemBase 2 and ItemValue 7 give
	''' "M1;2;7". An empty mac or a negative number gives an empty string, which marks the key as
	''' invalid.
	''' </summary>
	Private Function BuildBaseItemKey(ByVal ItemMac As String, _
	 ByVal ItemBase As Integer, ByVal ItemValue As Integer) As String
		Dim strKey As String
		Try
			strKey = ""
			If Len(ItemMac) > 0 And ItemBase >= 0 And ItemValue >= 0 Then
				strKey = ItemMac & ";" & CStr(ItemBase) & ";" & CStr(ItemValue)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			strKey = ""

		End Try
		Return strKey
	End Function

	''' <summary>
	''' Same format without the base part: "M1" and channel 12 give "M1;12". FillDestListForChannel
	''' stores this as each ListViewItem.Name and counts an empty result as failure.
	''' </summary>
	Private Function BuildItemKey(ByVal ItemMac As String, ByVal ItemValue As Integer) As String
		Dim strKey As String
		Try
			strKey = ""
			If Len(ItemMac) > 0 And ItemValue >= 0 Then
				strKey = ItemMac & ";" & CStr(ItemValue)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			strKey = ""

		End Try
		Return strKey
	End Function

	''' <summary>
	''' Rebuilds cboMultiSelect for matching by device type. The first entry is "All Devices" with
	''' value -1, then one entry per type from DevTypes_GetAll that is in AvailTypes, in database
	''' order. m_MultiColumn points at TypeDescCol, so ToggleMultiChecks compares these descriptions
	''' with each row's type column. With SelectCurrent, the entry matching both m_DevType and
	''' m_OneWayFlag is preselected; otherwise, or with no match, All stays selected. A null or
	''' empty AvailTypes leaves only All, and a failed database read returns False.
	''' </summary>
	Private Function FillAvailDevTypes(ByVal AvailTypes As HashSet(Of Integer), ByVal SelectCurrent As Boolean) As Boolean
		Dim blnSuccess As Boolean
		Dim i As Integer

		Dim iFeat As Integer
		Dim iEnd As Integer
		Dim strDesc As String
		Dim iNum As Integer
		Dim strItemDesc As String
		Dim blnOneWayMode As Boolean
		Dim oneWayMode As OneWayModes
		Dim selItem As Integer

		Dim devlist As List(Of dbDevType) = Nothing
		Try
			blnSuccess = True
			selItem = 0
			m_MultiColumn = TypeDescCol
			With cboMultiSelect
				.BeginUpdate()
				.Items.Clear()
				.Items.Add(New clsItemForList(-1, "All Devices"))

				If (AvailTypes IsNot Nothing) AndAlso AvailTypes.Count > 0 Then
					If dbAccess.DevTypes_GetAll(devlist) = False Then
						blnSuccess = False

					ElseIf devlist.Count > 0 Then
						For i = 0 To devlist.Count - 1
							iNum = devlist(i).DevType
							oneWayMode = DEVINFO(iNum).OneWayMode
							If AvailTypes.Contains(iNum) Then
								strDesc = devlist(i).Description
								If oneWayMode = OneWayModes.Dual And _
								 DEVINFO.SupportsOneWayGlobal(iNum) Then
									' A Dual device using the global one-way flag gets two entries: pass 1 is the
									' normal type and pass 2 is the one-way variant. FixedOW
									' types always produce one one-way entry.
									iEnd = 2
								Else
									iEnd = 1
								End If
								'need to handle both settings if supports one-way selection capability
								'also, must apply one-way to input family members
								For iFeat = 1 To iEnd
									' Dual types mark only the second pass as one-way, FixedOW
									' marks every pass, and every other mode marks none;
									' BuildDevTypeDesc then builds the entry text from that flag.
									Select Case oneWayMode
										Case OneWayModes.Dual
											blnOneWayMode = (iFeat = 2)

										Case OneWayModes.FixedOW
											blnOneWayMode = True

										Case Else
											blnOneWayMode = False

									End Select
									strItemDesc = DEVINFO.BuildDevTypeDesc(strDesc, iNum, blnOneWayMode)

									.Items.Add(New clsItemForList(iNum, strItemDesc))
									' Both entries of a Dual type carry the same value iNum, so
									' the one-way flag decides which one is selected; a later
									' match overwrites an earlier one.
									If SelectCurrent AndAlso (iNum = m_DevType And _
									  blnOneWayMode = m_OneWayFlag) Then
										selItem = .Items.Count - 1
									End If
								Next

							End If
						Next i
					End If
				End If
				.SelectedIndex = selItem
			End With

			Return blnSuccess

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		Finally
			' EndUpdate runs in Finally to pair with BeginUpdate even when the fill throws.
			cboMultiSelect.EndUpdate()
		End Try
	End Function

	''' <summary>
	''' Fills cboMultiSelect for matching on any column. m_MultiColumn becomes CompareColumn, and
	''' the first entry is AllDescription (or "All Items" when blank) with value -1. The rest are
	''' the non-blank AvailValues, which is sorted in place, so the caller's list order changes.
	''' Each value is its index in the sorted list, so skipped blanks leave gaps: {"B", "", "A"}
	''' sorts to {"", "A", "B"}, giving A=1 and B=2. ValueToSelect "b" matches B, ignoring case, and
	''' selects combo index 2; with no match, index 0 stays selected.
	''' </summary>
	Private Function FillGenericMultiSelect(ByVal CompareColumn As Integer, _
	  ByVal AllDescription As String, ByVal AvailValues As List(Of String), ByVal ValueToSelect As String) As Boolean
		Try
			Dim blnSuccess As Boolean = True
			Dim selItem As Integer = 0
			m_MultiColumn = CompareColumn
			If String.IsNullOrWhiteSpace(AllDescription) Then AllDescription = "All Items"

			With cboMultiSelect
				.BeginUpdate()
				.Items.Clear()
				.Items.Add(New clsItemForList(-1, AllDescription))

				If AvailValues IsNot Nothing AndAlso AvailValues.Count > 0 Then
					AvailValues.Sort()
					Dim description As String
					Dim idx As Integer
					For idx = 0 To AvailValues.Count - 1
						description = AvailValues(idx)
						If Not String.IsNullOrWhiteSpace(description) Then
							Dim appIdx As Integer = .Items.Add(New clsItemForList(idx, description))
							If Not String.IsNullOrWhiteSpace(ValueToSelect) AndAlso _
							  StrComp(description, ValueToSelect, CompareMethod.Text) = 0 Then
								selItem = appIdx
							End If
						End If
					Next
				End If
				.SelectedIndex = selItem
			End With
			Return blnSuccess

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		Finally
			cboMultiSelect.EndUpdate()
		End Try
	End Function

	''' <summary>
	''' Reloads lv1 with every channel that may receive a copy of the current item, then refreshes
	''' cboMultiSelect from the device types found. A channel is kept only when its box is among
	''' those passing the scan-state condition. The source channel, matched by m_MacNum and
	''' m_ItemNum (any channel when m_ItemNum is negative), is never listed, but its type still
	''' joins allDestDevs. Failures are collected in blnSuccess while loading goes on, so a partial
	''' list can come back with False.
	''' </summary>
	Private Function FillDestListForChannel(ByVal ForCopyType As CopyTypes) As Boolean
		Dim blnSuccess As Boolean
		Dim blnAddToList As Boolean
		Dim blnIsMember As Boolean

		Dim strKey As String
		Dim strMac As String
		Dim lngChan As Integer
		Dim strDesc As String
		Dim strDevTypeDesc As String
		Dim iDevType As Integer
		Dim iVPhone As Integer
		Dim blnOneWay As Boolean
		Dim blnAllowVPH As Boolean
		Dim iFeats As FeatureSet
		Dim ver As Version
		Dim devCardInfo As VoipDeviceInfo.VCSDevice.CardItem
		Dim cardNum As Integer
		Dim cardPort As Integer
		Dim blnCopyToSelf As Boolean
		Dim strPortIdx As String
		Dim lvItem As ListViewItem
		Dim iFeatTypes As List(Of FeatureTypes)
		Dim boxCond As BoxConditions
		Dim chanItem As dbChannel
		Dim boxItem As dbBox = Nothing
		Dim cardList As List(Of Integer) = Nothing
		Dim allDestDevs As HashSet(Of Integer) = Nothing
		Dim chanList As List(Of dbChannel) = Nothing
		Dim boxFeats As Dictionary(Of String, FeatureSet) = Nothing
		Dim boxList As Dictionary(Of String, dbBox) = Nothing
		Dim allDevList As Dictionary(Of Integer, dbDevType) = Nothing
		Dim allCardInfo As Dictionary(Of String, List(Of Integer)) = Nothing
		Try
			blnSuccess = True
			blnCopyToSelf = True
			' blnCopyToSelf is later passed as SelectCurrent: when a channel is copied from a
			' device with serial cards, the source's own type is not preselected in
			' cboMultiSelect.
			If (ForCopyType = CopyTypes.CopyChannel) AndAlso m_FromHasSerial Then blnCopyToSelf = False

			lv1.BeginUpdate()

			' m_ListTracker holds the rows; a failed clear is recorded, but the reload still runs.
			If m_ListTracker.ClearList() = False Then blnSuccess = False

			' With no sorter set, rows are not re-sorted as each one is added.
			lv1.ListViewItemSorter = Nothing

			allDestDevs = New HashSet(Of Integer)
			If Not dbAccess.Channels_GetAll("", chanList) Then
				blnSuccess = False
			ElseIf chanList.Count > 0 Then

				'need to restrict to supported scan state
				boxCond = New BoxConditions
				boxCond.UseScanState = True
				boxCond.ScanState = 4

				If Not dbAccess.Boxes_GetAll(boxList, boxCond) Then
					blnSuccess = False
				ElseIf boxList.Count > 0 Then
					allCardInfo = New Dictionary(Of String, List(Of Integer))
					' The feature group read depends on m_CopyType, not on the ForCopyType
					' argument. Other copy types read no features, which leaves boxFeats and every
					' channel's iFeats as Nothing.
					Select Case m_CopyType
						Case CopyTypes.CopyChannel
							blnAddToList = True
							iFeatTypes = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.GlobalVals)
						Case CopyTypes.CopyPolycom
							blnAddToList = True
							iFeatTypes = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.POLYCOM)
						Case Else
							blnAddToList = False
							iFeatTypes = Nothing
					End Select
					If blnAddToList Then
						If Not dbAccess.Features_GetMultiSet(boxFeats, iFeatTypes, Nothing, False) Then
							'problem getting the features
							blnSuccess = False
						End If
					End If

					If Not dbAccess.DevTypes_GetAll(allDevList) Then
						blnSuccess = False
					End If

					For Each chanItem In chanList
						strDevTypeDesc = ""
						blnIsMember = False
						iFeats = Nothing
						iVPhone = 1

						strMac = chanItem.MacNum
						lngChan = chanItem.Channel

						If strMac = m_MacNum And (lngChan = m_ItemNum Or m_ItemNum < 0) Then
							'the from item
							If Not allDestDevs.Contains(m_DevType) Then allDestDevs.Add(m_DevType)

						ElseIf Not boxList.ContainsKey(strMac) Then
							'should never happen, but will have issues
							blnSuccess = False

						Else
							boxItem = boxList(strMac)

							'get devtype, box name and version
							iDevType = boxItem.DevType
							strDesc = boxItem.BoxName
							blnOneWay = boxItem.OneWayFlag
							ver = boxItem.GetVersion

							If Len(strDesc) = 0 Then strDesc = strMac

							If Not boxFeats Is Nothing Then
								If boxFeats.ContainsKey(strMac) Then iFeats = boxFeats(strMac)
							End If

							' Group members need the GroupMembers feature for the box version.
							' Polycom needs the Polycom feature and the box enabled, plus either
							' group members or a box other than the source. Any other copy type
							' accepts the same device type, or a type whose serial-card support
							' and AllowVPH result both match the source's.
							Select Case ForCopyType
								Case CopyTypes.CopyGroupMems
									If DEVINFO(iDevType).GroupMembers.HasFeature(ver) Then
										blnIsMember = True
									End If

								Case CopyTypes.CopyPolycom
									If DEVINFO(iDevType).Polycom.HasFeature(iFeats, ver) _
									  AndAlso dbAccess.Polycom_IsEnabled(strMac) Then
										If DEVINFO(iDevType).GroupMembers.HasFeature(ver) Then
											blnIsMember = True
										ElseIf strMac <> m_MacNum Then
											blnIsMember = True
										End If
									End If

								Case Else
									If iDevType = m_DevType Then
										blnIsMember = True

									Else
										Dim hasSerial As Boolean = DEVINFO(iDevType).HasSerialCards
										blnAllowVPH = DEVINFO(iDevType).AllowVPH(iFeats, ver)
										If hasSerial = m_FromHasSerial AndAlso blnAllowVPH = m_FromHasVPH Then
											blnIsMember = True
										End If
									End If

							End Select

							' For devices with serial cards, membership is decided again per port.
							' The box's card list, read by SerialCards_GetConfig and cached per
							' strMac in allCardInfo, gives the card entry at the channel's card
							' number. A failed read is not cached, so it is retried for each
							' channel of that box, and those channels stay out of the list.
							If blnIsMember AndAlso DEVINFO(iDevType).HasSerialCards Then
								'further demux the item
								blnIsMember = False

								If Not DEVINFO(iDevType).CardInfo Is Nothing Then
									'find the card number for the device set
									If allCardInfo.ContainsKey(strMac) Then
										cardList = allCardInfo(strMac)
									Else
										cardList = New List(Of Integer)
										If dbAccess.SerialCards_GetConfig(strMac, iDevType, cardList) Then
											allCardInfo.Add(strMac, cardList)
										Else
											cardList = Nothing
										End If
									End If
									If Not cardList Is Nothing Then
										' Card number and port are derived from the channel
										' number. A negative value, or a card number past the
										' configured list, excludes the channel; otherwise the
										' entry found becomes iVPhone, which keeps its default of
										' 1 for channels without cards.
										cardNum = VCSDevice.VCSCardInfo.GetCardNum(lngChan)
										cardPort = VCSDevice.VCSCardInfo.GetCardPort(lngChan)
										If cardPort >= 0 And cardNum >= 0 And cardNum < cardList.Count Then
											iVPhone = cardList(cardNum)
											devCardInfo = DEVINFO(iDevType).CardInfo.GetItem(iVPhone)
											If Not devCardInfo Is Nothing Then
												' Group-member and Polycom copies need group members
												' on the port; all other copies need a station on
												' that port.
												If ForCopyType = CopyTypes.CopyGroupMems Or _
												   ForCopyType = CopyTypes.CopyPolycom Then
													If devCardInfo.HasGroupMems(cardPort) Then blnIsMember = True
												Else
													If devCardInfo.HasStation(cardPort) Then blnIsMember = True
												End If
											End If
										End If
									End If
								End If
							End If

							If blnIsMember Then
								' A type missing from allDevList leaves the type text blank and
								' keeps the type out of allDestDevs, but the row is still added.
								If allDevList IsNot Nothing AndAlso allDevList.ContainsKey(iDevType) Then
									strDevTypeDesc = allDevList(iDevType).Description
									strDevTypeDesc = DEVINFO.BuildDevTypeDesc(strDevTypeDesc, iDevType, blnOneWay)

									If Not allDestDevs.Contains(iDevType) Then allDestDevs.Add(iDevType)
								End If

								strKey = BuildItemKey(strMac, lngChan)
								If Len(strKey) = 0 Then
									blnSuccess = False
								Else
									' Sub-items are added in a fixed order that the column
									' constants such as ItemCol and ResultCol index into: box
									' name, port index (its Tag holding the channel), type text,
									' dial code, description, an empty result cell, then strMac,
									' type number, version, channel count and iVPhone.
									lvItem = New ListViewItem(strDesc)
									' Turned off so the result cell can carry its own color and
									' font, which cmdCopy_Click resets before each run.
									lvItem.UseItemStyleForSubItems = False
									lvItem.Name = strKey

									strPortIdx = DEVINFO.GetPortIndexString(iDevType, lngChan, -1)
									lvItem.SubItems.Add(strPortIdx)
									lvItem.SubItems(ItemCol).Tag = lngChan
									lvItem.SubItems.Add(strDevTypeDesc)
									lvItem.SubItems.Add(chanItem.DialCode)
									lvItem.SubItems.Add(chanItem.Description)

									'for now, set the result column to be blank
									lvItem.SubItems.Add("")

									lvItem.SubItems.Add(strMac)
									lvItem.SubItems.Add(CStr(iDevType))
									lvItem.SubItems.Add(ver.ToString)
									lvItem.SubItems.Add(CStr(boxItem.Channels))
									lvItem.SubItems.Add(CStr(iVPhone))

									If Not m_ListTracker.AddItem(lvItem) Then blnSuccess = False
								End If
							End If
						End If
					Next
				End If
			End If

			'autofit the result column
			lv1.Columns(ResultCol).Width = -2

			Return blnSuccess

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False

		Finally
			' The Finally block always ends the update and rebuilds the device-type picker, even
			' after an error; if allDestDevs was never created, FillAvailDevTypes gets Nothing and
			' offers only "All Devices".
			lv1.EndUpdate()
			FillAvailDevTypes(allDestDevs, blnCopyToSelf)
		End Try
	End Function

#End Region

End Class
