Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceSupport
Imports Nortavio.Common.clsucCommon
Imports Nortavio.LogWriters

Friend Class frmAssignNetwork

	'This form is used for assigning network settings to devices.
	'lv1: A ListView Control used to Show list of all devices

	'---------------------------------------------------------------------------
	'This is a structure used to assign Network values
	Private Structure ASSIGN_VALUES

		Dim V2AudioPort As Integer
		Dim V2AudioMcast As String
		Dim V2AudioSeqNum As String

		Dim V2CtlPort As Integer
		Dim V2CtlMcast As String
		Dim V2CtlSeqNum As String

		Dim TOSBits As Integer

	End Structure

	'This is a class used to store Asssign Values
	Private Class AssignNetItem

		Property MacNum As String = ""
		Property lvItem As ListViewItem = Nothing

	End Class
	'---------------------------------------------------------------------------

	'---------------------------------------------------------------------------
	'Used for Assignment Result
	Private Enum ASSIGN_RESULT

		''' <summary>
		''' Failed is 0, so a default ASSIGN_RESULT value means Failed.
		''' </summary>
		Failed = 0
		Success = 1
		Invalid = 2

	End Enum
	'---------------------------------------------------------------------------

	'---------------------------------------------------------------------------
	'delegates for thread safe
	Private Delegate Function AssignSettingsDelegate(AssignItems As List(Of AssignNetItem), AssignVals As ASSIGN_VALUES, ByRef CommitFail As Boolean) As Boolean
	Private Delegate Function FillListDelegate(CommitFail As Boolean, FailItems As HashSet(Of String)) As Boolean
	Private Delegate Sub SetEnvStopDelegate()
	Private Delegate Sub UpdateItemValuesDelegate(lvItem As ListViewItem,
												  AssignVals As ASSIGN_VALUES,
												  Result As ASSIGN_RESULT)
	Private Delegate Sub UpdateMsgTextDelegate(MsgText As String, MsgColor As Color)
	'---------------------------------------------------------------------------

	'---------------------------------------------------------------------------
	'Stores the class instance to sort the actual box listview
	Private ListSorter As clsListViewSorter

	'Used to modify a font for the results text
	Private m_ResultFont As Font

	'Flag to determine if currently doing assignments
	Private m_AreAssigning As Boolean

	'Flag to determine if user tried to stop assignment
	Private m_StopPressed As Boolean

	'Stores the assign settings delegate that is called asynchronously
	Private assignDeleg As AssignSettingsDelegate
	'---------------------------------------------------------------------------

	Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
		Try

			'Scale this form
			MyBase.ScaleControl(factor, specified)

			'Scale the listview columns
			GuiScaler.ScaleListViewColumns(lv1, factor)

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub frmAssignNetwork_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try

			'Set the App Icon
			Me.Icon = My.Resources.BoxGray

			'Set up the sorter
			ListSorter = New clsListViewSorter

			'Set the Result Font
			m_ResultFont = New Font(lv1.Font, FontStyle.Bold)

			'Fill the TOS Bits combo
			FillTOSBits()

			'Fill the Listview control
			FillList(False, Nothing)

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		Finally

			'Set up the environment
			SetEnvironmentNormal()

		End Try
	End Sub

	Private Sub frmAssignNetwork_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Try

			'If currently assigning values then do not allow form to shutdown
			If m_AreAssigning Then e.Cancel = True

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			'Select all items
			For Each lvItem As ListViewItem In lv1.Items
				lvItem.Checked = True
			Next

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAssign.Click
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			Dim canAssign As Boolean = True
			Dim CancelUpdate As Boolean

			Dim lvItem As ListViewItem
			Dim aItem As AssignNetItem

			Dim Assign As ASSIGN_VALUES

			Dim AssignItems As New List(Of AssignNetItem)

			'Clear result string and get the items that are to be assigned
			For Each lvItem In lv1.Items
				' Status is cleared on every row, including unchecked ones, so old results don't
				' mix with the new run.
				lvItem.SubItems(chStatus.Index).Text = ""
				lvItem.SubItems(chStatus.Index).ForeColor = SystemColors.WindowText
				If lvItem.Checked Then
					aItem = New AssignNetItem
					aItem.MacNum = lvItem.Name
					aItem.lvItem = lvItem
					AssignItems.Add(aItem)
				End If
			Next

			'Make sure some one is selected to assign values to
			If canAssign AndAlso AssignItems.Count = 0 Then
				canAssign = False
				MsgBox(("Please select the devices that the network settings will be assigned to."), MsgBoxStyle.Exclamation, "Devices Required")
			End If

			'Verify that data is Valid
			If canAssign AndAlso Not VerifyData(CancelUpdate) Then
				canAssign = False
				If Not CancelUpdate Then MsgBox(("Unable to determine whether or not the entered settings are valid."), MsgBoxStyle.Exclamation, "Data Error")
			End If

			If canAssign Then

				'Fill the Value structure with the enabled properties
				Assign.V2AudioPort = Val(txtV2AudioPort.Text)
				Assign.V2AudioMcast = txtV2AudioMcast.Text

				Assign.V2CtlPort = Val(txtV2CtlPort.Text)
				Assign.V2CtlMcast = txtV2CtlMcast.Text

				'Produce 32-bit numbers for IP addresses
				Assign.V2AudioSeqNum = BuildIPSeq(Assign.V2AudioMcast)
				Assign.V2CtlSeqNum = BuildIPSeq(Assign.V2CtlMcast)

				'Get the DSCP Bits
				Assign.TOSBits = DirectCast(cboTOSBits.SelectedItem, clsItemForList).ItemVal

				'Make sure they what to assign these values to all selected items
				If MsgBox(("The entered network settings will be assigned to all selected devices.  Do you want to continue?"), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Assign Settings") = MsgBoxResult.Yes Then

					'Set up environment
					SetEnvironmentStart()

					Try

						'Start a thread for Assign Settings
						assignDeleg = AddressOf AssignSettings
						' AssignSettings runs on a thread-pool thread, and AssignComplete is
						' called on that same worker thread. For that reason every control change
						' they make goes through the InvokeRequired helpers.
						assignDeleg.BeginInvoke(AssignItems, Assign, False, AddressOf AssignComplete, Nothing)

					Catch ex As Exception

						Trace.WriteLine(ex.ToString)
						UpdateMsgText(("Network settings could not be assigned to the selected devices at this time."), FAIL_COLOR)

						'Reset environment
						SetEnvironmentStop()

					End Try
				End If
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			'Close the form
			Close()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
		Try

			'Show that program is busy
			Cursor = Cursors.WaitCursor

			'Put the environment back to normal
			SetEnvironmentNormal()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		Finally

			'Change the cursor back to default
			Me.Cursor = Cursors.Default

		End Try
	End Sub

	Private Sub cmdDefaults_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdDefaults.Click
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			'Set the default values
			txtV2AudioPort.Text = CStr(DEF_NET_V2AUDIOPORT)
			txtV2AudioMcast.Text = "239.1.1.3"
			txtV2CtlPort.Text = CStr(DEF_NET_V2CTLPORT)
			txtV2CtlMcast.Text = "239.1.1.4"
			SelectComboByValue(cboTOSBits, 184)

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			'Unselect all items
			For Each lvItem As ListViewItem In lv1.Items
				lvItem.Checked = False
			Next

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
		Try

			'Show user that they are trying to stop
			m_StopPressed = True
			cmdStop.Enabled = False

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
		Try

			'Do not sort while assigning
			If m_AreAssigning Then Exit Sub

			Select Case e.Column

				Case chV2AudioPort.Index,
					 chV2CtlPort.Index

					ListSorter.SortOnColumnClick(lv1, e.Column, True)

				Case chV2AudioMcast.Index,
					 chV2CtlMcast.Index,
					 chIPAddr.Index

					ListSorter.SortOnColumnClick(lv1, e.Column, False, True)

				Case Else

					ListSorter.SortOnColumnClick(lv1, e.Column, False)

			End Select

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub lv1_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
		Try

			'Do not allow box checking when assigning data
			If m_AreAssigning And lv1.Enabled Then e.NewValue = e.CurrentValue

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub lv1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lv1.MouseDoubleClick
		Try

			'Do not do anything is currently assigning
			If m_AreAssigning Then Exit Sub

			Dim lvItem As ListViewItem

			'Get the selected item
			lvItem = lv1.GetItemAt(e.X, e.Y)

			If lvItem IsNot Nothing Then

				'Put the data at this item, to the gui
				txtV2AudioPort.Text = lvItem.SubItems(chV2AudioPort.Index).Text
				txtV2AudioMcast.Text = lvItem.SubItems(chV2AudioMcast.Index).Text
				txtV2CtlPort.Text = lvItem.SubItems(chV2CtlPort.Index).Text
				txtV2CtlMcast.Text = lvItem.SubItems(chV2CtlMcast.Index).Text
				' Tag holds the integer DSCP value written by FillList or UpdateItemValues.
				SelectComboByValue(cboTOSBits, lvItem.SubItems(chTOSBits.Index).Tag)

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtV2AudioMcast.KeyPress, txtV2CtlMcast.KeyPress
		Try

			'Determine if the data is correct
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			' The key is rejected when the helper leaves KeyAscii at 0.
			Allow_IPDigits_Only(KeyAscii)
			If KeyAscii = 0 Then e.Handled = True

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			'Ignore the keys
			e.Handled = True

		End Try
	End Sub

	Private Sub NumBoxKeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtV2AudioPort.KeyPress, txtV2CtlPort.KeyPress
		Try

			'Determine if the data is correct
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			Allow_Digits_Only(KeyAscii)
			If KeyAscii = 0 Then e.Handled = True

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			'Ignore the keys
			e.Handled = True

		End Try
	End Sub

	Private Sub AssignComplete(ar As IAsyncResult)
		Dim MsgText As String
		Dim isSuccess As Boolean

		Dim CommitFail As Boolean

		Try

			'Get the delegate result
			Try

				' EndInvoke returns the result of AssignSettings and copies out its final ByRef
				' CommitFail. The False passed to BeginInvoke is only the starting value. If
				' EndInvoke throws, isSuccess and CommitFail both stay False.
				isSuccess = assignDeleg.EndInvoke(CommitFail, ar)

			Catch ex As Exception

				Trace.WriteLine(ex.ToString)

			End Try

			'Refresh main form if commit fail
			If Not CommitFail Then frmMaine.DefInstance.RefreshDisplay(False, True, True, True)

			If isSuccess Then

				MsgText = ("Network Settings were assigned to all selected devices.")
				UpdateMsgText(MsgText, GOOD_COLOR)

			Else

				If CommitFail Then
					MsgText = ("Commit Failure : Changes to network settings could not be finalized.")
				Else
					MsgText = ("Network Settings were not assigned to all selected devices.")
				End If

				UpdateMsgText(MsgText, FAIL_COLOR)

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		Finally

			'Reset Environment
			SetEnvironmentStop()

		End Try
	End Sub

	''' <summary>
	''' Runs on the worker thread. The whole loop is wrapped in one Transaction_MultiBegin/MultiEnd
	''' pair, and each device that needs changes gets its own Transaction_Begin with a Commit or
	''' Rollback inside it. Returns True only when every item ended as Success and none was skipped
	''' by Stop.
	''' </summary>
	Private Function AssignSettings(AssignItems As List(Of AssignNetItem), AssignVals As ASSIGN_VALUES, ByRef CommitFail As Boolean) As Boolean

		'Start Try
		Try

			Dim errString As String = ""

			Dim Result As ASSIGN_RESULT

			Dim AssignItem As AssignNetItem

			Dim MacNum As String
			Dim DevType As Integer

			Dim doWork As Boolean
			Dim doSet As Boolean
			Dim doUpdate As Boolean
			Dim Failed As Boolean

			Dim dbNet As dbNetwork = Nothing
			Dim dbNetOrig As dbNetwork = Nothing

			Dim ModNetAddrs As List(Of DeviceEnums.NetAddrTypes) = Nothing
			Dim ModNetPorts As List(Of DeviceEnums.NetPortTypes) = Nothing

			Dim ModMacNums As HashSet(Of String)

			Failed = False
			CommitFail = False

			'Keeps track of all changes made
			ModMacNums = New HashSet(Of String)

			'These settings might be modified
			ModNetAddrs = New List(Of DeviceEnums.NetAddrTypes)
			ModNetAddrs.Add(DeviceEnums.NetAddrTypes.V2Audio)
			ModNetAddrs.Add(DeviceEnums.NetAddrTypes.V2Ctl)

			ModNetPorts = New List(Of DeviceEnums.NetPortTypes)
			ModNetPorts.Add(DeviceEnums.NetPortTypes.v2AudioPort)
			ModNetPorts.Add(DeviceEnums.NetPortTypes.v2CtlPort)

			'Make sure there are items to start with
			If AssignItems IsNot Nothing Then

				'Begin Transation
				If Not dbAccess.Transaction_MultiBegin() Then

					Failed = True

				Else

					Try

						'Loop thrue all devices
						For Each AssignItem In AssignItems

							'Add Mac Num to hashset
							ModMacNums.Add(AssignItem.lvItem.Name)

							' m_StopPressed is set on the UI thread and read here. Once it is set,
							' each remaining item counts as failed, is not written and gets no
							' status text.
							If m_StopPressed Then

								Failed = True

							Else

								Try

									'Initialize values
									errString = ""

									doWork = True
									doSet = False
									doUpdate = False

									dbNet = Nothing
									dbNetOrig = Nothing

									' Result starts as Failed, so any early exit reports Failed.
									' These exits are a negative device type, no network record, a
									' Nothing clone, a transaction failure or an exception. Only
									' the uniqueness checks report Invalid.
									Result = ASSIGN_RESULT.Failed

									MacNum = AssignItem.MacNum

									DevType = -1

									'Get the device type
									If doWork Then
										DevType = dbAccess.Boxes_GetDeviceType(MacNum)
										If DevType < 0 Then doWork = False
									End If

									'Get the network item
									If doWork Then
										If Not dbAccess.Network_GetItem(dbNet, MacNum) Then
											doWork = False
										Else

											'Make the orifinal copy
											dbNetOrig = dbNet.Clone

											'Make sure the copy was successful
											If dbNetOrig Is Nothing Then doWork = False

										End If
									End If

									'Determine values should be changed
									If doWork Then

										'Assign Mac Address Audio Values
										If dbNet.V2AudioPort <> AssignVals.V2AudioPort Then

											dbNet.V2AudioPort = AssignVals.V2AudioPort
											doUpdate = True

										End If

										If StrComp(dbNet.V2AudioMcast, AssignVals.V2AudioMcast, CompareMethod.Binary) <> 0 Then

											dbNet.V2AudioMcast = AssignVals.V2AudioMcast
											doUpdate = True

										End If

										'Assign Mac Address Control Values
										If dbNet.V2CtlPort <> AssignVals.V2CtlPort Then

											dbNet.V2CtlPort = AssignVals.V2CtlPort
											doUpdate = True

										End If

										If StrComp(dbNet.V2CtlMcast, AssignVals.V2CtlMcast, CompareMethod.Binary) <> 0 Then

											dbNet.V2CtlMcast = AssignVals.V2CtlMcast
											doUpdate = True

										End If

										' The uniqueness checks run only when an address or port
										' changed. A device whose only change is the DSCP value
										' skips them.
										If doUpdate Then

											'Make sure that all multicasts are unique
											If Not dbNet.AllMulticastUnique Then

												doWork = False
												Result = ASSIGN_RESULT.Invalid

											ElseIf Not dbNet.AllPortsUnique Then

												doWork = False
												Result = ASSIGN_RESULT.Invalid

											End If

										End If

									End If

									'Determine if the TOS should be changed
									If doWork AndAlso dbNet.TOSBits <> AssignVals.TOSBits Then doSet = True

									If doWork Then

										'Determine if we should do any work
										If Not doUpdate And Not doSet Then

											'Nothing needs to be changed
											Result = ASSIGN_RESULT.Success

										Else

											'Start a Transaction
											If Not dbAccess.Transaction_Begin(errString) Then

												doWork = False

											Else

												'Finally assign values
												If doWork Then

													If doUpdate Then

														If Not dbAccess.Network_UpdateAddrPorts(dbNet, ModNetAddrs) Then doWork = False

													End If

												End If

												If doWork Then

													If doUpdate Then

														'Modify the Device
														If DEVINFO(DevType).RouterVals Then

															If Not dbAccess.Devices_UpdateMultiRoutes(MacNum, dbNetOrig, dbNet, ModNetPorts) Then doWork = False

														End If

													End If

												End If

												If doWork Then

													If doSet Then

														If Not dbAccess.Network_UpdateTOSBits(MacNum, AssignVals.TOSBits) Then doWork = False

													End If

												End If

												If doWork Then

													' The update-required flag is set inside the same
													' transaction, so it is committed only together with
													' the value changes.
													If Not dbAccess.Boxes_SetUpdateRequired(True, MacNum) Then doWork = False

												End If

												If Not doWork Then

													'Rollback
													dbAccess.Transaction_Rollback()

												Else

													'Commit Transaction
													If Not dbAccess.Transaction_Commit() Then

														doWork = False

													Else

														errString = ""
														Result = ASSIGN_RESULT.Success

													End If

												End If

											End If

										End If

									End If

								Catch ex As Exception

									doWork = False

									'Rollback chages
									dbAccess.Transaction_Rollback(errString)

									Trace.WriteLine(ex.ToString)

								Finally

									' This runs for every item that was not skipped, even after an
									' exception, so each processed row gets a status.
									If Result <> ASSIGN_RESULT.Success Then

										'Set Failed to true
										Failed = True

									End If

									'Update the listview item
									UpdateItemValues(AssignItem.lvItem, AssignVals, Result)

								End Try

							End If

						Next

					Catch ex As Exception

						Failed = True

						Trace.WriteLine(ex.ToString)

					Finally

						'Commit changes and Set invisible property to false
						If Not dbAccess.Transaction_MultiEnd() Then

							Failed = True

							CommitFail = True

							'Reload the List from the database
							FillList(True, ModMacNums)

						End If

					End Try

				End If

			End If

			Return (Not Failed)

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			Return False

		End Try
	End Function

	Private Function FillList(CommitFail As Boolean, FailItems As HashSet(Of String)) As Boolean

		'Start Try
		Try

			Dim doWork As Boolean

			'Set the Result to True
			doWork = True
			'-------------------------------------------------------------------

			'This part can be done by other thread
			If lv1.InvokeRequired Then

				'Call this function by same thread
				If Not lv1.Invoke(New FillListDelegate(AddressOf FillList), CommitFail, FailItems) Then doWork = False

			Else

				Try

					'Clear the listview
					lv1.Items.Clear()

					'Start to Fill the ListView
					lv1.BeginUpdate()

					'Disable the list view
					lv1.Enabled = False

					'Block the event that sorts item
					lv1.ListViewItemSorter = Nothing

					Dim strConflict As String = "conflict"

					'-------------------------------------------------------------------
					'These Values have a Mac/Pointer should be comapred from all devices
					Dim AssignVals As ASSIGN_VALUES
					'-------------------------------------------------------------------

					'Initialize values
					If FailItems Is Nothing Then FailItems = New HashSet(Of String)

					'Create the current box search conditions
					Dim bConds As New BoxConditions
					' Only devices whose scan state is StateLoaded are listed.
					bConds.UseScanState = True
					bConds.ScanState = ScanStates.StateLoaded

					'Get all of the current devices
					Dim dbBoxes As List(Of dbBox) = Nothing
					If Not dbAccess.Boxes_GetAll(dbBoxes, bConds) Then

						'Make the result false 
						doWork = False

					ElseIf dbBoxes.Count > 0 Then

						'Get the network info
						Dim dbNetInfo As Dictionary(Of String, dbNetwork) = Nothing
						If Not dbAccess.Network_GetAllData(dbNetInfo) Then

							'Make the result false 
							doWork = False

						Else

							'Set the beginning values
							With AssignVals

								' "" and 0 mean no device has been seen yet. 999 is used for DSCP
								' because 0 is a valid value. strConflict and -1 mean the devices
								' disagree. For example, audio ports 4098, 4098, 5000 go 0 → 4098
								' → 4098 → -1, and the port box is left unchanged.
								.V2AudioMcast = ""
								.V2AudioPort = 0

								.V2CtlMcast = ""
								.V2AudioPort = 0

								.TOSBits = 999

							End With

							'Loop thrue all Mac addresses
							For Each aBox As dbBox In dbBoxes

								With aBox

									Dim Valid As Boolean = False

									Dim MacNum As String = .MacNum
									Dim BoxName As String = .BoxName

									Dim lvItem As ListViewItem
									Dim lvData As String
									Dim seqNum As String

									Dim v2AudioPort As Integer

									Dim v2CtlPort As Integer

									Dim TOSBits As Integer

									Dim dbNet As dbNetwork = Nothing

									' A device without a name is shown by its MacNum.
									If BoxName = "" Then BoxName = MacNum

									'Test for existing network record
									If dbNetInfo IsNot Nothing Then
										If dbNetInfo.ContainsKey(MacNum) Then
											dbNet = dbNetInfo.Item(MacNum)
											Valid = True
										End If
									End If

									' A device with no network record is left out of the list and
									' makes FillList return False, but the other devices are still
									' listed.
									If Not Valid Then

										doWork = False

									Else

										'-----------------------------------------------------------------
										'Create the list item by first getting the Mac address and its Box Name
										lvItem = New ListViewItem(BoxName)
										' Name holds the MacNum. cmdAssign reads it back as
										' AssignNetItem.MacNum, and FailItems is matched against
										' it.
										lvItem.Name = MacNum
										' Without this, the Status colour and bold font set on the
										' subitem would be ignored.
										lvItem.UseItemStyleForSubItems = False

										'-----------------------------------------------------------------
										'Assign the IP Address
										lvData = .IPAddr

										seqNum = BuildIPSeq(lvData)

										' Subitems are added in column order. Every later
										' chXxx.Index lookup depends on this order matching the
										' column headers.
										lvItem.SubItems.Add(lvData)

										'Assign the IP Address Sequence Number
										lvItem.SubItems(chIPAddr.Index).Tag = seqNum
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the Audio Multicast Value
										lvData = dbNet.V2AudioMcast
										seqNum = BuildIPSeq(lvData)

										lvItem.SubItems.Add(lvData)
										lvItem.SubItems(chV2AudioMcast.Index).Tag = seqNum

										If AssignVals.V2AudioMcast <> strConflict Then

											If AssignVals.V2AudioMcast = "" Then

												AssignVals.V2AudioMcast = lvData

											ElseIf AssignVals.V2AudioMcast <> lvData Then

												AssignVals.V2AudioMcast = strConflict

											End If

										End If
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the Audio Port Value
										v2AudioPort = dbNet.V2AudioPort

										lvItem.SubItems.Add(CStr(v2AudioPort))

										If AssignVals.V2AudioPort >= 0 Then

											If AssignVals.V2AudioPort = 0 Then

												AssignVals.V2AudioPort = v2AudioPort

											ElseIf AssignVals.V2AudioPort <> v2AudioPort Then

												'Conflicting port entry
												AssignVals.V2AudioPort = -1

											End If

										End If
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the Control Multicast Value
										lvData = dbNet.V2CtlMcast
										seqNum = BuildIPSeq(lvData)

										lvItem.SubItems.Add(lvData)
										lvItem.SubItems(chV2CtlMcast.Index).Tag = seqNum

										If AssignVals.V2CtlMcast <> strConflict Then

											If AssignVals.V2CtlMcast = "" Then

												AssignVals.V2CtlMcast = lvData

											ElseIf AssignVals.V2CtlMcast <> lvData Then

												AssignVals.V2CtlMcast = strConflict

											End If

										End If
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the Control Port Value
										v2CtlPort = dbNet.V2CtlPort

										lvItem.SubItems.Add(CStr(v2CtlPort))

										If AssignVals.V2CtlPort >= 0 Then

											If AssignVals.V2CtlPort = 0 Then

												AssignVals.V2CtlPort = v2CtlPort

											ElseIf AssignVals.V2CtlPort <> v2CtlPort Then

												'Conflicting port entry
												AssignVals.V2CtlPort = -1

											End If

										End If
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the TOS Bits

										TOSBits = dbNet.TOSBits
										lvData = DeviceInfo.GetDSCPShortDesc(TOSBits)

										lvItem.SubItems.Add(lvData)
										' The numeric DSCP value is kept in Tag so a double-click
										' can reselect it in the combo. The text only holds a
										' short description.
										lvItem.SubItems(chTOSBits.Index).Tag = TOSBits

										If AssignVals.TOSBits >= 0 Then

											If AssignVals.TOSBits = 999 Then

												AssignVals.TOSBits = TOSBits

											ElseIf AssignVals.TOSBits <> TOSBits Then

												'Conflicting TOS bits
												AssignVals.TOSBits = -1

											End If

										End If
										'-----------------------------------------------------------------

										'-----------------------------------------------------------------
										'Set the Status subitem

										'Set Status to empty string
										If CommitFail And FailItems.Contains(MacNum) Then

											'Check the item so user knows which ones failed
											lvItem.Checked = True

											'Add the "Failed" text
											lvItem.SubItems.Add("Failed")
											lvItem.SubItems(chStatus.Index).ForeColor = FAIL_COLOR
											lvItem.SubItems(chStatus.Index).Font = m_ResultFont

										Else
											lvItem.SubItems.Add("")
										End If
										'-----------------------------------------------------------------

										'Add this item to the listview
										lv1.Items.Add(lvItem)

									End If

								End With

							Next

							'Set the values on the gui
							If Not CommitFail Then

								If AssignVals.V2AudioMcast <> strConflict Then
									txtV2AudioMcast.Text = AssignVals.V2AudioMcast
								End If
								If AssignVals.V2AudioPort > 0 Then
									txtV2AudioPort.Text = CStr(AssignVals.V2AudioPort)
								End If

								If AssignVals.V2CtlMcast <> strConflict Then
									txtV2CtlMcast.Text = AssignVals.V2CtlMcast
								End If
								If AssignVals.V2CtlPort > 0 Then
									txtV2CtlPort.Text = CStr(AssignVals.V2CtlPort)
								End If

								' The 0–255 check excludes both -1 (conflict) and 999 (no device
								' seen), and clears the combo in those cases.
								If AssignVals.TOSBits >= 0 And AssignVals.TOSBits <= 255 Then
									SelectComboByValue(cboTOSBits, AssignVals.TOSBits)
								Else
									cboTOSBits.SelectedIndex = -1
								End If

							End If

						End If

					End If

					'Autosize the Status column
					lv1.Columns(chStatus.Index).Width = -2

					'Sort the devices
					ListSorter.SortListView(lv1)

				Catch ex As Exception

					doWork = False

					Trace.WriteLine(ex.ToString)

				Finally

					'Enable the list view
					lv1.Enabled = True

					'Stop updating
					lv1.EndUpdate()

					' With no devices there is nothing to select or assign. SetEnvironmentNormal
					' applies the same rule.
					If lv1.Items.Count = 0 Then
						
						cmdAll.Enabled = False
						cmdNone.Enabled = False
						cmdAssign.Enabled = False
						
					End If

				End Try

			End If

			Return doWork

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			Return False

		End Try
	End Function

	Private Function FillTOSBits() As Boolean
		Try

			Dim doWork As Boolean = True

			cboTOSBits.BeginUpdate()
			cboTOSBits.Items.Clear()

			Dim DSCPBytes As List(Of DeviceEnums.DSCP_Bytes) = DeviceInfo.GetDSCPBytes

			For Each Byte1 As Integer In DSCPBytes

				Dim the_Desc As String = DeviceInfo.GetDSCPFullDesc(Byte1)

				' A DSCP value without a description is left out of the combo, and the function
				' then returns False.
				If the_Desc.Length = 0 Then
					doWork = False
				Else
					cboTOSBits.Items.Add(New clsItemForList(Byte1, the_Desc))
				End If

			Next

			Return doWork

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			Return False

		Finally

			cboTOSBits.EndUpdate()

		End Try
	End Function

	Private Sub SetEnvironmentStart()
		Try

			' m_AreAssigning is set before the worker starts, because every UI handler checks it
			' to block user actions.
			m_AreAssigning = True
			m_StopPressed = False
			cmdClose.Enabled = False
			cmdAll.Enabled = False
			cmdNone.Enabled = False
			cmdAssign.Enabled = False
			cmdAssign.Visible = False
			cmdStop.Enabled = True
			cmdStop.Visible = True
			cmdContinue.Enabled = False
			cmdContinue.Visible = False
			UpdateMsgText(("Please wait while settings are assigned to devices..."), WORK_COLOR)
			gbSettings.Visible = False
			lblMsg.Visible = True
			lblMsg.Refresh()
			lv1.SelectedItems.Clear()
			' The sorter is removed so that status updates arriving during the run don't reorder
			' the rows.
			lv1.ListViewItemSorter = Nothing
			If lv1.Items.Count > 0 Then lv1.Items.Item(0).EnsureVisible()
			Me.Refresh()
			Me.Cursor = Cursors.WaitCursor

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub SetEnvironmentStop()
		Try

			If Me.InvokeRequired Then

				' Invoke is synchronous, so the buttons are switched before AssignComplete
				' returns.
				Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentStop))

			Else

				lblMsg.Visible = True
				cmdAssign.Enabled = False
				cmdAssign.Visible = False
				cmdStop.Enabled = False
				cmdStop.Visible = False
				cmdContinue.Enabled = True
				cmdContinue.Visible = True
				Me.Cursor = Cursors.Default

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub SetEnvironmentNormal()
		Try

			' This is the only place m_AreAssigning is cleared.
			m_AreAssigning = False
			m_StopPressed = False
			cmdClose.Enabled = True

			If lv1.Items.Count = 0 Then

				cmdAll.Enabled = False
				cmdNone.Enabled = False
				cmdAssign.Enabled = False

			Else

				cmdAll.Enabled = True
				cmdNone.Enabled = True
				cmdAssign.Enabled = True

			End If

			cmdAssign.Visible = True
			cmdStop.Enabled = False
			cmdStop.Visible = False
			cmdContinue.Enabled = False
			cmdContinue.Visible = False
			UpdateMsgText("", WORK_COLOR)
			lblMsg.Visible = False
			gbSettings.Visible = True
			Me.Cursor = Cursors.Default

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub UpdateItemValues(lvItem As ListViewItem,
								 AssignVals As ASSIGN_VALUES,
								 Result As ASSIGN_RESULT)
		Try

			If lvItem IsNot Nothing Then

				'Make sure to call this function on the thread that made the control
				If lv1.InvokeRequired Then

					'Call this function by same thread
					lv1.BeginInvoke(New UpdateItemValuesDelegate(AddressOf UpdateItemValues),
									lvItem,
									AssignVals,
									Result)

				Else

					If Result = ASSIGN_RESULT.Success Then

						lvItem.SubItems(chV2AudioPort.Index).Text = CStr(AssignVals.V2AudioPort)
						lvItem.SubItems(chV2AudioMcast.Index).Text = AssignVals.V2AudioMcast
						' The sequence Tags are replaced together with the text, so they stay
						' consistent for sorting.
						lvItem.SubItems(chV2AudioMcast.Index).Tag = AssignVals.V2AudioSeqNum

						lvItem.SubItems(chV2CtlPort.Index).Text = CStr(AssignVals.V2CtlPort)
						lvItem.SubItems(chV2CtlMcast.Index).Text = AssignVals.V2CtlMcast
						lvItem.SubItems(chV2CtlMcast.Index).Tag = AssignVals.V2CtlSeqNum

						lvItem.SubItems(chTOSBits.Index).Text = DeviceInfo.GetDSCPShortDesc(AssignVals.TOSBits)
						lvItem.SubItems(chTOSBits.Index).Tag = AssignVals.TOSBits

						lvItem.SubItems(chStatus.Index).Text = "Successful"
						lvItem.SubItems(chStatus.Index).ForeColor = GOOD_COLOR
						lvItem.SubItems(chStatus.Index).Font = m_ResultFont

					Else

						lvItem.SubItems(chStatus.Index).Text = If(Result = ASSIGN_RESULT.Invalid, "Invaid Settings", "Failed")
						lvItem.SubItems(chStatus.Index).ForeColor = FAIL_COLOR
						lvItem.SubItems(chStatus.Index).Font = m_ResultFont

					End If

					lvItem.EnsureVisible()

				End If

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	Private Sub UpdateMsgText(MsgText As String, MsgColor As Color)
		Try

			'Make sure to call this function on the thread that made the control
			If lblMsg.InvokeRequired Then

				'Call this function by same thread
				lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)

			Else

				lblMsg.ForeColor = MsgColor
				lblMsg.Text = MsgText

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

		End Try
	End Sub

	''' <summary>
	''' MsgShown tells the caller that a specific message was already shown. When it stays False, as
	''' after an exception, the caller shows a generic message.
	''' </summary>
	Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean

		Dim DoWork As Boolean
		Dim errString As String = ""
		Dim Control As Control = Nothing
		Dim txtProperty As TextBox = Nothing
		Dim IPStr As String = ""

		Try

			Dim I As Integer
			Dim v1 As String

			Dim PortInt As Integer
			Dim IPAddr As String

			Dim IPChecks As Integer
			Dim PortChecks As Integer

			Cursor = Cursors.WaitCursor

			'Set the result to false
			DoWork = False
			MsgShown = False
			errString = ""

			'-------------------------------------------------------------------
			'See how many total network log checks must be performed
			PortChecks = 2
			IPChecks = 2
			'-------------------------------------------------------------------

			Dim dbAddrCheck As New List(Of Integer)
			Dim dbMultiCheck As New List(Of String)

			Dim addrParams As New AddrCheckParams

			'Exclude the settings that are being assigned from the addr/port check
			addrParams.ExcludePortTypes = New List(Of DeviceEnums.NetPortTypes)
			addrParams.ExcludePortTypes.Add(DeviceEnums.NetPortTypes.v2CtlPort)
			addrParams.ExcludePortTypes.Add(DeviceEnums.NetPortTypes.v2AudioPort)

			addrParams.ExcludeAddrTypes = New List(Of DeviceEnums.NetAddrTypes)
			addrParams.ExcludeAddrTypes.Add(DeviceEnums.NetAddrTypes.V2Ctl)
			addrParams.ExcludeAddrTypes.Add(DeviceEnums.NetAddrTypes.V2Audio)

			'Check all of the box settings
			If errString = "" Then

				With dbAccess

					'Check the ports
					For I = 1 To PortChecks

						'Get the GUI object
						Select Case I

							Case 1 : txtProperty = txtV2AudioPort : v1 = "V2 Audio"
							Case 2 : txtProperty = txtV2CtlPort : v1 = "V2 Control"

						End Select

						If errString = "" Then

							Dim portStr As String = Trim(txtProperty.Text)

							If Not ValidPort(portStr) Then

								errString = ("The " & v1 & " Port must be a valid number between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & ".")
								Control = DirectCast(txtProperty, Control)

							Else

								PortInt = CInt(Val(portStr))
								' The parsed number is written back, for example "04098" becomes
								' "4098". cmdAssign later reads the box again with Val.
								txtProperty.Text = CStr(PortInt)

								'Test if the port has already been used
								If dbAccess.Devices_PortInUse(CStr(PortInt), addrParams) Then

									errString = ("The " & v1 & " Port that was entered is already in use.  Please enter a different port.")
									Control = DirectCast(txtProperty, Control)

								ElseIf Not dbAddrCheck.Contains(PortInt) Then

									' dbAddrCheck keeps distinct ports only. Equal audio and
									' control ports, for example 4098 and 4098, leave one entry,
									' and the count check at the end rejects them.
									dbAddrCheck.Add(PortInt)

								End If

							End If

							If Len(errString) > 0 Then Exit For

						End If

					Next

				End With

			End If

			'Check Addresses
			If errString = "" Then

				With dbAccess

					'Check the IP addresses
					For I = 1 To IPChecks

						'Get the GUI object
						Select Case I

							Case 1 : txtProperty = txtV2AudioMcast : v1 = "V2 Audio"
							Case 2 : txtProperty = txtV2CtlMcast : v1 = "V2 Control"

						End Select

						If errString = "" Then

							IPStr = Trim(txtProperty.Text)

							If Not ValidMulticast(IPStr) Then

								errString = ("A valid " & v1 & " Multicast Address is required.")
								Control = DirectCast(txtProperty, Control)

							Else

								IPAddr = FixIP(IPStr)
								' The normalized address is written back so that the value
								' assigned is the one that was checked.
								txtProperty.Text = IPAddr

								'Test if the addr has already been used
								If dbAccess.Devices_MulticastAddrInUse(IPAddr, addrParams) Then

									errString = "The " & v1 & " Multicast Address that was entered is already in use.  Please enter a different address."
									Control = DirectCast(txtProperty, Control)

								ElseIf Not dbMultiCheck.Contains(IPAddr) Then

									dbMultiCheck.Add(IPAddr)

								End If

							End If

							If Len(errString) > 0 Then Exit For

						End If

					Next

				End With

			End If

			If errString = "" Then

				' A count below PortChecks means two entered ports were the same.
				If dbAddrCheck.Count <> PortChecks Then

					errString = ("Please enter unique values for all required ports.")

				End If

			End If

			If errString = "" Then

				' A count below IPChecks means the audio and control addresses were the same.
				If dbMultiCheck.Count <> IPChecks Then

					errString = ("Please enter unique values for all multicast addresses.")

				End If

			End If

			If errString = "" Then

				If cboTOSBits.SelectedItem Is Nothing Then

					errString = ("A valid value must be selected for the DSCP setting.")
					Control = DirectCast(cboTOSBits, Control)

				Else

					Dim aVal As Integer = DirectCast(cboTOSBits.SelectedItem, clsItemForList).ItemVal

					' The DSCP byte must fit 0–255, the same range FillList uses when it reselects
					' a value.
					If aVal < 0 Or aVal > 255 Then

						errString = ("A valid value must be selected for the DSCP setting.")
						Control = DirectCast(cboTOSBits, Control)

					End If
				End If

			End If

			'Determine if there was an error
			If errString = "" Then

				DoWork = True

			Else

				MsgShown = True
				Cursor = Cursors.Default
				MsgBox((errString), MsgBoxStyle.Exclamation, "Invalid Data")
				If Control IsNot Nothing Then
					If Control.Enabled = True Then
						Control.Focus()
					End If
				End If
			End If

			Return DoWork

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			Return DoWork

		Finally

			Me.Cursor = Cursors.Default

		End Try
	End Function

End Class
