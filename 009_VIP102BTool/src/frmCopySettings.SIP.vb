' Copies SIP settings from the form's current source (m_MacNum, m_ItemNum, m_DevType) to a list of
' destination items, either at channel level (CopySIPMain) or for one extension on the trunk
' channel (CopySIPExt). Both methods work the same way: the requested ItemsToCopy are turned into
' flags, the needed source records are read once, and then each destination gets its own database
' transaction. In that transaction the selected parts are written, the box is flagged for update
' if anything changed, and the transaction is committed or rolled back. Each destination's outcome
' is reported through UpdateItemResult and collected in SuccessItems. Setting m_StopPressed ends
' the destination loop early.
Option Strict Off
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.ErrorDefs
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport

Partial Friend Class frmCopySettings
	Inherits System.Windows.Forms.Form

#Region "Copy Device Settings - SIP"

	''' <summary>
	''' Returns Success, Failed or Incomplete. If reading the source fails, the destination loop
	''' still runs and marks every item Failed. The final check at the end of the method lets
	''' Incomplete replace an earlier Failed.
	''' </summary>
	Private Function CopySIPMain(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		Dim TransactionName As String = ""

		Dim bOK As Boolean
		Dim bOK_Trans As Boolean
		Dim bOK_TransTemp As Boolean
		Dim bSkip_Trans As Boolean
		Dim bChangesMade_Trans As Boolean
		Dim bFailed_Trans As Boolean
		Dim bUpdateIPTable_Trans As Boolean
		Dim bIntercomCopied_Trans As Boolean

		Dim bCopyPassed As Boolean
		Dim bIncomplete As Boolean
		Dim bUpdateIPTable As Boolean
		Dim bConflicts As Boolean
		Dim bDestUseSecure As Boolean

		'flags for the items to copy
		Dim bCopySIPSettings As Boolean
		Dim bCopySIPChanSettings As Boolean
		Dim bCopySIPExt As Boolean
		Dim bCopySIPControl As Boolean
		Dim bCopySIPAudio As Boolean
		Dim bCopySIPBackups As Boolean
		Dim bImportSIPStrobes As Boolean
		Dim bCopySIPTransport As Boolean
		Dim bCopySIPIntercomFwd As Boolean
		Dim bSourceIsKeySys As Boolean

		Dim bSetTransport As Boolean
		Dim bCopyServers As Boolean
		Dim bAddStrobe As Boolean

		Dim CopyReturnResult As CopyResults

		Dim iSIPLegProp_NextPageMode As UPIPageModes
		Dim hsMacNums As HashSet(Of String)
		Dim lTypesToCopy As List(Of FeatureTypes)
		Dim DestItem As CopyDestItem
		Dim intIndex As Integer

		Dim sDestBox As String
		Dim iDestItem As Integer
		Dim iDestDevType As Integer
		Dim iDestVersObj As Version
		Dim iDestFeatSet As FeatureSet

		Dim bDestUseSpecAddrs As Boolean
		Dim bDestUseTLS As Boolean

		Dim bIncludeSipChanTLSServers As Boolean

		'SIP Source Objects
		Dim objSIPChannel As dbSIPChannel = Nothing
		Dim objSIPExtension As dbSIPExtension = Nothing
		Dim objSIPControl As dbSIPControl = Nothing
		Dim objProps As dbProperties = Nothing
		Dim objSIPAudioGroup As dbSIPAudioGroup = Nothing
		Dim objStrobe As dbStrobe = Nothing
		Dim objSIPServer As dbSIPServer = Nothing
		Dim colCopyGroups As List(Of String) = Nothing
		Dim colCopyIPTable As List(Of String) = Nothing
		Dim hsKeySysIntercomBoxes As HashSet(Of String) = Nothing

		'SIP Destination Objects
		Dim colCopyItems As List(Of ItemsToCopy) = Nothing
		Dim colCopyGroupsDest As List(Of dbSIPAudioGroup) = Nothing
		Dim colCopySIPServerChnl As List(Of dbSIPServer) = Nothing
		Dim rsSIPServerHOST As List(Of dbSIPServer) = Nothing
		Dim colIntercomKeySys As List(Of dbSIPIntercom) = Nothing
		Dim dictScope As Dictionary(Of String, Integer) = Nothing
		Dim dictStrobeScope As Dictionary(Of String, Integer) = Nothing
		Dim tblFeatures As Dictionary(Of String, FeatureSet) = Nothing
		Dim dictScopeSets As Dictionary(Of String, Dictionary(Of String, Integer)) = Nothing

		Try

			'initialize return value
			CopyReturnResult = CopyResults.Success
			' The caller's list is replaced with a new one, so it holds only the keys of this run.
			SuccessItems = New List(Of String)

			'initialize flags
			bOK = True
			bCopySIPSettings = False
			bCopySIPChanSettings = False
			bCopySIPExt = False
			bCopySIPControl = False
			bCopySIPAudio = False
			bCopySIPBackups = False
			bImportSIPStrobes = False
			bCopySIPTransport = False
			bCopySIPIntercomFwd = False
			bCopyPassed = False
			bIncomplete = False
			bUpdateIPTable = False
			iSIPLegProp_NextPageMode = 0

			'initialize collections
			hsKeySysIntercomBoxes = New HashSet(Of String)
			rsSIPServerHOST = New List(Of dbSIPServer)

			'Check to see if copying from the key system port
			bSourceIsKeySys = (m_ItemNum = SIP_TRUNK_CHANNEL)

			'initialize dictionary
			dictScopeSets = New Dictionary(Of String, Dictionary(Of String, Integer))

			'Get a list from the Copy Items Hashset object
			colCopyItems = CopyItems.ToList()

			'Prepare the items to be copied
			If colCopyItems.Count > 0 Then

				' Each requested item sets bCopySIPSettings plus one flag that picks which source
				' record is loaded and which copy step runs; unlisted items fall to channel
				' settings. For example, {SIPFwdBusy, SIPServers} sets the extension and channel
				' flags, and also the backups flag when the source supports it.
				For Each eItem In colCopyItems

					Select Case eItem

						Case ItemsToCopy.SIPAudioGroups

							'audio groups are only copied from a regular channel
							If bSourceIsKeySys = False Then

								bCopySIPSettings = True
								bCopySIPAudio = True

							End If

						Case ItemsToCopy.SIPServers

							bCopySIPSettings = True
							bCopySIPChanSettings = True

							'Test if SIP backup servers are supported by source product
							If DEVINFO(m_DevType).SIPBackups.HasFeature(m_VersObj) Then

								bCopySIPBackups = True

							End If

						Case ItemsToCopy.SIPNightRing,
						   ItemsToCopy.SIPPreAnnounce,
						   ItemsToCopy.SIPStorePlay,
						   ItemsToCopy.SIPAskGroup,
						   ItemsToCopy.SIPFwdBusy,
						   ItemsToCopy.SIPCallPriority,
						   ItemsToCopy.SIPNightRingTone

							bCopySIPSettings = True
							bCopySIPExt = True

						Case ItemsToCopy.StrobeGroup

							bCopySIPSettings = True
							bImportSIPStrobes = True

						Case ItemsToCopy.SIPTransport

							bCopySIPSettings = True
							bCopySIPTransport = True

						Case ItemsToCopy.SIPIntercomFwd

							bCopySIPSettings = True
							bCopySIPIntercomFwd = True

						Case ItemsToCopy.SIPPassCode, ItemsToCopy.SIPKeyTimeouts, ItemsToCopy.SIPCtrlKeys

							bCopySIPSettings = True
							bCopySIPControl = True

						Case Else

							bCopySIPSettings = True
							bCopySIPChanSettings = True

					End Select

				Next eItem

			End If

			' The source reads are chained: once one read fails, bOK is false and none of the
			' later reads run.
			If bCopySIPSettings Then

				If bOK Then

					' The channel record is needed both by SIPChannels_Copy and for its
					' ProxyAddress, which decides whether backup servers are added.
					If dbAccess.SIPChannels_GetItem(objSIPChannel, m_MacNum, m_ItemNum) = False Then

						bOK = False

					End If

				End If

				If bOK Then

					' The security flag is read once and passed unchanged to every channel copy.
					If dbAccess.SecureSystem_GetUseSecurity(bDestUseSecure) = False Then

						bOK = False

					End If

				End If

				If bOK Then

					If dbAccess.Properties_GetItem(objProps, m_MacNum) = False Then

						bOK = False

					Else

						' Source TLS servers are included only when the source transport value is
						' 3 and the source supports SIP_TLSTransport. This flag later decides
						' whether transport 3 may be written and whether server lists match.
						If objProps.SIPTransport = 3 AndAlso
							DEVINFO(m_DevType).SIP_TLSTransport.HasFeature(m_FeatSet, m_VersObj) Then

							bIncludeSipChanTLSServers = True

						End If

					End If

				End If

				If bOK Then

					If bCopySIPBackups = True Then

						If dbAccess.SIPServers_GetServers(m_MacNum, m_ItemNum, colCopySIPServerChnl) = False Then

							bOK = False

						End If

					End If

				End If

				If bOK Then

					If bCopySIPExt = True Then

						' Regular channels use extension 1; CopySIPExt instead reads the trunk
						' channel with m_ItemNum as the extension number.
						If dbAccess.SIPExtensions_GetItem(objSIPExtension, m_MacNum, m_ItemNum, 1) = False Then

							bOK = False

						End If

					End If

				End If

				If bOK Then

					If bCopySIPControl = True Then

						If dbAccess.SIPControl_GetItem(objSIPControl, m_MacNum, m_ItemNum) = False Then

							bOK = False

						End If

					End If

				End If

				If bOK Then

					If bCopySIPAudio Then

						If dbAccess.SIPAudioGroups_GetGroups(m_MacNum, m_ItemNum, 1, colCopyGroups) = False Then

							bOK = False

						End If

					End If

				End If

				If bOK Then

					If bCopySIPIntercomFwd = True Then

						' Intercom records are read for the whole source box, not for one channel.
						If dbAccess.SIPIntercom_GetByBox(m_MacNum, colIntercomKeySys) = False Then

							bOK = False

						End If

					End If

				End If

				'check for availability of strobe list
				If bOK Then

					If bImportSIPStrobes Then

						' The strobe scope is only loaded when a strobe group is set. Otherwise
						' dictStrobeScope stays Nothing and the per-destination scope filter does
						' nothing.
						If dbAccess.Strobe_GetItem(m_MacNum, objStrobe) = False Then

							bOK = False

						ElseIf String.IsNullOrWhiteSpace(objStrobe.StrobeGroup) = False Then

							If dbAccess.Groups_GetScopeByID(objStrobe.StrobeGroup, dictStrobeScope) = False Then

								bOK = False

							End If

						End If

					End If

				End If

				If bOK Then

					' Night ring brings in related items. SIPNightRingGroup is added for UPI
					' devices that support it in the current page mode, and tone and offset are
					' added for Basic-level regular channels. These items go into the caller's own
					' CopyItems set, which the copy routines later receive.
					If CopyItems.Contains(ItemsToCopy.SIPNightRing) Then

						If Not CopyItems.Contains(ItemsToCopy.SIPNightRingGroup) Then

							If DEVINFO(m_DevType).PropType = PropTypes.UPI Then

								iSIPLegProp_NextPageMode = dbAccess.UPIProps_GetIFMode(m_MacNum)

								If DEVINFO(m_DevType).HasSIPNightRingGroup(m_FeatSet, m_VersObj, iSIPLegProp_NextPageMode) Then

									CopyItems.Add(ItemsToCopy.SIPNightRingGroup)

								End If

							End If

						End If

						If bSourceIsKeySys = False AndAlso
							DEVINFO(m_DevType).SIPLevel = SIPLevels.Basic Then

							If Not CopyItems.Contains(ItemsToCopy.SIPNightRingTone) Then

								If DEVINFO(m_DevType).HasSIPNightRingTone(m_FeatSet, m_VersObj) Then

									CopyItems.Add(ItemsToCopy.SIPNightRingTone)

								End If

							End If

							If Not CopyItems.Contains(ItemsToCopy.SIPNightRingOffset) Then

								If DEVINFO(m_DevType).HasSIPNightRingOffset(m_FeatSet, m_VersObj) Then

									CopyItems.Add(ItemsToCopy.SIPNightRingOffset)

								End If

							End If

						End If

					End If

				End If

				If bOK Then

					' The HashSet removes duplicate boxes, so several destination items on one box
					' share a single feature-set entry.
					hsMacNums = New HashSet(Of String)

					If DestItems IsNot Nothing Then

						For Each DestItem In DestItems

							hsMacNums.Add(DestItem.MacNum)

						Next DestItem

					End If

					lTypesToCopy = DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups) From {FeatureGroups.Codecs,
						 FeatureGroups.SIPStandard,
						 FeatureGroups.ScheduleBlocks,
						 FeatureGroups.Scope})

					' Feature sets are fetched only when there is at least one destination box.
					' Otherwise tblFeatures stays Nothing and each destination's feature set is
					' Nothing.
					If (lTypesToCopy.Count > 0) = True And hsMacNums.Count > 0 Then

						If dbAccess.Features_GetMultiSet(tblFeatures, lTypesToCopy, hsMacNums, False) = False Then

							bOK = False

						End If

					End If

				End If

			End If

			' bCopyPassed is the gate for every destination: when it is false, each item is
			' reported Failed without any database writes.
			If bOK = True Then

				bCopyPassed = True

			Else

				'return value
				CopyReturnResult = CopyResults.Failed

			End If

			If (DestItems IsNot Nothing) AndAlso (DestItems.Count > 0) Then

				' Each destination is committed or rolled back on its own, so a failure does not
				' undo earlier destinations. The _Trans flags are reset for each destination,
				' while bUpdateIPTable, bIncomplete and hsKeySysIntercomBoxes build up across the
				' whole loop.
				For Each DestItem In DestItems

					Try

						TransactionName = ""

						'initialize flags
						bOK = True
						bOK_Trans = False
						bOK_TransTemp = False
						bChangesMade_Trans = False
						bFailed_Trans = False
						bUpdateIPTable_Trans = False
						bSkip_Trans = False
						bIntercomCopied_Trans = False

						'First check to see if user cancelled
						If m_StopPressed Then

							' Setting bFailed_Trans makes the Finally block skip the status update
							' for this item, and items after it are never visited.
							bFailed_Trans = True

							'return value
							CopyReturnResult = CopyResults.Failed

							Exit For

						End If

						'check if we're supposed to skip processing
						If bCopyPassed = False Then

							bOK = False

						Else

							'reset variables for each loop
							bDestUseSpecAddrs = False
							iDestFeatSet = Nothing
							bDestUseTLS = False

							'load variables from current destination
							sDestBox = DestItem.MacNum
							iDestItem = DestItem.ItemNum
							iDestDevType = DestItem.DevType
							iDestVersObj = DestItem.VersObj

							' Boxes missing from the table leave iDestFeatSet as Nothing, and
							' HasFeature is then called with Nothing.
							If tblFeatures IsNot Nothing AndAlso tblFeatures.ContainsKey(sDestBox) Then

								iDestFeatSet = tblFeatures.Item(sDestBox)

							End If

							bDestUseTLS = DEVINFO(iDestDevType).SIP_TLSTransport.HasFeature(iDestFeatSet, iDestVersObj)

							If bCopySIPSettings Then

								If dbAccess.Transaction_Begin(TransactionName) = False Then

									bOK = False

								Else

									'source and destination must be the same kind of channel
									If bOK Then

										If bSourceIsKeySys Then

											' A kind mismatch sets bOK false, which rolls back the
											' empty transaction and reports the item Failed.
											If iDestItem <> SIP_TRUNK_CHANNEL Then

												bOK = False

											End If

										ElseIf iDestItem = SIP_TRUNK_CHANNEL Then

											bOK = False

										End If

									End If

									If bOK Then

										' Transport values not defined in SIPTransports are never
										' written. Value 3 is written only when source TLS servers
										' are included and the destination supports TLS. For
										' example, a source with 3 and a destination without
										' SIP_TLSTransport leaves bSetTransport false, so the item
										' is marked skipped and ends Incomplete.
										If bCopySIPTransport = True AndAlso DEVINFO(iDestDevType).SIPTransportAllowed(iDestFeatSet, iDestVersObj) Then

											bSetTransport = False

											If [Enum].IsDefined(GetType(SIPTransports), objProps.SIPTransport) Then

												If objProps.SIPTransport <> 3 Then

													bSetTransport = True

												ElseIf bIncludeSipChanTLSServers And bDestUseTLS Then

													bSetTransport = True

												End If

											End If

											If bSetTransport = False Then

												bSkip_Trans = True

											ElseIf dbAccess.Properties_SetSIPTransport(sDestBox, objProps.SIPTransport, bOK_TransTemp) = False Then

												bOK = False

											ElseIf bOK_TransTemp = True Then

												bChangesMade_Trans = True

											End If

										End If

									End If

									If bOK Then

										' The transport is read back inside the same transaction,
										' so a value 3 written just above already turns on special
										' addresses for the channel copy.
										If bDestUseTLS AndAlso dbAccess.Properties_GetSIPTransport(sDestBox) = 3 Then

											bDestUseSpecAddrs = True

										End If

									End If

									If bOK = True Then

										If bCopySIPChanSettings = True Then

											bOK_TransTemp = False

											' SIPChannels_Copy reports through its ByRef arguments
											' whether it changed anything, whether the IP table
											' needs a sync, and whether it skipped settings.
											If dbAccess.SIPChannels_Copy(objSIPChannel, DestItem, iDestFeatSet, CopyItems, bIncludeSipChanTLSServers, bDestUseSpecAddrs, bDestUseSecure, bOK_TransTemp, bUpdateIPTable_Trans, bSkip_Trans) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

										End If

									End If

									If bOK = True AndAlso CopyItems.Contains(ItemsToCopy.SIPServers) Then

										bCopyServers = True

										' Servers are left alone when source and destination
										' disagree about TLS server addresses. For example, a
										' source with TLS servers and a destination without TLS
										' leaves bDestUseSpecAddrs false, so the item ends
										' Incomplete. This check only applies when the source has
										' backup servers and the destination supports backups.
										If colCopySIPServerChnl IsNot Nothing AndAlso
											colCopySIPServerChnl.Count > 0 AndAlso
											DEVINFO(iDestDevType).SIPBackups.HasFeature(iDestVersObj) = True AndAlso
											bIncludeSipChanTLSServers <> bDestUseSpecAddrs Then

											bCopyServers = False
											bSkip_Trans = True

										End If

										If bCopyServers = True Then

											If bOK = True Then

												bOK_TransTemp = False

												' Existing channel servers are deleted first, so the
												' copy replaces the list rather than merging into
												' it. If the add step below does not run (no
												' backups, or no proxy address), the destination
												' channel is left with no servers.
												If dbAccess.SIPServers_DeleteChnl(sDestBox, iDestItem, bOK_TransTemp) = False Then

													bOK = False

												Else

													If bOK_TransTemp = True Then

														bChangesMade_Trans = True

													End If

												End If

											End If

											If bOK = True Then

												' Backup servers are added only when the source
												' proxy address is defined; every other condition
												' here is repeated from the earlier checks.
												If bCopySIPBackups = True AndAlso
													colCopySIPServerChnl IsNot Nothing AndAlso
													colCopySIPServerChnl.Count > 0 AndAlso
													DEVINFO(iDestDevType).SIPBackups.HasFeature(iDestVersObj) = True AndAlso
													IsDefinedAddress(objSIPChannel.ProxyAddress) = True Then

													Call rsSIPServerHOST.Clear()

													For intIndex = 0 To colCopySIPServerChnl.Count - 1

														' Each entry from Clone is pointed at the
														' destination box and channel before being added,
														' and rsSIPServerHOST is cleared for each
														' destination.
														objSIPServer = colCopySIPServerChnl.Item(intIndex).Clone()

														objSIPServer.MacNum = sDestBox
														objSIPServer.Channel = iDestItem

														' For destinations without TLS support, the TLS port
														' field is set to 5061.
														If bDestUseTLS = False Then

															objSIPServer.ServerPortTLS = 5061

														End If

														Call rsSIPServerHOST.Add(objSIPServer)

													Next intIndex

													If dbAccess.SIPServers_Add(rsSIPServerHOST) Then

														bChangesMade_Trans = True

													Else

														bOK = False

													End If

												End If

											End If

										End If

									End If

									If bOK = True Then

										If bCopySIPExt = True Then

											bOK_TransTemp = False

											If dbAccess.SIPExtensions_Copy(objSIPExtension, DestItem, iDestFeatSet, bSourceIsKeySys, CopyItems, bOK_TransTemp) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

										End If

									End If

									'copy audio groups
									If bOK = True AndAlso (bCopySIPAudio And bSourceIsKeySys = False) AndAlso DEVINFO(iDestDevType).SIPLevel = SIPLevels.Advanced Then

										Dim bAddGroup As Boolean
										Dim bDestHasScopeDefs As Boolean
										Dim sGroupName As String

										'get scope set for destination box
										If bOK = True Then

											' Scope dictionaries are cached per box, so several
											' channels on one box need only one
											' Groups_GetScopeByBox query.
											If dictScopeSets.ContainsKey(sDestBox) Then

												dictScope = dictScopeSets.Item(sDestBox)

											ElseIf dbAccess.Groups_GetScopeByBox(sDestBox, dictScope) Then

												dictScopeSets.Add(sDestBox, dictScope)

											Else

												bOK = False

											End If

										End If

										'delete audio groups for destination
										If bOK = True Then

											bOK_TransTemp = False

											'remove from destination
											If dbAccess.SIPAudioGroups_DeleteExt(sDestBox, iDestItem, 1, bOK_TransTemp) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

										End If

										If bOK AndAlso colCopyGroups IsNot Nothing AndAlso colCopyGroups.Count > 0 Then

											colCopyGroupsDest = New List(Of dbSIPAudioGroup)

											bDestHasScopeDefs = DEVINFO(iDestDevType).ScopeDefs.HasFeature(iDestVersObj)

											'loop through groups to find out if we can copy to it
											For Each sGroupName In colCopyGroups

												bAddGroup = False

												' A group is copied only if the destination scope
												' lists it. With ScopeDefs support any listed group
												' qualifies; without it, only scope value 0 does.
												' For example, with {"A":0,"B":2} and no ScopeDefs,
												' only A is copied; with ScopeDefs both are copied.
												If dictScope IsNot Nothing AndAlso dictScope.ContainsKey(sGroupName) Then

													If bDestHasScopeDefs Then

														bAddGroup = True

													ElseIf dictScope.Item(sGroupName) = 0 Then

														bAddGroup = True

													End If

												End If

												'this group is available - let's copy it
												If bAddGroup = True Then

													objSIPAudioGroup = New dbSIPAudioGroup()

													objSIPAudioGroup.MacNum = sDestBox
													objSIPAudioGroup.Channel = iDestItem
													objSIPAudioGroup.ExtensionNum = 1
													objSIPAudioGroup.GroupID = sGroupName

													colCopyGroupsDest.Add(objSIPAudioGroup)

												End If

											Next

											If colCopyGroupsDest.Count > 0 Then

												If dbAccess.SIPAudioGroups_Add(colCopyGroupsDest) Then

													bChangesMade_Trans = True

												Else

													bOK = False

												End If

											End If

										End If

									End If

									If bOK = True Then

										' The strobe group is copied only to destinations that
										' support advanced strobe.
										If bImportSIPStrobes = True AndAlso
											DEVINFO(iDestDevType).StrobeAdvanced.HasFeature(iDestVersObj) = True Then

											bAddStrobe = True

											'strobe group filter if not null or whitespace
											If String.IsNullOrWhiteSpace(objStrobe.StrobeGroup) = False Then

												'test if destination product supports strobe groups
												If DEVINFO(iDestDevType).ScopeDefs.HasFeature(iDestVersObj) = False Then

													'test for group
													If dictStrobeScope Is Nothing = False Then

														'test if group key exists
														If dictStrobeScope.ContainsKey(sDestBox) Then

															'test if group is accessible to all
															If dictStrobeScope.Item(sDestBox) > 0 Then

																bAddStrobe = False

																bSkip_Trans = True

															End If

														ElseIf dictStrobeScope.ContainsKey("00-00-00-00-00-00") = True Then

															If dictStrobeScope.Item("00-00-00-00-00-00") > 0 Then

																bAddStrobe = False

																bSkip_Trans = True

															End If

														End If

													End If

												End If

											End If

											'copy strobe
											If bAddStrobe = True Then

												bOK_TransTemp = False

												' The single source strobe object is reused, and its
												' MacNum is overwritten for each destination.
												objStrobe.MacNum = sDestBox

												If dbAccess.Strobe_SetStrobeGroupVals(objStrobe, bOK_TransTemp) = False Then

													bOK = False

												Else

													If bOK_TransTemp = True Then

														bChangesMade_Trans = True

													End If

												End If

											End If

										End If

									End If

									If bOK = True Then

										' Destinations without SIPControl support just don't
										' receive control settings; this is not marked as skipped.
										If bCopySIPControl = True AndAlso DEVINFO(iDestDevType).SIPControl.HasFeature(iDestVersObj) = True Then

											bOK_TransTemp = False

											If dbAccess.SIPControl_Copy(objSIPControl, DestItem, iDestFeatSet, CopyItems, bOK_TransTemp) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

										End If

									End If

									'copy intercom
									If bOK = True Then

										' Intercom data belongs to the box, not the channel. A box
										' that was already committed in this run is passed over,
										' so a second destination channel on the same box does not
										' copy it again.
										If bCopySIPIntercomFwd = True AndAlso
											hsKeySysIntercomBoxes.Contains(sDestBox) = False AndAlso
											DEVINFO(iDestDevType).SIPIntercomFwd.HasFeature(iDestFeatSet, iDestVersObj) Then

											'remove all SIP keysys intercom from destination
											If dbAccess.SIPIntercom_DeleteFromDevice(sDestBox, bOK_TransTemp) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

											'add intercom from source to destination
											If colIntercomKeySys IsNot Nothing AndAlso colIntercomKeySys.Count > 0 Then

												'replace the source Mac address with destination mac address
												For Each objIntercomKeySys In colIntercomKeySys

													objIntercomKeySys.MacNum = sDestBox

												Next

												If dbAccess.SIPIntercom_Add(colIntercomKeySys) = False Then

													bOK = False

												Else

													bChangesMade_Trans = True

												End If

											End If

											If bOK = True Then

												bIntercomCopied_Trans = True

											End If

										End If

									End If

									If bOK = True Then

										' The update-required flag is written inside the same
										' transaction, and only when some step reported a change.
										If bChangesMade_Trans = True Then

											If dbAccess.Boxes_SetUpdateRequired(True, sDestBox) = False Then

												bOK = False

											End If

										End If

									End If

									'Check for Commit
									If bOK = False Then

										dbAccess.Transaction_Rollback()

									ElseIf dbAccess.Transaction_Commit() = False Then

										bOK = False

									Else

										TransactionName = ""

										bOK_Trans = True

										If bUpdateIPTable_Trans = True Then

											bUpdateIPTable = True

										End If

										If bSkip_Trans = True Then

											bIncomplete = True

										End If

										If bIntercomCopied_Trans = True Then

											'add the destination database mac address to intercom list (vs the source)
											Call hsKeySysIntercomBoxes.Add(sDestBox)

										End If

									End If

								End If

							End If

						End If

					Catch ex As Exception

						' An exception rolls back the named transaction and leaves bOK_Trans
						' false, so the Finally block reports the item Failed.
						bOK = False

						dbAccess.Transaction_Rollback(TransactionName)
						Trace.WriteLine(ex.ToString)

					Finally

						' Items with an empty ItemKey, or the item where cancel was seen, get no
						' status. Failed takes precedence over skipped, and skipped gives
						' Incomplete.
						If (Len(DestItem.ItemKey) > 0) And (bFailed_Trans = False) Then

							If bOK_Trans = False Then 'we failed to copy this processor

								'update failure status for this item
								CopyReturnResult = CopyResults.Failed

								UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)

							ElseIf bSkip_Trans = True Then

								'some settings were skipped for this item
								bIncomplete = True

								UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)

							Else

								'copy was successful - update success for treenode
								SuccessItems.Add(DestItem.ItemKey)
								UpdateItemResult(DestItem.ItemKey, CopyResults.Success)

							End If

						End If

					End Try

				Next

				' The SIP address list is synchronized once, after all destinations, if any
				' committed destination asked for it; conflicts are then rechecked.
				If bUpdateIPTable = True Then

					If dbAccess.SIPAddressList_Synchronize("", colCopyIPTable) = False Then

						CopyReturnResult = CopyResults.Failed

					End If

					CheckForAllConflicts(Me, True, False, bConflicts)

				End If

			End If

			' Any skipped setting makes the overall result Incomplete, even when another
			' destination failed.
			If bIncomplete = True Then

				CopyReturnResult = CopyResults.Incomplete

			End If

			CopySIPMain = CopyReturnResult

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)

			' An unexpected error still returns Incomplete if a skip was already recorded before
			' it happened.
			If bIncomplete = True Then

				CopySIPMain = CopyResults.Incomplete

			Else

				CopySIPMain = CopyResults.Failed

			End If

		End Try

	End Function

	''' <summary>
	''' Copies extension m_ItemNum of the trunk channel to each destination extension. There is no
	''' kind check and no Incomplete result. Destinations below the Advanced level get nothing
	''' written but still commit and are reported Success.
	''' </summary>
	Private Function CopySIPExt(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		Dim TransactionName As String = ""

		Dim bOK As Boolean
		Dim bOK_Trans As Boolean
		Dim bOK_TransTemp As Boolean
		Dim bChangesMade_Trans As Boolean
		Dim bFailed_Trans As Boolean

		'flags for the items to copy
		Dim bCopySIPSettings As Boolean
		Dim bCopySIPExt As Boolean
		Dim bCopySIPAudio As Boolean

		Dim CopyReturnResult As CopyResults

		Dim sDestBox As String
		Dim iDestItem As Integer
		Dim iDestDevType As Integer
		Dim iDestVersObj As Version

		Dim eItem As ItemsToCopy
		Dim DestItem As CopyDestItem

		Dim objSIPExtension As dbSIPExtension = Nothing
		Dim objSIPAudioGroup As dbSIPAudioGroup = Nothing

		Dim colCopyGroups As List(Of String) = Nothing
		Dim colCopyItems As List(Of ItemsToCopy) = Nothing
		Dim colCopyGroupsDest As List(Of dbSIPAudioGroup) = Nothing
		Dim dictScope As Dictionary(Of String, Integer) = Nothing
		Dim dictScopeSets As Dictionary(Of String, Dictionary(Of String, Integer)) = Nothing

		Dim bExtCopyPassed As Boolean

		Try

			'initialize return value
			CopyReturnResult = CopyResults.Success
			SuccessItems = New List(Of String)

			'initialize flags
			bOK = True
			bCopySIPSettings = False
			bCopySIPExt = False
			bCopySIPAudio = False
			bExtCopyPassed = False

			dictScopeSets = New Dictionary(Of String, Dictionary(Of String, Integer))

			'Get a list from the Copy Items Hashset object
			colCopyItems = CopyItems.ToList()

			If colCopyItems.Count > 0 Then

				' Audio groups set their own flag; every other item goes to the extension copy.
				For Each eItem In colCopyItems

					Select Case eItem

						Case ItemsToCopy.SIPAudioGroups

							bCopySIPSettings = True
							bCopySIPAudio = True

						Case Else

							bCopySIPSettings = True
							bCopySIPExt = True

					End Select

				Next eItem

			End If

			If bCopySIPSettings = True Then

				If bOK = True Then

					If bCopySIPExt = True Then

						' The source extension is read from the trunk channel, with m_ItemNum as
						' the extension number.
						If dbAccess.SIPExtensions_GetItem(objSIPExtension, m_MacNum, SIP_TRUNK_CHANNEL, m_ItemNum) = False Then

							bOK = False

						End If

					End If

				End If

				If bOK = True Then

					If bCopySIPAudio = True Then

						If dbAccess.SIPAudioGroups_GetGroups(m_MacNum, SIP_TRUNK_CHANNEL, m_ItemNum, colCopyGroups) = False Then

							bOK = False

						End If

					End If

				End If

			End If

			If bOK = True Then

				bExtCopyPassed = True

			Else

				'return value
				CopyReturnResult = CopyResults.Failed

			End If

			If (DestItems IsNot Nothing) AndAlso (DestItems.Count > 0) Then

				For Each DestItem In DestItems

					Try

						TransactionName = ""

						'initialize flags
						bOK = True
						bOK_Trans = False
						bOK_TransTemp = False
						bChangesMade_Trans = False
						bFailed_Trans = False

						'First check to see if user cancelled
						If m_StopPressed Then

							'set failure flag for transaction
							bFailed_Trans = True

							'return value
							CopyReturnResult = CopyResults.Failed

							Exit For

						End If

						'check if we're supposed to skip processing
						If bExtCopyPassed = False Then

							bOK = False

						Else

							'load variables from current destination
							sDestBox = DestItem.MacNum
							iDestItem = DestItem.ItemNum
							iDestDevType = DestItem.DevType
							iDestVersObj = DestItem.VersObj

							If bCopySIPSettings = True Then

								If dbAccess.Transaction_Begin(TransactionName) = False Then

									bOK = False

								Else

									If bOK = True Then

										If bCopySIPExt = True AndAlso DEVINFO(iDestDevType).SIPLevel = SIPLevels.Advanced Then

											bOK_TransTemp = False

											' No feature set is passed, and the source is always
											' treated as a key-system source.
											If dbAccess.SIPExtensions_Copy(objSIPExtension, DestItem, Nothing, True, CopyItems, bOK_TransTemp) = False Then

												bOK = False

											Else

												If bOK_TransTemp = True Then

													bChangesMade_Trans = True

												End If

											End If

										End If

									End If

									'copy audio groups
									If bOK = True Then

										If bCopySIPAudio = True AndAlso DEVINFO(iDestDevType).SIPLevel = SIPLevels.Advanced Then

											Dim bAddGroup As Boolean
											Dim bDestHasScopeDefs As Boolean
											Dim sGroupName As String

											'get scope set for destination box
											If bOK = True Then

												If dictScopeSets.ContainsKey(sDestBox) Then

													dictScope = dictScopeSets.Item(sDestBox)

												ElseIf dbAccess.Groups_GetScopeByBox(sDestBox, dictScope) Then

													dictScopeSets.Add(sDestBox, dictScope)

												Else

													bOK = False

												End If

											End If

											'delete audio groups for destination
											If bOK = True Then

												bOK_TransTemp = False

												'remove from destination
												If dbAccess.SIPAudioGroups_DeleteExt(sDestBox, SIP_TRUNK_CHANNEL, iDestItem, bOK_TransTemp) = False Then

													bOK = False

												Else

													If bOK_TransTemp = True Then

														bChangesMade_Trans = True

													End If

												End If

											End If

											If bOK = True AndAlso colCopyGroups IsNot Nothing AndAlso colCopyGroups.Count > 0 Then

												'initialize new collection
												colCopyGroupsDest = New List(Of dbSIPAudioGroup)

												bDestHasScopeDefs = DEVINFO(iDestDevType).ScopeDefs.HasFeature(iDestVersObj)

												'loop through groups to find out if we can copy to it
												For Each sGroupName In colCopyGroups

													bAddGroup = False

													' This is the same scope rule as in CopySIPMain: any
													' listed group qualifies with ScopeDefs, and only
													' scope 0 qualifies without it.
													If dictScope IsNot Nothing AndAlso dictScope.ContainsKey(sGroupName) Then

														If bDestHasScopeDefs = True Then

															bAddGroup = True

														ElseIf dictScope.Item(sGroupName) = 0 Then

															bAddGroup = True

														End If

													End If

													'this group is available - let's copy it
													If bAddGroup = True Then

														objSIPAudioGroup = New dbSIPAudioGroup()

														objSIPAudioGroup.MacNum = sDestBox
														objSIPAudioGroup.Channel = SIP_TRUNK_CHANNEL
														objSIPAudioGroup.ExtensionNum = iDestItem
														objSIPAudioGroup.GroupID = sGroupName

														colCopyGroupsDest.Add(objSIPAudioGroup)

													End If

												Next

												If colCopyGroupsDest.Count > 0 Then

													If dbAccess.SIPAudioGroups_Add(colCopyGroupsDest) Then

														bChangesMade_Trans = True

													Else

														bOK = False

													End If

												End If

											End If

										End If

									End If

									If bOK = True Then

										If bChangesMade_Trans = True Then

											If dbAccess.Boxes_SetUpdateRequired(True, sDestBox) = False Then

												bOK = False

											End If

										End If

									End If

									'Check for Commit
									If bOK = False Then

										dbAccess.Transaction_Rollback()

									ElseIf dbAccess.Transaction_Commit() = False Then

										bOK = False

									Else

										TransactionName = ""

										bOK_Trans = True

									End If

								End If

							End If

						End If

					Catch ex As Exception

						bOK = False

						dbAccess.Transaction_Rollback(TransactionName)
						Trace.WriteLine(ex.ToString)

					Finally

						' Each reported item ends as either Success or Failed; nothing is marked
						' as skipped here.
						If (Len(DestItem.ItemKey) > 0) And (bFailed_Trans = False) Then

							If bOK_Trans = True Then

								'copy was successful - update success for treenode
								SuccessItems.Add(DestItem.ItemKey)

								UpdateItemResult(DestItem.ItemKey, CopyResults.Success)

							Else

								'update failure status for this item
								CopyReturnResult = CopyResults.Failed

								UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)

							End If

						End If

					End Try

				Next

			End If

			CopySIPExt = CopyReturnResult

		Catch ex As Exception

			Trace.WriteLine(ex.ToString)
			' Unlike CopySIPMain, an unexpected error always returns Failed.
			CopySIPExt = CopyResults.Failed

		End Try

	End Function

#End Region

End Class
