Imports System.Data.Common
Imports VI = VoipDeviceInfo.FeatureInfo
Imports CT = VoipDeviceInfo.DeviceEnums.ConfigTabs
Imports MI = VoipDeviceInfo.DeviceEnums.MemberInfos
Imports VP = VoipDeviceInfo.DeviceEnums.VersionProps
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceSupport
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common
Imports Nortavio.Common.CommonProcs
Imports Nortavio.Common.SyncData

Partial Public Class BaseAccess
	Inherits AccessHost

#Region "DEVINFO"

#End Region

#Region "SIPChannels Table"

	''' <summary>
	''' Copies the selected SIP fields from SIPRec into the row addressed by DestItem (MacNum and
	''' ItemNum), gated by the target's feature set and version. A missing row, a null or empty
	''' CopyItems, or an exception returns False.
	''' </summary>
	Public Function SIPChannels_Copy(ByVal SIPRec As dbSIPChannel, ByVal DestItem As DataSupport.CopyDestItem, ByVal FeatSet As VoipDeviceInfo.FeatureSet, _
									 ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal SourceUsingTLS As Boolean, ByVal DestUsingTLS As Boolean, ByVal UseSecurity As Boolean, _
									 ByRef RecsChanged As Boolean, ByRef ServerChanged As Boolean, ByRef AnySkipped As Boolean) As Boolean

		'PURPOSE: To copy all data from the SIPChannels table identified by the passed DestInfo
		'     NOTE: SIPRec.MacNum and SIPRec.Channel are ignored
		'    INPUT: SIPRec - SIPChannels record containing data to be copied
		'           DestItem - dest info for table/record to modify
		'           FeatSet - FeatureSet containing revision info to be used
		'           CopyItems - items to be copied
		'           SourceUsingTLS - whether TLS is being used at the source
		'           DestUsingTLS - whether TLS is being used at the destination
		'           UseSecurity - whether device has security enabled
		'   OUTPUT: None
		'   RETURN: RecsChanged - True if any items were changed
		'           ServerChanged - True if any server name or address changed
		'           AnySkipped - True if not all selected items could be copied
		'           True/False if successful or not

		Dim Qry As String
		Dim Success As Boolean
		Dim NewAddress As String, NewPort As Integer
		Dim MacNum As String
		' DevType indexes DEVINFO for every feature check below. VersObj and FeatSet decide which
		' items the target version accepts.
		Dim DevType As Integer, ItemNum As Integer
		Dim VersObj As Version
		Dim NewServPort As Integer
		Dim ResetToZero As Boolean, ReqDialCode As Boolean
		Dim SetProxy As Boolean
		Dim ModeCode As UPIPageModes

		Try

			'Assume success at start
			Success = True

			'Preset to indicate no changes
			RecsChanged = False
			ServerChanged = False
			ResetToZero = False
			AnySkipped = False

			'Extract values from DestInfo
			MacNum = DestItem.MacNum
			DevType = DestItem.DevType
			ItemNum = DestItem.ItemNum
			VersObj = DestItem.VersObj

			'Preset to avoid compiler warning
			ModeCode = UPIPageModes.NotSet

			'Make sure parameters are valid
			If SIPRec Is Nothing Then
				Success = False
			ElseIf CopyItems Is Nothing Then
				Success = False
			ElseIf CopyItems.Count = 0 Then
				Success = False
			End If

			If Success Then

				'Select record to be modified
				Qry = "SELECT * FROM SIPCHANNELS WHERE " & _
					  "(MacNum='" & FixString(MacNum) & "') AND " & _
					  "(Channel=" & ItemNum & ")"

				Using DT As New DataTable("SIPCHANNELS")

					Using Adapter As DbDataAdapter = GetDbDataAdapter(Qry)

						' FillSchema loads the table's key information, which the command builder
						' needs to generate the UpdateCommand used below.
						Adapter.FillSchema(DT, SchemaType.Source)
						Adapter.Fill(DT)

						'If record not found
						If DT.Rows.Count = 0 Then
							Success = False
						Else
							With DT.Rows(0)

								'Copy selected items

								If CopyItems.Contains(ItemsToCopy.SIP_ValidateCert) AndAlso (SourceUsingTLS And DestUsingTLS) Then
									If .Item("ValidateCert") <> SIPRec.ValidateCert Then
										.Item("ValidateCert") = SIPRec.ValidateCert
										RecsChanged = True
									End If
								End If

								If CopyItems.Contains(ItemsToCopy.SIPUserName) Then
									If .Item("UserName") <> SIPRec.UserName Then
										.Item("UserName") = SIPRec.UserName
										RecsChanged = True
									End If
								End If

								If CopyItems.Contains(ItemsToCopy.SIPSecret) Then
									If .Item("Secret") <> SIPRec.Secret Then
										.Item("Secret") = SIPRec.Secret
										RecsChanged = True
									End If
								End If

								' Realm and outbound proxy are copied only when the target version
								' supports SIPRegVals.
								If DEVINFO(DevType).SIPRegVals.HasFeature(VersObj) Then

									If CopyItems.Contains(ItemsToCopy.SIPRealm) Then
										If .Item("Realm") <> SIPRec.Realm Then
											.Item("Realm") = SIPRec.Realm
											RecsChanged = True
										End If
									End If

									If CopyItems.Contains(ItemsToCopy.SIPOutbound) Then

										' Outbound proxy address and port are copied only when
										' both ends use the same transport. Only the port matching
										' that transport is written.
										If SourceUsingTLS <> DestUsingTLS Then
											AnySkipped = True
										Else

											If .Item("OutboundProxy") <> SIPRec.OutboundProxy Then
												.Item("OutboundProxy") = SIPRec.OutboundProxy
												RecsChanged = True
											End If

											If SourceUsingTLS Then
												If .Item("OutboundPortTLS") <> SIPRec.OutboundPortTLS Then
													.Item("OutboundPortTLS") = SIPRec.OutboundPortTLS
													RecsChanged = True
												End If
											Else
												If .Item("OutboundPort") <> SIPRec.OutboundPort Then
													.Item("OutboundPort") = SIPRec.OutboundPort
													RecsChanged = True
												End If
											End If

										End If

									End If

								End If

								If CopyItems.Contains(ItemsToCopy.SIPPort) Then

									If SourceUsingTLS <> DestUsingTLS Then
										AnySkipped = True
									ElseIf SourceUsingTLS Then
										If .Item("SIPPortTLS") <> SIPRec.SIPPortTLS Then
											.Item("SIPPortTLS") = SIPRec.SIPPortTLS
											RecsChanged = True
										End If
									Else
										If .Item("SIPPort") <> SIPRec.SIPPort Then
											.Item("SIPPort") = SIPRec.SIPPort
											RecsChanged = True
										End If
									End If

								End If

								If DEVINFO(DevType).SIPCtrlTimers.HasFeature(VersObj) Then

									If CopyItems.Contains(ItemsToCopy.SIPIdleTimeout) Then
										If .Item("IdleTimeout") <> SIPRec.IdleTimeout Then
											.Item("IdleTimeout") = SIPRec.IdleTimeout
											RecsChanged = True
										End If
									End If

									If CopyItems.Contains(ItemsToCopy.SIPCallTimer) Then
										If .Item("CallTimer") <> SIPRec.CallTimer Then
											.Item("CallTimer") = SIPRec.CallTimer
											RecsChanged = True
										End If
									End If

								End If

								If DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj) Then

									If CopyItems.Contains(ItemsToCopy.SIPOptTimer) Then
										If .Item("OptionsTimer") <> SIPRec.OptionsTimer Then
											.Item("OptionsTimer") = SIPRec.OptionsTimer
											RecsChanged = True
										End If
									End If

									If CopyItems.Contains(ItemsToCopy.SIPKeepAlive) Then
										If .Item("KeepAliveTimer") <> SIPRec.KeepAliveTimer Then
											.Item("KeepAliveTimer") = SIPRec.KeepAliveTimer
											RecsChanged = True
										End If
									End If

								End If

								If CopyItems.Contains(ItemsToCopy.SIPBusyMsg) AndAlso DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) Then
									If .Item("BusyMessage") <> SIPRec.BusyMessage Then
										.Item("BusyMessage") = SIPRec.BusyMessage
										RecsChanged = True
									End If
								End If

								If CopyItems.Contains(ItemsToCopy.SIPRingTimeout) AndAlso DEVINFO(DevType).SIPRingTimeout.HasFeature(FeatSet, VersObj) Then
									If .Item("RingTimeout") <> SIPRec.RingTimeout Then
										.Item("RingTimeout") = SIPRec.RingTimeout
										RecsChanged = True
									End If
								End If

								If DEVINFO(DevType).SIPVolumes.HasFeature(FeatSet, VersObj) Then

									' Output-only devices never receive the receive volume, and
									' AnySkipped is not set for it.
									If CopyItems.Contains(ItemsToCopy.SIPRecVol) AndAlso Not DEVINFO(DevType).SIPOutputOnly Then
										If .Item("SIPRecVol") <> SIPRec.SIPRecVol Then
											.Item("SIPRecVol") = SIPRec.SIPRecVol
											RecsChanged = True
										End If
									End If

									If CopyItems.Contains(ItemsToCopy.SIPXmtVol) Then
										If .Item("SIPXmtVol") <> SIPRec.SIPXmtVol Then
											.Item("SIPXmtVol") = SIPRec.SIPXmtVol
											RecsChanged = True
										End If
									End If

								End If

								' The SRTP item carries both SRTP and EncryptMedia together.
								If CopyItems.Contains(ItemsToCopy.SIP_SRTP) AndAlso DEVINFO(DevType).SIP_SRTP.HasFeature(FeatSet, VersObj) Then
									If .Item("SRTP") <> SIPRec.SRTP Then
										.Item("SRTP") = SIPRec.SRTP
										RecsChanged = True
									End If
									If .Item("EncryptMedia") <> SIPRec.EncryptMedia Then
										.Item("EncryptMedia") = SIPRec.EncryptMedia
										RecsChanged = True
									End If
								End If

								'Update proxy/register
								If CopyItems.Contains(ItemsToCopy.SIPServers) Then

									If IsDefinedAddress(SIPRec.ProxyAddress) Then
										NewAddress = SIPRec.ProxyAddress
										NewPort = SIPRec.ProxyPort
										NewServPort = SIPRec.ProxyPortTLS
									Else
										SetProxy = True
										NewAddress = "0.0.0.0"
										NewPort = 5060
										NewServPort = 5061
									End If

									' When the TLS settings differ and the source has a real
									' address, nothing is written and the item counts as skipped.
									' Only the port for the source's transport is copied, unless
									' SetProxy forces both.
									If (SourceUsingTLS = DestUsingTLS) Or SetProxy Then

										If .Item("ProxyAddress") <> NewAddress Then
											.Item("ProxyAddress") = NewAddress
											ResetToZero = SetProxy
											' ServerChanged reflects only an address change. A
											' port-only change sets just RecsChanged.
											ServerChanged = True
											RecsChanged = True
										End If

										If (SourceUsingTLS Or SetProxy) Then
											If .Item("ProxyPortTLS") <> NewServPort Then
												.Item("ProxyPortTLS") = NewServPort
												RecsChanged = True
											End If
										End If

										If (Not SourceUsingTLS Or SetProxy) Then
											If .Item("ProxyPort") <> NewPort Then
												.Item("ProxyPort") = NewPort
												RecsChanged = True
											End If
										End If

									Else
										AnySkipped = True
									End If

								End If

								' This block must stay after the proxy block because it reads
								' ResetToZero. A reset clears RegisterProxy even when SIPRegister
								' was not selected.
								If CopyItems.Contains(ItemsToCopy.SIPRegister) Or ResetToZero Then
									Dim NewVal As Boolean
									NewVal = Not ResetToZero AndAlso SIPRec.RegisterProxy
									If .Item("RegisterProxy") <> NewVal Then
										.Item("RegisterProxy") = NewVal
										RecsChanged = True
									End If
								End If

								' A reset clears DNSSrv the same way. A device without the
								' SIPBackups feature always gets False here, even when the source
								' value is True.
								If CopyItems.Contains(ItemsToCopy.SIPDNSSrv) Or ResetToZero Then
									Dim NewVal As Boolean
									If DEVINFO(DevType).SIPBackups.HasFeature(VersObj) Then
										NewVal = Not ResetToZero AndAlso SIPRec.DNSSrv
									Else
										NewVal = False
									End If
									If .Item("DNSSrv") <> NewVal Then
										.Item("DNSSrv") = NewVal
										RecsChanged = True
									End If
								End If

								Dim CopyRTPPort As Boolean, CopyRTPVideoPort As Boolean
								If CopyItems.Contains(ItemsToCopy.SIPRTPPortDual) Then
									CopyRTPPort = True
									CopyRTPVideoPort = True
								ElseIf CopyItems.Contains(ItemsToCopy.SIPRTPPortMain) Then
									CopyRTPPort = True
									CopyRTPVideoPort = False
								End If

								If CopyRTPPort Or CopyRTPVideoPort Then

									Dim HasVideo As Boolean

									'Determine whether device has video
									HasVideo = DEVINFO(DevType).HasVideo
									If Not HasVideo Then
										CopyRTPVideoPort = False
									End If

									' Each RTP port is checked against the other channels of this
									' MacNum, except for channel 9999. Any clash cancels both the
									' audio and the video port, so the pair is never half copied.
									If CopyRTPPort And (ItemNum <> VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL) Then
										If SIPChannels_RTPPortUsed(MacNum, ItemNum, SIPRec.RTPPort, HasVideo) Then
											'Port being used - skip
											CopyRTPPort = False
											CopyRTPVideoPort = False
											AnySkipped = True
										End If
									End If
									If CopyRTPVideoPort And (ItemNum <> VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL) Then
										If SIPChannels_RTPPortUsed(MacNum, ItemNum, SIPRec.RTPVideoPort, HasVideo) Then
											'Port being used - skip
											CopyRTPPort = False
											CopyRTPVideoPort = False
											AnySkipped = True
										End If
									End If

									If CopyRTPPort Then
										If .Item("RTPPort") <> SIPRec.RTPPort Then

											' When only the audio port is copied on a video
											' device, the copy is skipped if the new audio port
											' equals the target's current video port. For example,
											' copying RTPPort 10000 onto a row whose RTPVideoPort
											' is 10000 is refused.
											If HasVideo And Not CopyRTPVideoPort Then
												'We are changing the RTP port and not changing
												' the video port - if the ports are currently
												' the same and only the RTP port is allowed, then
												' we are not going to make a change.
												If .Item("RTPVideoPort") = SIPRec.RTPPort Then
													CopyRTPPort = False
													AnySkipped = True
												End If
											End If

											If CopyRTPPort Then
												.Item("RTPPort") = SIPRec.RTPPort
												RecsChanged = True
											End If

										End If
									End If

									If CopyRTPVideoPort Then
										If .Item("RTPVideoPort") <> SIPRec.RTPVideoPort Then
											.Item("RTPVideoPort") = SIPRec.RTPVideoPort
											RecsChanged = True
										End If
									End If

								End If

								' Video payload, auto destinations, relay tone and dial code apply
								' only to SIPPlus devices.
								If DEVINFO(DevType).SIPLevel = SIPLevels.SIPPlus Then

									If DEVINFO(DevType).HasVideo AndAlso CopyItems.Contains(ItemsToCopy.SIPVideoPayload) Then
										If .Item("RTPVideoPayload") <> SIPRec.RTPVideoPayload Then
											.Item("RTPVideoPayload") = SIPRec.RTPVideoPayload
											RecsChanged = True
										End If
									End If

									Dim NewAuto As String, NewSecondAuto As String
									Dim CurAuto As String, CurSecondAuto As String
									Dim UseForTrunk As Boolean

									CurAuto = CType(.Item("AutoDestination"), String)
									CurSecondAuto = CType(.Item("SecAutoDestination"), String)

									'Preset to include all current destinations
									NewAuto = CurAuto
									NewSecondAuto = CurSecondAuto

									'Determine if primary destination is contained in SIP table
									'Preset if unit controls own pager
									If DEVINFO(DevType).PropType = PropTypes.UPI Then
										' ModeCode is looked up only for the UP property type.
										' Every other device passes UPIPageModes.NotSet to
										' UseSIPAutoDest.
										ModeCode = CType(UPIProps_GetIFMode(MacNum), UPIPageModes)
									End If

									'Figure out whether or not to use SIP destination
									If DEVINFO(DevType).UseSIPAutoDest(FeatSet, VersObj, ModeCode) Then

										If CopyItems.Contains(ItemsToCopy.SIPAutoDest) Then
											NewAuto = SIPRec.AutoDestination
										End If

										' The trunk (channel 9999 with the multi-destination
										' feature) takes the secondary destination even when the
										' device lacks SIPSecAutoDest. The identical-destination
										' rule below does not apply to the trunk.
										If ItemNum = VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL AndAlso DEVINFO(DevType).SIPTrunkMultiDest.HasFeature(FeatSet, VersObj) Then
											UseForTrunk = True
										End If

										If CopyItems.Contains(ItemsToCopy.SIPSecAutoDest) Then
											If UseForTrunk Then
												NewSecondAuto = SIPRec.SecAutoDestination
											ElseIf DEVINFO(DevType).SIPSecAutoDest.HasFeature(VersObj) Then
												NewSecondAuto = SIPRec.SecAutoDestination
											End If
										End If

									End If

									If (NewAuto <> CurAuto) Or (NewSecondAuto <> CurSecondAuto) Then

										' Only when a destination changed: for non-trunk use, a
										' secondary that matches the primary ignoring case is
										' cleared. For example, "Lobby" and "lobby" leaves
										' SecAutoDestination as "".
										If Not UseForTrunk AndAlso (StrComp(NewAuto, NewSecondAuto, CompareMethod.Text) = 0) Then
											'If the feature is not enabled for trunk
											' and the dests are identical, set the
											' secondary to an empty string
											NewSecondAuto = ""
										End If

										If NewAuto <> CurAuto Then
											.Item("AutoDestination") = NewAuto
											RecsChanged = True
										End If
										If NewSecondAuto <> CurSecondAuto Then
											.Item("SecAutoDestination") = NewSecondAuto
											RecsChanged = True
										End If

									End If

									If CopyItems.Contains(ItemsToCopy.SIPRelayTone) AndAlso _
										DEVINFO(DevType).SIPRelayTone.HasFeature(VersObj) AndAlso DEVINFO(DevType).SplitDoorUnlock Then
										If .Item("RelayTone") <> SIPRec.RelayTone Then
											.Item("RelayTone") = SIPRec.RelayTone
											RecsChanged = True
										End If
									End If

									If CopyItems.Contains(ItemsToCopy.SIPReqDialCode) Then

										ReqDialCode = False
										' The dial code is copied only for channel 9999 on a
										' device with the trunk dial-code feature. It also needs
										' security to be off, or the device to lack the
										' SecureSource feature. Otherwise the item is dropped
										' without setting AnySkipped.
										If ItemNum = VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL AndAlso DEVINFO(DevType).SIPTrunkDialCode.HasFeature(FeatSet, VersObj) Then
											If Not UseSecurity Then
												ReqDialCode = True
											ElseIf Not DEVINFO(DevType).SecureSource.HasFeature(FeatSet, VersObj) Then
												ReqDialCode = True
											End If
										End If

										If ReqDialCode AndAlso .Item("ReqDialCode") <> SIPRec.ReqDialCode Then
											.Item("ReqDialCode") = SIPRec.ReqDialCode
											RecsChanged = True
											' When the requirement is turned off on the trunk, the
											' stored start key must still be valid. An invalid key
											' is replaced with "#". If that write fails, Success
											' becomes False, but the row below is still saved.
											If Not SIPRec.ReqDialCode And (ItemNum = VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL) AndAlso DEVINFO(DevType).SIPControl.HasFeature(VersObj) Then
												If Not dbSIPControl.ValidTrunkStartKey(SIPControl_GetStartKey(MacNum, ItemNum)) Then
													If Not SIPControl_SetStartKey(MacNum, ItemNum, "#") Then
														Success = False
													End If
												End If
											End If
										End If

									End If

								End If

								'Update DB record if needed
								If RecsChanged Then
									' The row is written once, at the end, and only if some field
									' changed. Every change above lives only in DT until this
									' point.
									Using Bldr As DbCommandBuilder = GetDbCommandBuilder(Adapter)
										Adapter.UpdateCommand = Bldr.GetUpdateCommand
										PerformUpdate(Adapter, DT)
									End Using
								End If

							End With
						End If

					End Using

				End Using

			End If

			'If we made it through, return with value
			Return Success

		Catch ex As Exception
			'An error has occurred or validation failed
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Deleting a channel that does not exist still returns True. RecsChanged tells whether a row
	''' was removed.
	''' </summary>
	Public Function SIPChannels_Delete(ByVal MacNum As String, ByVal Channel As Integer, ByRef RecsChanged As Boolean) As Boolean

		'PURPOSE: To delete a record from the SIPChannels table
		'    INPUT: MacNum - MacNum of the unit being read
		'           Channel - channel number being deleted
		'   OUTPUT: None
		'   RETURN: RecsChanged - True if DB was modified
		'           True/False if successful or not

		Dim Qry As String
		Dim RecsAffctd As Integer

		Try

			'Preset to indicate no change
			RecsChanged = False

			'Prepare command string
			Qry = "DELETE FROM SIPCHANNELS WHERE " & _
				  "(MacNum='" & FixString(MacNum) & "') AND " & _
				  "(Channel=" & Channel & ")"

			'Perform command
			RecsAffctd = PerformCommand(Qry)

			'If something was changed, set indicator
			If RecsAffctd > 0 Then
				RecsChanged = True
			End If

			'If we made it through, return with success
			Return True

		Catch ex As Exception
			'An error has occurred or validation failed
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Removes every channel row for this MacNum. It returns True even when none existed.
	''' </summary>
	Public Function SIPChannels_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

		'PURPOSE: To delete all records for a specified MacNum from the SIPChannels table
		'    INPUT: MacNum - MacNum of the unit being read
		'   OUTPUT: None
		'   RETURN: RecsChanged - True if DB was modified
		'           True/False if successful or not

		Dim Qry As String
		Dim RecsAffctd As Integer

		Try

			'Preset to indicate no change
			RecsChanged = False

			'Prepare command string
			Qry = "DELETE FROM SIPCHANNELS WHERE " & _
				  "(MacNum='" & FixString(MacNum) & "')"

			'Perform command
			RecsAffctd = PerformCommand(Qry)

			'If something was changed, set indicator
			If RecsAffctd > 0 Then
				RecsChanged = True
			End If

			'If we made it through, return with success
			Return True

		Catch ex As Exception
			'An error has occurred or validation failed
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	Public Function SIPChannels_GetLoadedNums(ByVal MacNum As String, ByRef ChannelNums As HashSet(Of Integer)) As Boolean

		'PURPOSE: To get a collection of all channels for which records exist in the SIPChannels table
		'    INPUT: MacNum - MacNum for which records of interest
		'   OUTPUT: None
		'   RETURN: ChannelNums - populated with channel numbers
		'           True/False if successful or not

		Dim Qry As String
		Dim TmpNum As Integer

		Try

			'Preset output to new object
			ChannelNums = New HashSet(Of Integer)

			'Prepare query string
			Qry = "SELECT Channel FROM SIPCHANNELS WHERE " & _
				  "(MacNum='" & FixString(MacNum) & "') " & _
				  "ORDER BY Channel"

			'Create data table
			Using DT As DataTable = FillDataTable("SIPCHANNELS", Qry)

				'If no records then exit
				If DT.Rows.Count > 0 Then

					For Each CurRow As DataRow In DT.Rows
						TmpNum = CType(CurRow("Channel"), Integer)
						ChannelNums.Add(TmpNum)
					Next

				End If

			End Using

			'If we made it through, return with success
			Return True

		Catch ex As Exception
			'An error has occurred or validation failed
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' SIPRec is assigned only when the row exists. Otherwise the caller's reference is left as
	''' passed and False is returned.
	''' </summary>
	Public Function SIPChannels_GetItem(ByRef SIPRec As dbSIPChannel, ByVal MacNum As String, ByVal Channel As Integer) As Boolean

		'PURPOSE: To read a single record from the SIPChannels table
		'    INPUT: MacNum - MacNum for record to be read
		'           Channel - Channel number for record to be read
		'   OUTPUT: None
		'   RETURN: SIPRec - Filled object if successful
		'           True/False if successful or not

		Dim Qry As String
		Dim Success As Boolean

		Try

			'Prepare query string
			Qry = "SELECT * FROM SIPCHANNELS WHERE " & _
				  "(MacNum='" & FixString(MacNum) & "') AND " & _
				  "(Channel=" & Channel & ")"

			'Create data table
			Using DT As DataTable = FillDataTable("SIPCHANNELS", Qry)

				'If no records then exit
				If DT.Rows.Count > 0 Then

					With DT.Rows(0)

						'Create output object
						SIPRec = New dbSIPChannel

						'Store parameters
						SIPRec.MacNum = CType(.Item("MacNum"), String)
						SIPRec.Channel = CType(.Item("Channel"), Integer)

						'Fill in data
						SIPRec.PhoneNumber = CType(.Item("PhoneNumber"), String)
						SIPRec.AutoDestination = CType(.Item("AutoDestination"), String)
						SIPRec.SecAutoDestination = CType(.Item("SecAutoDestination"), String)
						SIPRec.UserName = CType(.Item("UserName"), String)
						SIPRec.Secret = CType(.Item("Secret"), String)
						SIPRec.Realm = CType(.Item("Realm"), String)
						SIPRec.CIDName = CType(.Item("CIDName"), String)
						SIPRec.CIDNumber = CType(.Item("CIDNumber"), String)
						SIPRec.ProxyAddress = CType(.Item("ProxyAddress"), String)
						SIPRec.RegisterProxy = CType(.Item("RegisterProxy"), Boolean)
						SIPRec.ProxyPort = CType(.Item("ProxyPort"), Integer)
						SIPRec.ProxyPortTLS = CType(.Item("ProxyPortTLS"), Integer)
						SIPRec.SIPPort = CType(.Item("SIPPort"), Integer)
						SIPRec.SIPPortTLS = CType(.Item("SIPPortTLS"), Integer)
						SIPRec.RTPPort = CType(.Item("RTPPort"), Integer)
						SIPRec.VOXSilence = CType(.Item("VOXSilence"), Boolean)
						SIPRec.OutboundProxy = CType(.Item("OutboundProxy"), String)
						SIPRec.OutboundPort = CType(.Item("OutboundPort"), Integer)
						SIPRec.OutboundPortTLS = CType(.Item("OutboundPortTLS"), Integer)
						SIPRec.Description = CType(.Item("Description"), String)

						SIPRec.IdleTimeout = CType(.Item("IdleTimeout"), Integer)
						SIPRec.CallTimer = CType(.Item("CallTimer"), Integer)

						SIPRec.DNSSrv = CType(.Item("DNSSrv"), Boolean)
						SIPRec.RelayTone = CType(.Item("RelayTone"), String)

						SIPRec.RTPVideoPort = CType(.Item("RTPVideoPort"), Integer)
						SIPRec.RTPVideoPayload = CType(.Item("RTPVideoPayload"), Integer)

						SIPRec.OptionsTimer = CType(.Item("OptionsTimer"), Integer)
						SIPRec.KeepAliveTimer = CType(.Item("KeepAliveTimer"), Integer)
						SIPRec.BusyMessage = CType(.Item("BusyMessage"), String)
						SIPRec.VIPChannels = CType(.Item("VIPChannels"), Integer)

						SIPRec.ReqDialCode = CType(.Item("ReqDialCode"), Boolean)
						SIPRec.ValidateCert = CType(.Item("ValidateCert"), Boolean)

						SIPRec.SRTP = CType(.Item("SRTP"), Boolean)
						SIPRec.EncryptMedia = CType(.Item("EncryptMedia"), Boolean)

						SIPRec.RingTimeout = CType(.Item("RingTimeout"), Integer)

						SIPRec.SIPRecVol = CType(.Item("SIPRecVol"), Integer)
						SIPRec.SIPXmtVol = CType(.Item("SIPXmtVol"), Integer)

						'Indicate success
						Success = True

					End With

				End If

			End Using

			'If we made it through, return with value
			Return Success

		Catch ex As Exception
			'An error has occurred or validation failed
			Trace.WriteLine(ex.ToString)
			Return Success
		End Try

	End Function

#End Region

End Class
