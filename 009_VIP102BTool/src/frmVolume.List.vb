#Region " Imports "

Imports Nortavio.Common
Imports VIP102BTool.VoipComm
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

#End Region

Partial Friend Class frmVolume
	Inherits System.Windows.Forms.Form

#Region " Class Data "

#End Region

#Region " Form Event Handlers "

	''' <summary>
	''' Returns False if any step failed. DoneCommand is True when no command is active or no MACs
	''' are still working. ActiveMessage returns the message ID as it stands when the lock is
	''' released, which is 0 once the command is done.
	''' </summary>
	Private Function CheckForDoneCommand(ByRef DoneCommand As Boolean, ByRef ActiveMessage As Integer) As Boolean

		Const METHOD_NAME As String = "CheckForDoneCommand"

		Dim bRetVal As Boolean
		Dim i As Integer
		Dim sMac As String
		Dim sItemKey As String
		Dim sErrMsg As String
		Dim eComd As CmdTypes
		Dim udCmd As clsVolCommand
		Dim udArgs As ListUpdateArgs
		Dim AnyFailed As Boolean
		Dim ChanFlgs As List(Of Boolean) = Nothing

		Try

			bRetVal = True

			DoneCommand = False
			ActiveMessage = 0

			sErrMsg = ""

			'Enter lock to make sure the udp thread does not change the active
			'message while we are checking the working macs or incrementing the 
			'return code count
			SyncLock m_ActiveLock

				ActiveMessage = m_ActiveMessage
				eComd = m_ActiveCommand

				If eComd = CmdTypes.None Then
					'No command was active, so done
					DoneCommand = True

				ElseIf m_WorkingMacs.Count = 0 Then
					'No more waiting macs, so done
					DoneCommand = True

				End If

				If DoneCommand Then

					'check for any macs that didn't respond
					If m_ActiveMacs.Count > 0 Then

						' Every MAC still in m_ActiveMacs has its flagged channels marked as
						' failed. This runs inside m_ActiveLock so the udp thread cannot change
						' the sets while they are read.
						For Each sMac In m_ActiveMacs

							Try

								'Check for error and update items for that device
								If Not m_VolCommands.ContainsKey(sMac) Then
									'Problem here...continue processing other macs
									bRetVal = False
									' A MAC without a command entry counts as a failure, but the
									' other MACs are still processed.
									m_AnyFailed = True

								Else
									udCmd = m_VolCommands(sMac)

									ChanFlgs = udCmd.ChannelFlags

									' MACs with no channel flagged skip the row updates, but their
									' message data is still cleared.
									If ChanFlgs IsNot Nothing AndAlso ChanFlgs.Count > 0 AndAlso ChanFlgs.Contains(True) Then

										For i = 0 To ChanFlgs.Count - 1

											Try

												'Only process if set in the command
												If ChanFlgs(i) Then
													' Channel flags are indexed by channel number,
													' matching the keys FillList builds from
													' dbVolume.Channel.
													sItemKey = BuildItemKey(sMac, i)

													'Set everything not yet finalized to Failed state
													udArgs = New ListUpdateArgs()
													udArgs.WaitForDone = False

													' A finalize failure colors the whole row and
													' refreshes its state. Other commands put the row
													' back to AdjPending and color only the volume types
													' that were both flagged in the command and allowed
													' on that channel.
													If udCmd.FinalizeFlag Then
														udArgs.RefreshVolState = True
														udArgs.UseAllChangedColor(FAILURE_COLOR)
														m_AnyFailed = True

													Else

														If udCmd.InputFlag AndAlso udCmd.IsVolumeAllowed(i, VolumeTypes.RecVol) Then
															udArgs.UseVolState(clsVolStates.VolStates.AdjPending)
															udArgs.UseInputColor(FAILURE_COLOR)
															m_AnyFailed = True
														End If

														If udCmd.OutputFlag AndAlso udCmd.IsVolumeAllowed(i, VolumeTypes.XmtVol) Then
															udArgs.UseVolState(clsVolStates.VolStates.AdjPending)
															udArgs.UseOutputColor(FAILURE_COLOR)
															m_AnyFailed = True
														End If

														If udCmd.PageFlag AndAlso udCmd.IsVolumeAllowed(i, VolumeTypes.PageVol) Then
															udArgs.UseVolState(clsVolStates.VolStates.AdjPending)
															udArgs.UsePageColor(FAILURE_COLOR)
															m_AnyFailed = True
														End If

														If udCmd.ExtRecFlag AndAlso udCmd.IsVolumeAllowed(i, VolumeTypes.ExtRecVol) Then
															udArgs.UseVolState(clsVolStates.VolStates.AdjPending)
															udArgs.UseExtRecColor(FAILURE_COLOR)
															m_AnyFailed = True
														End If

														If udCmd.ExtXmtFlag AndAlso udCmd.IsVolumeAllowed(i, VolumeTypes.ExtXmtVol) Then
															udArgs.UseVolState(clsVolStates.VolStates.AdjPending)
															udArgs.UseExtXmtColor(FAILURE_COLOR)
															m_AnyFailed = True
														End If

													End If

													'Update the given item
													UpdateListByKey(sItemKey, udArgs)

												End If

											Catch ex As Exception
												bRetVal = False
												m_AnyFailed = True
												Trace.WriteLine(ex.ToString())
											End Try

										Next 'i channel loop

									End If

									If udCmd.MessageID <> 0 Then
										'Make sure the command no longer references a message ID
										udCmd.ClearMessageData()
										m_VolCommands(sMac) = udCmd
									End If

								End If

							Catch ex As Exception
								bRetVal = False
								m_AnyFailed = True
								Trace.WriteLine(ex.ToString())
							End Try

						Next 'sMac loop

					End If

					'No longer monitoring command responses
					myUDPComm.BufferData = False
					'Set these values because we are done
					m_ActiveMessage = 0
					' Cleared before leaving the lock, so later responses find no MACs to match.
					m_ActiveMacs.Clear()
					m_WorkingMacs.Clear()

					If eComd = CmdTypes.Commit Or eComd = CmdTypes.Cancel Then

						'If commit or cancel, handle db call and list states here
						If Not SaveChangesToDB(eComd, False) Then
							bRetVal = False
							m_AnyFailed = True
						Else

							'If all changes were committed or canceled OK, set the command items back to unchanged
							If Not AnyChangedInList() Then
								' m_AnyFailed is cleared only when nothing in the list is still
								' changed. A successful database save then discards failure colors
								' set for unresponsive devices above.
								SetupInfoChanged(False)
								m_AnyFailed = False
							End If

						End If

					End If

					'Clear the active command value
					m_ActiveCommand = CmdTypes.None

					' When another command is already pending, the status labels, the failure flag
					' reset and the done signal all wait for it. m_AnyFailed therefore carries
					' over, and the final label reports a failure from any command in the chain.
					If m_PendingCommand = CmdTypes.None Then
						sErrMsg = GetCommandErrorMsg(eComd)
						'Ok to reset the labels now
						SetupCommandState(CmdTypes.None, m_AnyFailed, sErrMsg)
						' Reset after the failure is reported, so the next command starts clean.
						m_AnyFailed = False
						' This is the only place the done signal is set.
						m_DoneSignal.Set()
					End If

				End If

				'Set this value before leaving the lock
				ActiveMessage = m_ActiveMessage

			End SyncLock

		Catch ex As Threading.ThreadInterruptedException
			'do nothing this could happen if the VolTest thread completes all pending commands while
			'one is waiting for the Done Signal; signal is sent with the command processing is finished;
			'and the Interrupt command is done while still waiting
			bRetVal = False
		Catch ex As Threading.ThreadAbortException
			'do nothing this could happen if the VolTest thread completes all pending commands while
			'one is waiting for the Done Signal; signal is sent with the command processing is finished;
			'and the Abort thread is done while still waiting
			bRetVal = False
		Catch ex As Exception
			bRetVal = False
			Trace.WriteLine(ex.ToString())
		End Try

		Return bRetVal

	End Function

	''' <summary>
	''' Marshals the close to the UI thread. BeginInvoke returns without waiting for the form to
	''' close.
	''' </summary>
	Private Sub CloseThisForm()

		Try

			If Me.InvokeRequired Then
				Me.BeginInvoke(New CloseThisFormDelegate(AddressOf CloseThisForm))
			Else
				Me.Close()
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try

	End Sub

	Private Function FillList() As Boolean

		Const METHOD_NAME As String = "FillList"

		Dim bRetVal As Boolean
		Dim bPrevIgnoreClicks As Boolean

		Dim sMac As String
		Dim sItem As String
		Dim sIPAddr As String
		Dim sBoxName As String
		Dim sItemKey As String
		Dim sPortIndxStr As String

		Dim eType As Integer
		Dim iChannel As Integer
		Dim iRecVol As Integer
		Dim iXmtVol As Integer
		Dim iPageVol As Integer
		Dim iExtRecVol As Integer
		Dim iExtXmtVol As Integer

		Dim iNumPageGlobal As Integer

		Dim bValidItem As Boolean
		Dim bHasInput As Boolean
		Dim bHasOutput As Boolean
		Dim bHasPage As Boolean
		Dim bHasExtRec As Boolean
		Dim bHasExtXmt As Boolean
		Dim bHasGlobalPage As Boolean

		Dim bHasRealTime As Boolean
		Dim bIsOneWay As Boolean
		Dim bIsLineOut As Boolean

		Dim udVers As Version

		Dim fsFeatures As FeatureSet
		Dim eVolState As clsVolStates.VolStates
		Dim lviVolume As ListViewItem

		Dim udCmd As clsVolCommand
		Dim dbVolume As dbChannelVolume
		Dim hsAllowedTypes As HashSet(Of VolumeTypes)

		Dim udFeaturesList As List(Of DeviceEnums.FeatureTypes)
		Dim udCheckMacs As HashSet(Of String)
		Dim udAllowTypes As HashSet(Of VolumeTypes)

		Dim udVolumeList As List(Of dbChannelVolume) = Nothing
		Dim udFeaturesDict As Dictionary(Of String, FeatureSet) = Nothing

		Try

			bRetVal = True

			'force ignore clicks to avoid re-processing events
			bPrevIgnoreClicks = m_IgnoreClicks
			m_IgnoreClicks = True

			m_AnyInput = False
			m_AnyOutput = False
			m_AnyPage = False
			m_AnyExtRec = False
			m_AnyExtXmt = False
			m_AllGlobalPage = False

			'Re-create the dictionary
			If m_VolCommands Is Nothing Then
				m_VolCommands = New Dictionary(Of String, clsVolCommand)()
			Else
				m_VolCommands.Clear()
			End If

			'need to set the begin update method here so the
			'data clear is not seen by the user
			lv1.BeginUpdate()

			' A failed clear is recorded, but the list is still rebuilt.
			If Not m_ListTracker.ClearList() Then bRetVal = False

			lv1.BackColor = System.Drawing.SystemColors.Window
			lv1.ForeColor = System.Drawing.SystemColors.WindowText
			lv1.CheckBoxes = True
			lv1.View = View.Details
			lv1.FullRowSelect = True
			lv1.MultiSelect = False
			lv1.HideSelection = True
			lv1.GridLines = True

			'build the imagelist for the color row because 
			'the CheckBoxes will not be visible initially
			If Not BuildImageList() Then bRetVal = False

			If m_SingleDevice Then
				If Not dbAccess.Channels_GetVolumes(Me.SingleMac, udVolumeList) Then bRetVal = False
			Else
				If Not dbAccess.Channels_GetVolumes(udVolumeList) Then bRetVal = False
			End If

			'fill the list
			If bRetVal AndAlso udVolumeList.Count > 0 Then

				'get the features that have the allow all volume flag
				udFeaturesList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VolumeControls)
				'get the list of all macs in the table
				udCheckMacs = New HashSet(Of String)
				If m_SingleDevice Then
					udCheckMacs.Add(Me.SingleMac)
				End If
				If Not dbAccess.Features_GetMultiSet(udFeaturesDict, udFeaturesList, udCheckMacs, False) Then
					bRetVal = False
				Else

					'build the rows of the listview from the volume data
					For Each dbVolume In udVolumeList

						bValidItem = False
						bHasInput = False
						bHasOutput = False
						bHasPage = False
						bHasExtRec = False
						bHasExtXmt = False
						bHasRealTime = False
						bHasGlobalPage = False
						fsFeatures = Nothing
						sItemKey = String.Empty
						eVolState = clsVolStates.VolStates.Unchanged

						sMac = dbVolume.MacNum
						eType = dbVolume.DevType
						sIPAddr = dbVolume.IPAddr
						iChannel = dbVolume.Channel
						sBoxName = dbVolume.BoxName

						iRecVol = dbVolume.RecVol
						iXmtVol = dbVolume.XmtVol
						iPageVol = dbVolume.PageVol
						iExtRecVol = dbVolume.ExtRecVol
						iExtXmtVol = dbVolume.ExtXmtVol

						bIsOneWay = dbVolume.OneWayFlag
						bIsLineOut = dbVolume.LineOutFlag

						udVers = dbVolume.GetVersion()
						hsAllowedTypes = New HashSet(Of VolumeTypes)

						' A blank box name falls back to the MAC.
						If Len(sBoxName) = 0 Then
							sBoxName = sMac
						End If

						' In single device mode only rows for SingleMac are kept. Otherwise,
						' device types excluded from global volumes are dropped.
						If m_SingleDevice Then
							'If this is a single device, then exit if not the right MAC address
							If sMac = Me.SingleMac Then
								bValidItem = True
								sItemKey = BuildItemKey(sMac, iChannel)
							End If

						Else
							'Determine if banks are excluded
							If Not DEVINFO.Item(eType).ExcludeFromGlobalVolumes Then
								bValidItem = True
								sItemKey = BuildItemKey(sMac, iChannel)
							End If
						End If

						If bValidItem And Not String.IsNullOrWhiteSpace(sItemKey) Then

							If udFeaturesDict IsNot Nothing AndAlso udFeaturesDict.ContainsKey(sMac) Then
								fsFeatures = udFeaturesDict(sMac)
							End If

							'Check to see if the all page vol default to Yes feature is enabled
							bHasGlobalPage = DEVINFO(eType).GlobalPageVol.HasFeature(fsFeatures, udVers)

							'determine if real time volume control is available
							If m_RealTimeAvail AndAlso Not DeviceInfo.IsSampleDevice(sMac) AndAlso dbVolume.WasVerified AndAlso
							  DEVINFO(eType).RealTimeVolume.HasFeature(udVers) AndAlso DEVINFO(eType).ChannelPaging.HasFeature(udVers) Then
								bHasRealTime = True
							End If

							eVolState = VOL_STATES.GetVolState(sMac, iChannel)

							lviVolume = New ListViewItem("")

							lviVolume.Name = sItemKey					'need a constant string for the Name field for debugging
							' The row Tag holds the real time flag. The image index and the check
							' subitem tag encode the same flag.
							lviVolume.Tag = bHasRealTime
							lviVolume.UseItemStyleForSubItems = False
							lviVolume.ImageIndex = If(bHasRealTime, 1, 0)
							lviVolume.SubItems.Item(chCheck.Index).Tag = If(bHasRealTime, 1, 2)

							' The order of SubItems.Add defines the column positions that
							' chStatus, chChannel and the update args rely on. Do not reorder.
							lviVolume.SubItems.Add("")
							lviVolume.SubItems.Item(chStatus.Index).Tag = eVolState
							lviVolume.SubItems.Item(chStatus.Index).BackColor = GetStateColor(eVolState)

							lviVolume.SubItems.Add(sBoxName)

							sPortIndxStr = DEVINFO.GetPortIndexString(eType, iChannel, -1)
							lviVolume.SubItems.Add(sPortIndxStr)

							lviVolume.SubItems.Item(chChannel.Index).Tag = iChannel

							lviVolume.SubItems.Add(dbVolume.DialCode)
							lviVolume.SubItems.Add(dbVolume.Description)

							If AllowVolumeType(eType, fsFeatures, udVers, iChannel, bIsOneWay, bIsLineOut, VolumeTypes.RecVol) Then
								m_AnyInput = True
								bHasInput = True
								hsAllowedTypes.Add(VolumeTypes.RecVol)
								lviVolume.SubItems.Add(CStr(iRecVol))
							Else
								' Disallowed types still get an empty cell, so later columns stay
								' aligned.
								lviVolume.SubItems.Add("")
							End If

							If AllowVolumeType(eType, fsFeatures, udVers, iChannel, bIsOneWay, bIsLineOut, VolumeTypes.XmtVol) Then
								m_AnyOutput = True
								bHasOutput = True
								hsAllowedTypes.Add(VolumeTypes.XmtVol)
								lviVolume.SubItems.Add(CStr(iXmtVol))
							Else
								lviVolume.SubItems.Add("")
							End If

							If AllowVolumeType(eType, fsFeatures, udVers, iChannel, bIsOneWay, bIsLineOut, VolumeTypes.PageVol) Then
								m_AnyPage = True
								bHasPage = True
								hsAllowedTypes.Add(VolumeTypes.PageVol)
								lviVolume.SubItems.Add(CStr(iPageVol))
							Else
								lviVolume.SubItems.Add("")
							End If

							If AllowVolumeType(eType, fsFeatures, udVers, iChannel, bIsOneWay, bIsLineOut, VolumeTypes.ExtRecVol) Then
								m_AnyExtRec = True
								bHasExtRec = True
								hsAllowedTypes.Add(VolumeTypes.ExtRecVol)
								lviVolume.SubItems.Add(CStr(iExtRecVol))
							Else
								lviVolume.SubItems.Add("")
							End If

							If AllowVolumeType(eType, fsFeatures, udVers, iChannel, bIsOneWay, bIsLineOut, VolumeTypes.ExtXmtVol) Then
								m_AnyExtXmt = True
								bHasExtXmt = True
								hsAllowedTypes.Add(VolumeTypes.ExtXmtVol)
								lviVolume.SubItems.Add(CStr(iExtXmtVol))
							Else
								lviVolume.SubItems.Add("")
							End If

							lviVolume.SubItems.Add(sMac)
							lviVolume.SubItems.Add(CStr(eType))
							lviVolume.SubItems.Add(sIPAddr)
							' These are second copies of the loaded volumes, kept next to the
							' visible cells that the update args change.
							lviVolume.SubItems.Add(CStr(iRecVol))
							lviVolume.SubItems.Add(CStr(iXmtVol))
							lviVolume.SubItems.Add(CStr(iPageVol))
							lviVolume.SubItems.Add(CStr(iExtRecVol))
							lviVolume.SubItems.Add(CStr(iExtXmtVol))
							' These two cells start at "0", the same value the cancel and finalize
							' args reset the modified and finalized strings to.
							lviVolume.SubItems.Add("0")
							lviVolume.SubItems.Add("0")
							lviVolume.SubItems.Add(BoolToString(bHasInput))
							lviVolume.SubItems.Add(BoolToString(bHasOutput))
							lviVolume.SubItems.Add(BoolToString(bHasPage))
							lviVolume.SubItems.Add(BoolToString(bHasExtRec))
							lviVolume.SubItems.Add(BoolToString(bHasExtXmt))
							lviVolume.SubItems.Add(BoolToString(bHasGlobalPage))

							' Rows with no allowed volume type are neither shown nor given a
							' command.
							If hsAllowedTypes.Count > 0 Then
								'Add the row to the listview
								If Not m_ListTracker.AddItem(lviVolume) Then
									bRetVal = False
								ElseIf bHasGlobalPage Then
									'increment this counter to determine if all channels should set the GlobalPageVol on unchecked volume
									iNumPageGlobal += 1
								End If

								' There is one command per MAC. Later channels only add their
								' allowed types, so HasPageVol, NumChannels and HasExtVols come
								' from the first row seen for that MAC.
								If m_VolCommands.ContainsKey(sMac) Then
									If Not m_VolCommands.Item(sMac).SetAllowedTypes(iChannel, hsAllowedTypes) Then bRetVal = False
								Else
									'Init a new volume command for the mac
									udCmd = New clsVolCommand()
									udCmd.MacNum = sMac
									udCmd.DevType = eType
									udCmd.IPAddr = sIPAddr
									udCmd.HasPageVol = bHasPage

									If Not udCmd.SetNumChannels(dbVolume.NumChannels) Then bRetVal = False
									If Not udCmd.SetAllowedTypes(iChannel, hsAllowedTypes) Then bRetVal = False

									If fsFeatures IsNot Nothing AndAlso fsFeatures.Supports(FeatureTypes.GB_VolumeControls) Then
										udCmd.HasExtVols = True
									End If

									m_VolCommands.Add(sMac, udCmd)
								End If

							End If

						End If

					Next

				End If
			End If

			'make the column size correct for device names
			lv1.Columns(0).Width = -2

			' A partial failure still leaves the rows that loaded in the list.
			FillList = bRetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			' The Finally block still runs, ending the update and restoring the click flag.
			Return False

		Finally

			'add the rows to the control
			lv1.EndUpdate()

			'Save this value since we adjust visible control slider visibility on number devices
			m_SingleOnly = lv1.Items.Count <= 1

			'if all checked items are all page volume default, the set the defaults
			If iNumPageGlobal > 0 AndAlso iNumPageGlobal = lv1.Items.Count Then m_AllGlobalPage = True

			' These run even after a failed or partial fill, so the controls match whatever rows
			' were added.
			AdjustSliderLocations()
			AdjustVisibleControls()
			SetupSelectMode(True)

			' The previous value is restored rather than False, so a caller that was already
			' ignoring clicks keeps doing so.
			m_IgnoreClicks = bPrevIgnoreClicks

		End Try

	End Function

	Private Function FillVolumeTypes(ByVal AllowedItems As List(Of VolumeTypes)) As Boolean

		Const METHOD_NAME As String = "FillVolumeTypes"

		Dim bRetVal As Boolean
		Dim bHasChecked As Boolean
		Dim eType As VolumeTypes
		Dim sItem As String
		Dim hsOrigTypes As HashSet(Of VolumeTypes)
		Dim hsCheckedTypes As HashSet(Of VolumeTypes)
		Dim TypesAry As Array
		Dim infChecked As ListViewItem

		Try

			bRetVal = True
			bHasChecked = False

			hsOrigTypes = New HashSet(Of VolumeTypes)
			hsCheckedTypes = New HashSet(Of VolumeTypes)

			' Nothing is treated as an empty list, so every existing item is removed.
			If AllowedItems Is Nothing Then AllowedItems = New List(Of VolumeTypes)

			For Each infChecked In lvVolType.Items
				eType = infChecked.Tag
				hsOrigTypes.Add(eType)
				If infChecked.Checked Then hsCheckedTypes.Add(eType)
			Next

			TypesAry = System.Enum.GetValues(GetType(VolumeTypes))
			If TypesAry.Length > 0 Then
				For Each eType In TypesAry
					' For example, items {AudioInput, PageOutput} with AllowedItems {AudioInput}
					' force a rebuild because PageOutput would be dropped.
					If eType <> VolumeTypes.None Then
						If AllowedItems.Contains(eType) Then
							If Not hsOrigTypes.Contains(eType) Then
								bHasChecked = True
								Exit For
							End If
						ElseIf hsOrigTypes.Contains(eType) Then
							bHasChecked = True
							Exit For
						End If
					End If
				Next
			End If

			' Rebuilds only when the set of types differs from the current items. The labels
			' depend on m_AllGlobalPage, but a change to that flag alone does not relabel existing
			' items.
			If bHasChecked Then

				Try

					lvVolType.BeginUpdate()
					lvVolType.Items.Clear()

					For Each eType In AllowedItems

						sItem = String.Empty

						' Values not defined in VolumeTypes are skipped.
						If [Enum].IsDefined(GetType(VolumeTypes), eType) Then
							Select Case eType
								Case VolumeTypes.RecVol
									sItem = IIf(m_AllGlobalPage, "Call Input", "Audio Input")
								Case VolumeTypes.XmtVol
									sItem = IIf(m_AllGlobalPage, "Call Output", "Audio Output")
								Case VolumeTypes.PageVol
									sItem = "Page Output"
								Case VolumeTypes.ExtRecVol
									sItem = "External Input"
								Case VolumeTypes.ExtXmtVol
									sItem = "External Output"
							End Select

							If Not String.IsNullOrWhiteSpace(sItem) Then

								infChecked = New ListViewItem(sItem)
								infChecked.Tag = eType

								' Types that stay in the list keep their check. A type that newly
								' appears is checked if it was used in the last step, which is
								' remembered across form instances.
								If hsCheckedTypes.Contains(eType) Then
									infChecked.Checked = True
								ElseIf m_LastStepTypes IsNot Nothing AndAlso Not hsOrigTypes.Contains(eType) AndAlso m_LastStepTypes.Contains(eType) Then
									infChecked.Checked = True
								End If

								lvVolType.Items.Add(infChecked)

							End If

						End If

					Next

				Catch ex As Exception
					bRetVal = False
					Trace.WriteLine(ex.ToString())

				Finally

					' Runs in Finally so the list is never left with updating suspended.
					lvVolType.EndUpdate()

				End Try

			End If

		Catch ex As Exception
			bRetVal = False
			Trace.WriteLine(ex.ToString())
		End Try

		Return bRetVal

	End Function

#End Region

#Region " Form Control Functions "

	''' <summary>
	''' Restores the visible values from the original copies and resets both strings to "0". If
	''' building fails, whatever was built so far, or Nothing, is returned.
	''' </summary>
	Private Function GetCancelUpdateArgs(ByVal VolState As clsVolStates.VolStates) As ListUpdateArgs

		Dim udBaseArgs As ListUpdateArgs = Nothing

		Try

			udBaseArgs = New ListUpdateArgs()
			udBaseArgs.UseVolState(VolState)
			udBaseArgs.UseAllItemColor(SystemColors.Window)
			udBaseArgs.UseModifiedStr("0")
			udBaseArgs.UseFinalizedStr("0")
			udBaseArgs.CopyFromOrig = True
			udBaseArgs.TryMatchSliders = True

			Return udBaseArgs

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return udBaseArgs
		End Try

	End Function

	''' <summary>
	''' CmdTypes.None and unlisted commands give an empty message.
	''' </summary>
	Private Function GetCommandErrorMsg(ByVal CmdType As CmdTypes) As String

		Dim sErrMsg As String

		sErrMsg = ""

		Try

			Select Case CmdType

				Case CmdTypes.AbsVol
					sErrMsg = "All selected volumes could not be adjusted"
				Case CmdTypes.StepVol
					sErrMsg = "All selected volumes could not be incremented"
				Case CmdTypes.Commit
					sErrMsg = "All volume adjustments could not be committed"
				Case CmdTypes.Cancel
					sErrMsg = "All volume adjustments could not be canceled"

			End Select

			Return sErrMsg

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return sErrMsg
		End Try

	End Function

	''' <summary>
	''' Writes the new values and copies them into the originals, so a later cancel returns to these
	''' values.
	''' </summary>
	Private Function GetFinalizedUpdateArgs(ByVal VolState As clsVolStates.VolStates, ByVal FinalizedStr As String, ByVal ItemVals As VolumeValues) As ListUpdateArgs

		Dim udBaseArgs As ListUpdateArgs = Nothing

		Try

			udBaseArgs = New ListUpdateArgs()
			udBaseArgs.UseVolState(VolState)
			udBaseArgs.UseAllItemColor(SystemColors.Window)
			udBaseArgs.UseInputVol(ItemVals.InputVol)
			udBaseArgs.UseOutputVol(ItemVals.OutputVol)
			udBaseArgs.UsePageVol(ItemVals.PageVol)
			udBaseArgs.UseExtRecVol(ItemVals.ExtRecVol)
			udBaseArgs.UseExtXmtVol(ItemVals.ExtXmtVol)
			udBaseArgs.UseModifiedStr("0")
			udBaseArgs.UseFinalizedStr(FinalizedStr)
			udBaseArgs.CopyToOrig = True
			udBaseArgs.TryMatchSliders = True

			Return udBaseArgs

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return udBaseArgs
		End Try

	End Function

	Private Function GetStateColor(ByVal VolState As clsVolStates.VolStates) As System.Drawing.Color

		Dim udColor As Color = STATUS_COLOR_UNCHANGED

		Try

			Select Case VolState

				Case clsVolStates.VolStates.Working
					udColor = STATUS_COLOR_WORKING

				Case clsVolStates.VolStates.AdjPending
					udColor = STATUS_COLOR_ADJ_PENDING

				Case clsVolStates.VolStates.AdjActive
					udColor = STATUS_COLOR_ADJ_ACTIVE

				' Both final pending states share one color. Unknown states show as unchanged.
				Case clsVolStates.VolStates.FinalCancel, clsVolStates.VolStates.FinalCommit
					udColor = STATUS_COLOR_FINAL_PENDING

				Case clsVolStates.VolStates.FinalComplete
					udColor = STATUS_COLOR_FINAL_COMPLETE

				Case Else
					udColor = STATUS_COLOR_UNCHANGED

			End Select

			Return udColor

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return udColor
		End Try

	End Function

	''' <summary>
	''' Lists the indexes of the set flags. When every channel of a multi-channel device is set, the
	''' list becomes the single value 99. For example {T,F,T} gives {0,2}, {T,T,T} gives {99}, and
	''' {T} gives {0}. A Nothing or empty list gives an empty result, and so does an exception.
	''' </summary>
	Private Function GetChannelsForFinalize(ByVal ChannelFlags As List(Of Boolean)) As List(Of Integer)

		Dim udAllowedItems As New List(Of Integer)
		Dim i As Integer

		Try

			If ChannelFlags IsNot Nothing AndAlso ChannelFlags.Count > 0 Then

				For i = 0 To ChannelFlags.Count - 1
					If ChannelFlags(i) Then udAllowedItems.Add(i)
				Next

				If ChannelFlags.Count > 1 AndAlso ChannelFlags.Count = udAllowedItems.Count Then
					'Replace with all ones flag for all channels on Finalize
					udAllowedItems.Clear()
					udAllowedItems.Add(99)
				End If

			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			udAllowedItems.Clear()
		End Try

		Return udAllowedItems

	End Function

#End Region

End Class
