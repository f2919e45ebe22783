' Saves one relay's settings from the form controls to the database, with a separate routine for
' each relay style (848-type, hybrid and standard), plus helpers that load the device's capability
' flags, track unsaved changes and size the relay tabs. Each save routine builds a record from
' control values and validates it. A failed check shows a message and sets MsgShown. All writes
' then run inside one transaction started with lockObj and roll back on any failed step or
' exception. The in-memory description and the main window's update-required flags change only
' after a commit succeeds. SetDeviceVariables must have run for the current device first, because
' the m_Has*, m_Allow* and m_Local* flags it sets decide which fields each save reads and writes.
Imports Nortavio.Common.Utility
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipShell

Partial Friend Class frmRelays
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Builds a fresh dbRelay848 rather than loading the stored one, so any field not set below
	''' keeps its InitDefaults value. Returns True only when the transaction commits. MsgShown comes
	''' back True when this routine itself showed the message that stopped the save.
	''' </summary>
	Private Function Save848Relay(ByRef MsgShown As Boolean) As Boolean
		
		Dim success As Boolean
		Dim dbCode As DataItems.dbCodeMap
		Dim tmpStr As String
		Dim newName As String
		Dim HasCodeRelay As Boolean
		Dim HasGroup As Boolean
		Dim lockObj As String = ""
		Dim mSecs As Integer
		Dim monTotal As Double
		Dim RelayDesc As String = ""
		Dim NeedsUpdate As Boolean
		Dim r As Integer
		Dim Rel848 As DataItems.dbRelay848
		Dim ChannelRec As DataItems.dbChannel = Nothing
		Dim ChangedList As List(Of String) = Nothing
		Dim currList As List(Of String) = Nothing
		Dim oneList As List(Of String) = Nothing
		Dim GroupList As List(Of String) = Nothing
		
		Try
			
			success = True
			' The function-name variable holds the result; it is returned from both the normal and
			' Catch paths and tested in Finally, so it must stay False until the commit succeeds.
			Save848Relay = False
			MsgShown = False
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			Rel848 = New DataItems.dbRelay848
			InitDefaults(Rel848)
			Rel848.MacNum = m_MacNum
			Rel848.RelayNum = m_RelayNum
			
			newName = FixStringForTool(txt848Name.Text)
			
			'''Setup String for User Description
			Rel848.Description = newName
			
			' With no default state selected, DefState keeps the value from InitDefaults.
			If (cboDefState.SelectedIndex >= 0) Then
				Rel848.DefState = CType(cboDefState.SelectedItem, clsItemForStrList).ItemVal
			End If
			
			'''Setup info for follow relay
			If (cboFollowRelay.SelectedIndex >= 0) Then
				dbCode = CType(cboFollowRelay.SelectedItem, dbCodeMap)
				Rel848.FollowCode = dbCode.DialCode
				Rel848.FollowRelay = dbCode.Index
				Rel848.FollowFormat = dbCode.MapFormat
			Else
				' "OFF" is the no-follow marker; the self-follow and mapping checks further down
				' are skipped when FollowCode is "OFF".
				Rel848.FollowCode = "OFF"
				Rel848.FollowRelay = 0
				Rel848.FollowFormat = CodeMapFormats.Unknown
			End If
			
			'''MON INTERVAL
			monTotal = 0
			' Val returns 0 for empty or non-numeric text, so a blank box adds nothing. Example: 1
			' h, 2 min, 3 s and 500 ms give 3600000 + 120000 + 3000 + 500 = 3723500 ms.
			monTotal = monTotal + (3600000 * Val(txtMonHours.Text))
			monTotal = monTotal + (60000 * Val(txtMonMins.Text))
			monTotal = monTotal + (1000 * Val(txtMonSecs.Text))
			If (cboMonMS.SelectedIndex >= 0) Then
				monTotal = monTotal + Val(cboMonMS.SelectedItem)
			End If
			
			' Clamps the interval to 250 ms through 86400000 ms (24 hours), so all-zero input
			' saves 250 and the CInt below cannot overflow.
			If (monTotal < 250) Then
				monTotal = 250
			ElseIf (monTotal > 86400000) Then
				monTotal = 86400000
			End If
			
			Rel848.MonitorInterval = CInt(monTotal)
			
			
			'''BLINK ON
			'''BLINK INTERVAL
			If (success And m_Ext848Values) Then
				If (cboBlinkOn.SelectedIndex >= 0) Then
					Rel848.BlinkOn = CType(cboBlinkOn.SelectedItem, clsItemForStrList).ItemVal
				End If
				
				mSecs = 0
				' Example: 2 seconds with 250 selected in the millisecond list gives 2250; the
				' result is then clamped to 0 through 60000.
				mSecs = mSecs + (1000 * Val(txtBlinkSecs.Text))
				If (cboBlinkMS.SelectedIndex >= 0) Then
					mSecs = mSecs + Val(cboBlinkMS.SelectedItem)
				End If
				
				If (mSecs < 0) Then
					mSecs = 0
				ElseIf (mSecs > 60000) Then
					mSecs = 60000
				End If
				
				Rel848.BlinkRate = mSecs
			End If
			
			
			'''ACTIVATED TIME
			If (success And m_HasSIPActiveTime) Then
				If (cboSIPActiveTime.SelectedIndex >= 0) Then
					' Stores the list position, not an item value, so the order of the items in
					' cboSIPActiveTime is what reaches the record; the VPH and Input durations
					' below work the same way.
					Rel848.SIPActiveTime = cboSIPActiveTime.SelectedIndex
				Else
					success = False
					MsgShown = True
					tmpStr = "A valid SIP Activated Duration is required."
					MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			
			'''ACTIVATED TIMES
			If (success And m_HasVPH) Then
				If (cboVPHActiveTime.SelectedIndex >= 0) Then
					Rel848.VPHActiveTime = cboVPHActiveTime.SelectedIndex
				Else
					success = False
					MsgShown = True
					tmpStr = "A valid VIP Activated Duration is required."
					MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			If (success And m_HasVPH) Then
				If (cboBaseActiveTime.SelectedIndex >= 0) Then
					Rel848.BaseActiveTime = cboBaseActiveTime.SelectedIndex
				Else
					success = False
					MsgShown = True
					tmpStr = "A valid Input Activated Duration is required."
					MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			If (success And m_HasVPH) Then
				' GetItemValue returning a negative number means no valid mode is selected.
				Rel848.CtlMode = cboCtlMode.GetItemValue()
				If (Rel848.CtlMode < 0) Then
					success = False
					MsgShown = True
					tmpStr = "A valid Relay Control Mode is required."
					MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			If (success And m_HasVPH) Then
				Rel848.DeactivateMode = cboDeactivateMode.GetItemValue()
				If (Rel848.DeactivateMode < 0) Then
					success = False
					MsgShown = True
					tmpStr = "A valid Relay Deactivation Mode is required."
					MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			'''Verification that the relay is not being programmed
			'to follow itself
			If (success And Rel848.FollowCode <> "OFF") Then
				' Reads channel 0 of this device to get its own dial code. A failed read ends the
				' save without a message, leaving MsgShown False; a missing record skips the
				' checks entirely.
				If (Not dbAccess.Channels_GetItem(ChannelRec, m_MacNum, 0)) Then
					success = False
				ElseIf (ChannelRec IsNot Nothing) Then
					RelayDesc = ChannelRec.DialCode
					If (Len(RelayDesc) > 0) Then
						' A relay follows itself when the follow code equals this device's dial
						' code and the follow relay number equals this relay's number.
						If (RelayDesc = Rel848.FollowCode And m_RelayNum = Rel848.FollowRelay) Then
							success = False
							MsgShown = True
							tmpStr = "A relay cannot be configured to follow itself."
							MsgBox(tmpStr, MsgBoxStyle.Exclamation, "Invalid Settings")
						Else
							'''Check if the relay is being used as a control input
							HasCodeRelay = dbAccess.Inputs848_UsesRelay(RelayDesc, m_RelayNum)
							HasGroup = dbAccess.RelayGroupMems_RelayUsed(RelayDesc, m_RelayNum)
							
							If (HasCodeRelay Or HasGroup) Then
								tmpStr = "This relay is"
								If (HasCodeRelay) Then tmpStr = tmpStr & " programmed for control by an input"
								If (HasGroup) Then
									If (HasCodeRelay) Then tmpStr = tmpStr & " and is"
									tmpStr = tmpStr & " a member of one or more control groups"
								End If
								' With both flags set, the text reads "This relay is programmed
								' for control by an input and is a member of one or more control
								' groups." followed by the question.
								tmpStr = tmpStr & ".  These mappings must be removed in order to follow another relay instead." & vbCrLf & vbCrLf & "Do you want to continue?"
								
								Dim rslt = MsgBox(tmpStr, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Remove Mappings")
								If rslt = MsgBoxResult.No Then
									success = False
									MsgShown = True
								End If
							End If
						End If
					End If
				End If
			End If
			
			
			If success Then
				' lockObj is the same variable later handed to Transaction_Rollback in the Catch
				' block.
				If (Not dbAccess.Transaction_Begin(lockObj)) Then
					success = False
				Else
					Cursor = System.Windows.Forms.Cursors.WaitCursor
					
					If (success = True) Then
						If (dbAccess.Relays848_Update(Rel848) = False) Then
							success = False
						End If
					End If
					
					'''Update the "Update Required" field
					If (success = True) Then
						If (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
							success = False
						End If
					End If
					
					'''Update Device Condition List if description changed
					If (success = True) Then
						' The 3 passed here identifies 848 relays in the code list (the hybrid
						' save passes 6). NeedsUpdate, filled by this call, decides whether the
						' device-condition step below runs.
						If (Not dbAccess.CodeList_UpdateDesc(m_MacNum, m_RelayNum, 3, newName, m_Description, NeedsUpdate)) Then
							success = False
						End If
					End If
					
					If (success = True And NeedsUpdate = True) Then
						'''Set Update Required for Device Condition Data
						If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, ChangedList)) Then
							success = False
						End If
					End If
					
					' HasCodeRelay and HasGroup can only be True if the user accepted removing the
					' mappings, so this cleanup never runs without that confirmation.
					If (success = True And HasCodeRelay = True) Then
						If (dbAccess.Inputs848_CleanRelay(RelayDesc, m_RelayNum, currList) = False) Then
							success = False
						End If
					End If
					
					If (success = True And HasGroup = True) Then
						If (dbAccess.RelayGroupMems_CleanFromGroups(RelayDesc, m_RelayNum, GroupList) = False) Then
							success = False
						End If
					End If
					
					' Any failed step rolls back every write made since Transaction_Begin.
					If (success = False) Then
						dbAccess.Transaction_Rollback()
					Else
						' The function result is now the commit outcome, so a failed commit still
						' returns False.
						Save848Relay = dbAccess.Transaction_Commit
						If Save848Relay Then
							m_Description = newName
							
							If HasGroup Then
								' Removing this relay from its groups may leave some groups with
								' no members.
								CheckForEmptyRelayGroups()
							End If
							
							' updateHash keeps each device from being flagged twice across this
							' device and the three lists. A device is added only when
							' SetUpdateRequired returns True, so a failed call is tried again if
							' the same device appears later.
							Dim updateHash = New HashSet(Of String)
							If frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum) Then
								updateHash.Add(m_MacNum)
							End If
							
							'''Set update required for all controllers using agent list
							For r = 1 To 3
								
								' Walks the devices from the condition list, the cleaned input
								' mappings and the cleaned groups; each list may be Nothing when
								' its step did not run.
								Select Case (r)
									Case 1
										oneList = ChangedList
									Case 2
										oneList = currList
									Case 3
										oneList = GroupList
								End Select
								
								If Not oneList Is Nothing Then
									If (oneList.Count > 0) Then
										For i = 0 To oneList.Count - 1
											tmpStr = oneList.Item(i)
											If Not (updateHash.Contains(tmpStr)) AndAlso frmMaine.DefInstance.SetUpdateRequired(True, tmpStr) Then
												updateHash.Add(tmpStr)
											End If
										Next
									End If
								End If
							Next
						End If
					End If
				End If
			End If
			
			
			
			Return Save848Relay
			
		Catch ex As Exception
			
			' Returns whatever Save848Relay holds, which is False unless the exception came after
			' a successful commit.
			dbAccess.Transaction_Rollback(lockObj)
			Trace.WriteLine(ex.ToString)
			Return Save848Relay
			
		Finally
			
			' The change state clears only after a successful save, while the cursor is restored
			' on every path.
			If Save848Relay Then SetChangedState(False)
			Cursor = System.Windows.Forms.Cursors.Default
			
		End Try
		
	End Function
	
	
	
	''' <summary>
	''' Loads the stored relay record and edits it, falling back to a default record when none
	''' exists. Returns success, which is False after any validation failure, cancelled prompt,
	''' database failure or exception.
	''' </summary>
	Private Function SaveHybridRelay(ByRef MsgShown As Boolean) As Boolean
		
		Dim success As Boolean
		Dim lockObj As String = ""
		Dim newName As String
		Dim NeedsUpdate As Boolean
		Dim deleteSchedule As Boolean
		Dim schedChanged As Boolean
		Dim defRelayFunc As Integer
		Dim currRelayRec As DataItems.dbRelay = Nothing
		Dim ChangedList As List(Of String) = Nothing
		Dim sched As DateTime
		Dim allowSchedule As Boolean
		Dim wasSchedule As Boolean
		
		Try
			
			success = True
			MsgShown = False
			
			defRelayFunc = DEVINFO.Item(m_DevType).RelayFuncDefault
			
			If (dbAccess.Relays_GetItem(currRelayRec, m_MacNum, m_RelayNum) = False) Then
				currRelayRec = New DataItems.dbRelay
				InitDefaults(currRelayRec, m_RelayStyle, defRelayFunc)
				currRelayRec.MacNum = m_MacNum
				currRelayRec.RelayNum = m_RelayNum
			End If
			
			' Captured before RelayFunction is overwritten, so it can be compared with
			' allowSchedule to detect a change away from a schedule function.
			wasSchedule = DeviceInfo.IsScheduleRelay(m_RelayStyle, currRelayRec.RelayFunction)
			
			''''Setup String for User Description
			newName = FixStringForTool(txtHybridName.Text)
			currRelayRec.Description = newName
			
			''''Setup Operating Mode
			If (cboHybridFunction.SelectedIndex >= 0) Then
				' With no function selected, the device's default relay function is saved.
				currRelayRec.RelayFunction = DirectCast(cboHybridFunction.SelectedItem, clsItemForList).ItemVal
			Else
				currRelayRec.RelayFunction = defRelayFunc
			End If
			
			''''Schedule enable/disable
			If DeviceInfo.IsScheduleRelay(m_RelayStyle, currRelayRec.RelayFunction) Then
				allowSchedule = True
				currRelayRec.ScheduleEnable = chkScheduleEnable.Checked
			Else
				currRelayRec.ScheduleEnable = False
			End If
			
			''''Clock Config
			currRelayRec.ClockType = 0
			currRelayRec.PulseHour = 0
			currRelayRec.PulseMins = 0
			currRelayRec.PulseSecs = 0
			currRelayRec.PulseDuration = 0
			If (DeviceInfo.IsClockCtrlRelay(m_RelayStyle, currRelayRec.RelayFunction)) AndAlso (cboClockType.SelectedItem IsNot Nothing) Then
				currRelayRec.ClockType = DirectCast(cboClockType.SelectedItem, clsItemForList).ItemVal
				If currRelayRec.ClockType = RelayClockTypes.ClockOADP Then
					' Example: a picker showing 07:30:15 stores PulseHour 7, PulseMins 30 and
					' PulseSecs 15.
					sched = dtpPulseStart.Value
					currRelayRec.PulseHour = sched.Hour
					currRelayRec.PulseMins = sched.Minute
					currRelayRec.PulseSecs = sched.Second
					currRelayRec.PulseDuration = dpPulseDuration.Duration
				End If
			End If
			
			''''Check for existing schedule events
			If (wasSchedule And Not allowSchedule) AndAlso (dbAccess.RelaySchedule_GetNumEvents(m_MacNum, m_RelayNum) > 0) Then
				Dim msgRslt = MsgBox("Schedule events for this relay will no longer be activated.  Do you want to delete these events from the schedule?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Delete Schedule Events")
				Select Case msgRslt
					Case MsgBoxResult.Yes
						deleteSchedule = True
					Case MsgBoxResult.No
						deleteSchedule = False
					Case Else
						success = False
						MsgShown = True
				End Select
			End If
			
			
			''''Save changes to the database
			If success Then
				If Not dbAccess.Transaction_Begin(lockObj) Then
					success = False
				Else
					'''Perform required database updates
					If (success = True) Then
						If (Not dbAccess.Relays_AddEdit(currRelayRec)) Then
							success = False
						End If
					End If
					
					If (success) AndAlso (deleteSchedule) Then
						If (Not dbAccess.RelaySchedule_DeleteRelay(m_MacNum, m_RelayNum, schedChanged)) Then
							success = False
						End If
					End If
					
					''''Have to mess with card icon on Enterprise
					If (success) AndAlso (m_RelayStyle = RelayStyles.HybridCPU) AndAlso (currRelayRec.RelayFunction = RelayFuncsHybridCPU.CardFault) Then
						If (Not dbAccess.HybridProps_SetCardFaults(m_MacNum, True)) Then
							success = False
						End If
					End If
					
					'''Update Device Condition List if description changed
					If (success) Then
						If (Not dbAccess.CodeList_UpdateDesc(m_MacNum, m_RelayNum, 6, newName, m_Description, NeedsUpdate)) Then
							success = False
						End If
					End If
					
					If (success AndAlso NeedsUpdate) Then
						'''Set Update Required for Device Condition Data
						If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, ChangedList)) Then
							success = False
						End If
					End If
					
					'''Update the "Update Required" field
					If (success) Then
						If (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
							success = False
						End If
					End If
					
					'''Commit changes to the database
					If (Not success) Then
						dbAccess.Transaction_Rollback()
					ElseIf (Not dbAccess.Transaction_Commit) Then
						success = False
					Else
						
						'''Update successfull, update form control values
						m_Description = newName
						
						frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
						' ChangedList is still Nothing here when the description did not require a
						' device-condition update.
						frmMaine.DefInstance.SetListUpdateRequired(True, ChangedList)
						
						SetChangedState(False)
						' After the events are deleted, the displayed event count is reset to 0 to
						' match.
						If deleteSchedule Then SetNumScheduleEvents(0)
					End If
				End If
			End If
			
			Return success
			
		Catch ex As Exception
			
			' Rolls back any open transaction and reports failure; MsgShown stays as set before
			' the exception.
			success = False
			dbAccess.Transaction_Rollback(lockObj)
			Trace.WriteLine(ex.ToString)
			
		End Try
		
		Return success
		
	End Function
	
	''' <summary>
	''' Edits the stored relay record, or a default one, and writes the supervision list and the
	''' device-level door time and relay tone that go with the chosen function. Returns True only
	''' after a successful commit.
	''' </summary>
	Private Function SaveStandardRelay(ByRef MsgShown As Boolean) As Boolean
		
		Dim success As Boolean
		Dim supervise As Boolean
		Dim HasSuperList As Boolean
		Dim DoorTime As Integer
		Dim RelayTone As String
		Dim CallerIP As String
		Dim lockObj As String = ""
		Dim IgnoreCount As Boolean
		Dim defRelayFunc As Integer
		Dim FormFuncVal As Boolean
		Dim UseDefault As Boolean
		Dim tmpInt As Integer
		Dim delayVal As Integer
		Dim item As ListViewItem
		Dim currRelayRec As DataItems.dbRelay = Nothing
		Dim currSuperRec As DataItems.dbRelaySupervise = Nothing
		Dim CallerList As HashSet(Of String)
		Dim SuperList As List(Of DataItems.dbRelaySupervise)
		
		Try
			
			success = True
			MsgShown = False
			defRelayFunc = DEVINFO.Item(m_DevType).RelayFuncDefault
			SuperList = New List(Of DataItems.dbRelaySupervise)
			
			'''DOOR TIME
			If (cboDoorTime.SelectedItem Is Nothing) Then
				' With nothing selected, the door time defaults to 5 and the relay tone to "#";
				' these are saved only for the OnDTMF function.
				DoorTime = 5
			Else
				DoorTime = Val(cboDoorTime.SelectedItem)
			End If
			
			'''RELAY TONE
			If (cboRelayTone.SelectedItem Is Nothing) Then
				RelayTone = "#"
			Else
				RelayTone = CType(cboRelayTone.SelectedItem, clsItemForStrList).ItemVal
			End If
			
			If (dbAccess.Relays_GetItem(currRelayRec, m_MacNum, m_RelayNum) = False) Then
				currRelayRec = New DataItems.dbRelay
				InitDefaults(currRelayRec, RelayStyles.Standard, defRelayFunc)
				currRelayRec.MacNum = m_MacNum
				currRelayRec.RelayNum = m_RelayNum
			Else
				' Clears the function-specific fields of an existing record, with priorities reset
				' to 0 through 99. Only fields that apply to the newly chosen function are set
				' again below, so values from an earlier function are not kept.
				currRelayRec.FailThreshold = 0
				currRelayRec.NotifyDelay = 0
				currRelayRec.DoorTime = 0
				currRelayRec.RelayTone = String.Empty
				currRelayRec.LowerPriority = 0
				currRelayRec.UpperPriority = 99
			End If
			
			''''Setup Operating Mode
			If (cboStndFunction.SelectedIndex >= 0) Then
				tmpInt = DirectCast(cboStndFunction.SelectedItem,  clsItemForList).ItemVal
			Else
				tmpInt = defRelayFunc
			End If
			currRelayRec.RelayFunction = tmpInt
			
			''''Handle Channel value
			UseDefault = False
			' With no channel selected, or for a Supervise relay, the channel defaults to the relay
			' number when the list is that long, and to 0 otherwise.
			If cboChannel.SelectedIndex < 0 Then
				' Card not selected.  If changing to relay function, set default value
				UseDefault = True
				
			ElseIf (tmpInt = RelayFuncsStnd.Supervise) Then
				UseDefault = True
				
			Else
				currRelayRec.Channel = cboChannel.SelectedIndex
			End If
			
			' Example: relay 2 with 4 channel entries gets channel 2, while relay 5 with 4 entries
			' gets channel 0.
			If (UseDefault = True) Then
				If (m_RelayNum < cboChannel.Items.Count) Then
					currRelayRec.Channel = m_RelayNum
				Else
					currRelayRec.Channel = 0
				End If
			End If
			
			''''Setup door time values
			If ((m_AllowDoorTime) And (m_LocalDoorTime) And (tmpInt = RelayFuncsStnd.OnDTMF)) Then
				currRelayRec.DoorTime = DoorTime
			End If
			
			''''Setup relay tone values
			If ((m_AllowRelayTone) And (m_LocalRelayTone) And (tmpInt = RelayFuncsStnd.OnDTMF)) Then
				currRelayRec.RelayTone = RelayTone
			End If
			
			
			'''SUPERVISION
			If (tmpInt = RelayFuncsStnd.Supervise) Then
				
				' When local supervision is off, no callers are collected and the fail threshold
				' and notify delay fall back to their defaults.
				supervise = UseLocalSupervision()
				
				''''Setup callers for supervision
				CallerList = New HashSet(Of String)
				
				If supervise Then
					' The caller IP comes from column 1 of each checked row; the HashSet makes
					' sure each IP gets only one supervise record even if it is listed twice.
					For Each item In lvSuper.Items
						If item.Checked Then
							CallerIP = item.SubItems.Item(1).Text
							If Not (CallerList.Contains(CallerIP)) Then
								CallerList.Add(CallerIP)
								
								currSuperRec = New DataItems.dbRelaySupervise
								currSuperRec.MacNum = m_MacNum
								currSuperRec.RelayNum = m_RelayNum
								currSuperRec.IPAddr = CallerIP
								SuperList.Add(currSuperRec)
								
							End If
						End If
					Next
				End If
				
				'''Setup the allowed failures if enabled
				If (DEVINFO(m_DevType).RelayFailThreshold.HasFeature(m_VersObj)) Then
					' Devices with the fail-threshold feature get 2 unless supervision is on and a
					' value is selected.
					currRelayRec.FailThreshold = 2
					If (supervise) AndAlso (cboFailThreshold.SelectedIndex >= 0) Then currRelayRec.FailThreshold = CInt(cboFailThreshold.SelectedItem)
				End If
				
				'''Setup notification delay if enabled
				If (m_AllowNotifyDelay) Then
					currRelayRec.NotifyDelay = 0
					' IsDigitString is checked before CInt so non-numeric text leaves the delay at
					' 0. Example: "450" is clamped to 300, and the text box is then rewritten to
					' "300" so it shows the stored value.
					If (supervise) AndAlso (IsDigitString(txtNotifyDelay.Text)) Then
						delayVal = CInt(txtNotifyDelay.Text)
						If (delayVal < 0) Then
							delayVal = 0
						ElseIf (delayVal > 300) Then
							delayVal = 300
						End If
						currRelayRec.NotifyDelay = delayVal
					End If
					If StrComp(txtNotifyDelay.Text, CStr(currRelayRec.NotifyDelay), CompareMethod.Binary) <> 0 Then txtNotifyDelay.Text = CStr(currRelayRec.NotifyDelay)
				End If
			End If
			
			' FormFuncVal records that the priority controls were read; when it stays False, the
			' priority controls are reset after the commit.
			If (tmpInt = RelayFuncsStnd.OnCall) AndAlso (m_AllowPriority) Then
				FormFuncVal = True
				currRelayRec.LowerPriority = GetMinPriority
				currRelayRec.UpperPriority = GetMaxPriority
				
				If (currRelayRec.LowerPriority > currRelayRec.UpperPriority) Then
					success = False
					MsgShown = True
					MsgBox("The Minimum Priority cannot be greater than the Maximum.", MsgBoxStyle.Exclamation, "Invalid Settings")
				End If
			End If
			
			
			''''Save changes to the database
			If (success) Then
				If Not dbAccess.Transaction_Begin(lockObj) Then
					success = False
				Else
					
					''''Perform required database updates
					If ((success = True) AndAlso (Not dbAccess.RelaySupervise_DeleteForRelay(m_MacNum, m_RelayNum))) Then
						success = False
					End If
					If (success = True AndAlso (Not dbAccess.Relays_AddEdit(currRelayRec))) Then
						success = False
					End If
					If (success = True) AndAlso (tmpInt = RelayFuncsStnd.Supervise) AndAlso ((Not SuperList Is Nothing) AndAlso (SuperList.Count > 0)) Then
						' HasSuperList later decides whether the transfer button is shown.
						HasSuperList = True
						If (success = True) AndAlso (Not dbAccess.RelaySupervise_Add(SuperList)) Then
							success = False
						End If
						If ((success = True) AndAlso (Not dbAccess.RelaySupervise_DeleteConflicts(m_MacNum, m_RelayNum))) Then
							success = False
						End If
					End If
					
					If success Then
						' OnDTMF writes a non-local door time and relay tone at device level. For
						' other functions on devices without split door unlock, the reset helpers
						' run instead. IgnoreCount is filled by those helpers but not read
						' afterwards.
						If (tmpInt = RelayFuncsStnd.OnDTMF) Then
							
							'''On external door time, update the door time
							If ((m_AllowDoorTime) And (Not m_LocalDoorTime)) Then
								If (Not dbAccess.Properties_SetDoorTime(m_MacNum, DoorTime)) Then
									success = False
								End If
							End If
							
							
							'''On external relay tones, update the relay tone
							If ((m_AllowRelayTone) And (Not m_LocalRelayTone)) Then
								If (Not dbAccess.SIPChannels_SetRelayTone(m_MacNum, RelayTone)) Then
									success = False
								End If
							End If
							
						ElseIf (Not DEVINFO(m_DevType).SplitDoorUnlock) Then
							'''Not switching to a NC relay, reset door time if VIP-902B
							If m_AllowDoorTime AndAlso Not dbAccess.Properties_ResetTBDoorTimeUnused(m_MacNum, IgnoreCount) Then
								success = False
							End If
							
							'''Not switching to a NC relay, reset relay tone if VIP-902B
							If m_AllowRelayTone Then
								If Not dbAccess.SIPChannels_ResetRelayToneUnused(m_MacNum, IgnoreCount) Then
									success = False
								End If
							End If
						End If
						
					End If
					
					'''Update the "Update Required" field
					If (success) Then
						If (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
							success = False
						End If
					End If
					
					'''Commit changes to the database
					If (Not success) Then
						dbAccess.Transaction_Rollback()
					ElseIf (Not dbAccess.Transaction_Commit) Then
						success = False
					Else
						'''Transaction successful
						
						frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
						
						' m_IgnoreClicks suppresses the form's own click handling while the
						' priority lists are refilled; Finally also clears it in case an exception
						' leaves it set.
						If (Not FormFuncVal) Then
							m_IgnoreClicks = True
							InitMinPriority()
							InitMaxPriority()
							SetFullRangeState()
							m_IgnoreClicks = False
						End If
						
						SetChangedState(False)
						SetupSuperWarning(tmpInt, supervise)
						If (Not supervise) Then PanelStndSuper.Visible = False
						' The transfer button is shown only when the device supports IP
						' supervision and a caller list was saved.
						If (m_HasDevSuperIP = True) And (HasSuperList = True) Then
							cmdSuperTransfer.Visible = True
						Else
							cmdSuperTransfer.Visible = False
						End If
					End If
				End If
			End If
			
			Return success
			
		Catch ex As Exception
			
			success = False
			dbAccess.Transaction_Rollback(lockObj)
			Trace.WriteLine(ex.ToString)
			Return False
			
		Finally
			
			m_IgnoreClicks = False
			
		End Try
		
	End Function
	
	''' <summary>
	''' Leaves the clock type list unchanged when it has no items.
	''' </summary>
	Private Sub SelectFirstClockType()
		Try
			
			If (cboClockType.Items.Count > 0) Then
				cboClockType.SelectedIndex = 0
			End If
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			
		End Try
	End Sub
	''' <summary>
	''' True marks unsaved edits: it enables Apply and Cancel, disables the transfer button and
	''' tells the main window changes are pending. False reverses all of these. Returns False only
	''' if an exception occurs.
	''' </summary>
	Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
		Try
			
			frmMaine.DefInstance.SetChangesPending(ChangedState)
			cmdSuperTransfer.Enabled = Not ChangedState 'If true, is disabled
			cmdApply.Enabled = ChangedState 'If true, is enabled
			cmdCancel.Enabled = ChangedState 'If true, is enabled
			m_InfoChanged = ChangedState
			
			Return True
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			Return False
			
		End Try
		
	End Function
	
	''' <summary>
	''' Every flag is reset to False first, so a device of another style never keeps flags from a
	''' previously shown device. A failed feature-set read makes the result False, but the remaining
	''' flags are still computed.
	''' </summary>
	Private Function SetDeviceVariables(ByVal BoxRec As dbBox) As Boolean
		
		Try
			
			SetDeviceVariables = True
			
			'''Initialize Variables
			m_HasVPH = False
			m_Ext848Values = False
			m_DevSuperActive = False
			m_HasDevSuperMain = False
			m_HasDevSuperIP = False
			m_HasSIPActiveTime = False
			m_AllowNotifyDelay = False
			m_AllowPriority = False
			m_AllowDoorTime = False
			m_AllowRelayTone = False
			m_LocalDoorTime = False
			m_LocalRelayTone = False
			m_FeatSet = Nothing
			
			''''Base Values
			m_DevType = BoxRec.DevType
			m_VersObj = BoxRec.GetVersion()
			m_RelayStyle = DEVINFO(m_DevType).RelayStyle
			
			'''Get device feature set
			If (Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, Nothing, False)) Then
				SetDeviceVariables = False
			End If
			
			' Only 848-type and Standard relays get capability flags here; any other style keeps
			' every flag False.
			If (m_RelayStyle = RelayStyles.Type848) Then
				m_Ext848Values = DEVINFO(m_DevType).Ext848Values.HasFeature(m_VersObj)
				m_HasSIPActiveTime = DEVINFO(m_DevType).SIPControl.HasFeature(m_VersObj)
				m_HasVPH = DEVINFO(m_DevType).AllowVPH(m_FeatSet, m_VersObj)
				
			ElseIf (m_RelayStyle = RelayStyles.Standard) Then
				m_AllowNotifyDelay = DEVINFO(m_DevType).SuperRelayDelay.HasFeature(m_FeatSet, m_VersObj)
				m_AllowPriority = DEVINFO(m_DevType).RelayPriority.HasFeature(m_FeatSet, m_VersObj)
				m_HasDevSuperMain = DEVINFO(m_DevType).DevSuper_Main.HasFeature(m_FeatSet, m_VersObj)
				If (m_HasDevSuperMain) Then
					m_HasDevSuperIP = DEVINFO(m_DevType).DevSuper_IPMode.HasFeature(m_FeatSet, m_VersObj)
					m_DevSuperActive = GetDevSuperActive()
				End If
				
				' A local door time or relay tone implies both the Allow and Local flags.
				If (DEVINFO(m_DevType).UseLocalDoorTime(m_FeatSet, m_VersObj)) Then
					m_AllowDoorTime = True
					m_LocalDoorTime = True
				End If
				If DEVINFO(m_DevType).UseLocalRelayTone(m_FeatSet, m_VersObj) Then
					m_AllowRelayTone = True
					m_LocalRelayTone = True
				End If
				
			End If
			
			' Here a door time or relay tone can be allowed without being local; the save then
			' writes it to the device-wide property instead of the relay record.
			If (m_RelayStyle = RelayStyles.Standard) AndAlso (Not DEVINFO(m_DevType).SplitDoorUnlock) Then
				If (DEVINFO(m_DevType).DoorTime.HasFeature(m_VersObj)) Then
					m_AllowDoorTime = True
				End If
				If (DEVINFO(m_DevType).SIPRelayTone.HasFeature(m_VersObj)) Then
					m_AllowRelayTone = True
				End If
			End If
			
		Catch ex As Exception
			
			SetDeviceVariables = False
			Trace.WriteLine(ex.ToString)
			
		End Try
		
	End Function
	
	''' <summary>
	''' Enables the Full Range button only when the priority range is narrowed. Example: with five
	''' items, minimum index 0 and maximum index 4 leave it disabled, while maximum index 3 enables
	''' it. Finally applies the result even after an exception.
	''' </summary>
	Private Sub SetFullRangeState()
		
		Dim FullRange As Boolean
		FullRange = False
		
		Try
			
			If ((Not FullRange) AndAlso (cboMinPriority.Items.Count > 0)) Then
				If (cboMinPriority.SelectedIndex <> 0) Then FullRange = True
			End If
			
			If ((Not FullRange) AndAlso (cboMaxPriority.Items.Count > 0)) Then
				If (cboMaxPriority.SelectedIndex <> cboMaxPriority.Items.Count - 1) Then FullRange = True
			End If
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			
		Finally
			
			cmdFullRange.Enabled = FullRange
			
		End Try
		
	End Sub
	
	''' <summary>
	''' Sets the tab count, hides the main and button panels when there are no relays, and takes
	''' m_RelayNum from the selected tab index, or 0. Finally copies the result to m_LastRelay on
	''' every path.
	''' </summary>
	Private Function SetNumRelays(ByVal NumRelays As Integer) As Boolean
		Try
			
			Dim success As Boolean = True
			If Not SetNumTabs(NumRelays) Then success = False
			
			If NumRelays > 0 Then
				PanelMain.Visible = True
				PanelButtons.Visible = True
				m_RelayNum = If(TabControl1.SelectedTab IsNot Nothing, TabControl1.SelectedIndex, 0)
			Else
				PanelMain.Visible = False
				PanelButtons.Visible = False
				m_RelayNum = 0
			End If
			
			Return success
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			Return False
			
		Finally
			
			m_LastRelay = m_RelayNum
			
		End Try
	End Function
	
	
End Class
