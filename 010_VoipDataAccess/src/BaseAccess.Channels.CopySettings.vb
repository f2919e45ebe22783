Imports System.Data.Common
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataTables
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
	Inherits AccessHost


#Region "Channelss support"


	''' <summary>
	''' Copy selected channel settings to specified channel.
	''' </summary>
	''' <param name="ChanRec">Populated record containing settings from source channel.</param>
	''' <param name="DestItem">Populated <see cref="CopyDestItem"/> object describing
	''' the destination channel and device.</param>
	''' <param name="FeatSet">Optional populated <see cref="FeatureSet"/> object. If present, the
	''' FeatureSet will be used to validate value ranges and supported features.</param>
	''' <param name="CopyItems">Populated <see cref="HashSet(Of VoipDeviceInfo.DeviceEnums.ItemsToCopy)"/>
	''' object indicating which settings to copy.</param>
	''' <param name="RecsChanged">Set to True by the method if any database updates were made.</param>
	''' <param name="VolsChanged">Set to True by the method if volume settings were updated.</param>
	''' <param name="VOXChanged">Set to True by the method if the VOX value has changed.</param>
	''' <param name="NewVOXValue">Contains the new VOX value if it has changed.</param>
	''' <param name="AnySkipped">Set to True by the method if one or more settings were
	''' skipped due to implementation errors or limitations.</param>
	''' <returns>True if Success, False otherwise.</returns>
	''' <remarks> This method copies settings from an existing Channels record to another channel.
	''' The source channel is identified by a populated <see cref="dbChannel"/> record. The destination
	''' is described by a <see cref="CopyDestItem"/> object. The <paramref name="FeatSet"/> parameter is
	''' used to validate ranges and indicate available features. <paramref name="RecsChanged"/>,
	''' <paramref name="VolsChanged"/>, <paramref name="VOXChanged"/>, <paramref name="NewVOXValue"/>, and
	''' <paramref name="AnySkipped"/> are output parameters that return useful values to the caller.
	''' Refer to the <see cref="ItemsToCopy"/> enumeration for a list of what specific settings can be
	''' copied. If a feature is not supported by the destination device the setting will not be checked
	''' or copied.</remarks>
	Public Function Channels_CopySettings(ByVal ChanRec As dbChannel, ByVal DestItem As CopyDestItem,
	 ByVal FeatSet As FeatureSet, ByVal CopyItems As HashSet(Of ItemsToCopy),
	 ByRef RecsChanged As Boolean, ByRef VolsChanged As Boolean, ByRef VOXChanged As Boolean,
	 ByRef NewVOXValue As Boolean, ByRef AnySkipped As Boolean) As Boolean

		Dim cardInfo As VCSDevice.CardItem = Nothing ' Found card info goes here

		Try
			Dim success As Boolean = True
			' Outputs are reset on entry so a caller never sees values left from an earlier call.
			RecsChanged = False ' No changes committed yet
			Dim PassChanged As Boolean = False ' No stealth mode password change yet
			VolsChanged = False
			VOXChanged = False
			NewVOXValue = False
			AnySkipped = False ' Haven't skipped any settings yet
			' When this ends up True, receive and extended receive volumes are not copied.
			Dim gwOneWay As Boolean = False	  'default globally for all channels
			Dim PageOnlyChan As Boolean = False ' Haven't determined if this is a PageOnly channel yet
			Dim DevType As Integer = DestItem.DevType
			Dim ChanNum As Integer = DestItem.ItemNum
			Dim FirmwareVersion As System.Version = DestItem.VersObj
			Dim CardType As Integer = DestItem.CardType
			' This starts as the channel number and is replaced by the port within the card on
			' serial card devices.
			Dim SerialPort As Integer = DestItem.ItemNum		' In case of a Serial card device
			Dim HasSerialCards As Boolean = DEVINFO(DevType).HasSerialCards
			' DestItem is read here before any null check, so a Nothing DestItem ends in the Catch
			' and the method returns False.
			Dim AutoDestAllowed As Boolean = DEVINFO(DevType).ChannelHasAutoDest(ChanNum, FeatSet, FirmwareVersion)
			Dim destAddrStyle As AddrStyles = DEVINFO(DevType).GetAddrStyle(FirmwareVersion)

#Region "Prerequisites"
			' Check for the NULL objects
			If success Then
				If ChanRec Is Nothing Then
					success = False
				ElseIf CopyItems Is Nothing Then
					success = False
				ElseIf CopyItems.Count = 0 Then
					' An empty CopyItems set is treated as a failure, not as a successful no-op.
					success = False
				End If
			End If

			' If we are working with a card-supporting device, see if we can get some card info.
			If success Then
				If HasSerialCards Then
					' A device with serial cards but no card table fails the whole copy.
					If DEVINFO(DevType).CardInfo Is Nothing Then
						success = False
					Else
						cardInfo = DEVINFO(DevType).CardInfo.GetItem(CType(CardType, VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes))
						If cardInfo Is Nothing Then
							success = False
						Else
							' Get corrected port number within card
							SerialPort = VCSDevice.VCSCardInfo.GetCardPort(ChanNum)
							' A negative port means the channel does not map to a port on the
							' card, and the copy fails.
							If SerialPort < 0 Then success = False
						End If
					End If
				End If
			End If

			' Tag any Page-Only Channels
			If FeatSet IsNot Nothing Then
				' Without a FeatSet the channel is never treated as page-only.
				If DEVINFO(DevType).PageOnlyChans.HasFeature(FeatSet, FirmwareVersion) Then
					Dim pgOnlyChans As HashSet(Of Integer) = FeatSet.GetFeatStringValues _
					(FeatureTypes.GB_PageOnlyChans)
					If pgOnlyChans.Contains(ChanNum) Then PageOnlyChan = True
				End If
			End If
#End Region
			If success Then 'Check for globally turned on OneWayFlag
				' The destination row is reloaded from CHANNELS. All edits go into this row and
				' are committed once at the end.
				Dim sql As String = "SELECT * FROM CHANNELS WHERE (MacNum='" & _
				  MiscSupport.FixString(DestItem.MacNum) & "') AND (Channel=" & CStr(ChanNum) & ")"
				Using tbl As New DataTable("CHANNELS")
					Using da As DbDataAdapter = GetDbDataAdapter(sql)
						' FillSchema runs before Fill so the table carries the source key
						' information. The command builder below needs it to generate the
						' UpdateCommand.
						da.FillSchema(tbl, SchemaType.Source)
						da.Fill(tbl)

						If tbl.Rows.Count = 0 Then
							success = False
						Else 'could be multiple matches
							' Only the first matching row is edited; any other matches are left
							' untouched.
							Dim r1 As DataRow = tbl.Rows(0)

							' CStr throws on a DBNull column. That lands in the Catch and the
							' method returns False.
							Dim BaseDialCode As String = CStr(r1.Item("dialcode"))
							Dim BaseAutoDest As String = CStr(r1.Item("autodestination"))
							Dim BaseSecAutoDest As String = CStr(r1.Item("secautodestination"))
							Dim AutoDest As String = BaseAutoDest
							Dim SecAutoDest As String = BaseSecAutoDest

							Dim AuxLimitsApply As Boolean = False	' True if Auto Dest limits apply to this channel
							Dim AuxInputChanged As Boolean = False ' True of we changed the AuxInput field for this channel

#Region "One-Way Flag"
							' Page-only channels are treated as one-way, so receive and extended
							' receive volumes are never copied to them.
							If PageOnlyChan Then
								gwOneWay = True	  'page only devices don't support oneWayFlag

							Else

								' The line-out flag is checked first. The one-way flag, global or
								' per channel, is consulted only if line-out did not already mark
								' the channel one-way.
								If Not gwOneWay AndAlso DEVINFO(DevType).AllowLineOutToggle(FeatSet, FirmwareVersion) Then
									gwOneWay = CBool(r1.Item("LineOutFlag"))
								End If

								If Not gwOneWay Then
									If DEVINFO(DevType).AllowOneWayToggle(FirmwareVersion) Then
										If DEVINFO(DevType).OneWayGlobal Then
											' If the box-wide one-way flag cannot be read, the
											' whole copy fails and no settings are examined or
											' written.
											If Not Boxes_GetOneWayFlag(DestItem.MacNum, gwOneWay) Then
												success = False
											End If
										Else
											gwOneWay = CBool(r1.Item("OneWayFlag"))
										End If
									End If
								End If

							End If
#End Region

							' On failure no setting is examined and RecsChanged stays False, so
							' the update below does not run.
							If success Then
#Region "Auxiliary Input"
								' Check the auxiliary input flag for changes
								If DEVINFO(DevType).ChannelAuxInput.HasFeature(FirmwareVersion) Then
									' We update the auxiliary input flag here because the setting doesn't have its own
									' copy flag and we honor whatever is the source value regardless of whether or not
									' we actually change the flag. We block access to the auto destinations below if
									' the flag is set for this device.
									If CopyItems.Contains(ItemsToCopy.ChnlAuxInput) Then
										If r1.Item("AuxInput") <> ChanRec.AuxInput Then
											r1.Item("AuxInput") = ChanRec.AuxInput
											AuxInputChanged = True
											RecsChanged = True
										End If
									End If
									' Establish upper ranges for Auto Destinations based on AuxInput TRUE or FALSE
									If CBool(r1.Item("AuxInput")) Then AuxLimitsApply = DEVINFO(DevType).ChannelAuxLimits
								End If
#End Region

#Region "Auto Destination"
								' Does the Auto Destination limit still apply? If it does, mark all limited Auto
								' Destinations blank and we will make sure they get set below by allowing the
								' copy checks to take place. The if they aren't equal check prevents
								' resetting the destination when AuxLimitsApply changed to TRUE from another
								' setting or if the destinations are already blank.
								If CopyItems.Contains(ItemsToCopy.ChnlAutoDest) Or (AuxInputChanged And AuxLimitsApply) Then
									' This block also runs when AuxInput was just turned on under
									' aux limits, even if ChnlAutoDest was not requested.
									' That way a newly limited channel always has its auto
									' destination cleared.
									If AuxLimitsApply Then
										AutoDest = ""
									ElseIf AutoDestAllowed Then
										' Don't allow a copy if it would resolve in an error.
										If BaseDialCode = ChanRec.AutoDestination Then
											' An auto destination equal to the destination
											' channel's own dial code is stored blank instead of
											' copied. For example, with dial code "101" and source
											' auto destination "101", the result is "".
											AutoDest = ""
										Else
											AutoDest = ChanRec.AutoDestination
										End If
									End If
								End If

#End Region

#Region "Secondary Auto Destination"
								' Does the Secondary Auto Destination limit still apply? If it does, mark all limited
								' Secondary Auto Destinations blank and we will make sure they get set below by
								' allowing the copy checks to take place. The if they aren't equal check prevents
								' resetting the destination when AuxLimitsApply changed to TRUE from another
								' setting or if the destinations are already blank.
								If CopyItems.Contains(ItemsToCopy.ChnlSecAutoDest) Or (AuxInputChanged And AuxLimitsApply) Then
									If AuxLimitsApply Then
										SecAutoDest = ""
									ElseIf AutoDestAllowed AndAlso DEVINFO(DevType).ChannelSecAutoDest.HasFeature(FeatSet, FirmwareVersion) Then
										' Don't allow a copy if it would resolve in an error.
										If BaseDialCode = ChanRec.SecAutoDestination Then
											SecAutoDest = ""
										Else
											SecAutoDest = ChanRec.SecAutoDestination
										End If
									End If
								End If
#End Region
								' If the Auto Destinations were resolved differently, update them and allow the process
								' to do the database updates after all other checks are complete. Doing it this way
								' prevents redundant updates to the underlying Dialcode table if updating individual
								' auto destinations during the below copy processes.
								If AutoDest <> BaseAutoDest Or SecAutoDest <> BaseSecAutoDest Then

									' It's OK for only one of the auto destinations to have a destination value. If
									' Both destinations are the same, though, then delete the Secondary value.
									If StrComp(AutoDest, SecAutoDest, CompareMethod.Text) = 0 AndAlso Not DEVINFO(DevType).AllowChannelAutoDestMatch Then
										' The match is case-insensitive, so "Lobby" and "lobby"
										' count as the same. Clearing the secondary can bring it
										' back to its stored value, in which case nothing is
										' written for it.
										SecAutoDest = ""
									End If

									' Can't just use the dialcode table update method here because the new and
									' existing DialCodes may already exist and we are returning to the caller
									' to commit the changes. The alternative would be to write the auto destinations
									' to the dialcode table and force the Channels table here to be updated so the
									' same autodests are in use by both tables or just changing hierarchies. Neither
									' option seems worth that hassle so, since Autodestinations are not required, we
									' will just let them be changed but leave best practices to the discretion of
									' the user.
									If AutoDest <> BaseAutoDest Then
										' Each auto destination is written only if it differs from
										' the value loaded from the row.
										r1.Item("autodestination") = AutoDest
										RecsChanged = True
									End If
									If SecAutoDest <> BaseSecAutoDest Then
										r1.Item("secautodestination") = SecAutoDest
										RecsChanged = True
									End If

								End If

#Region "VOX"

								' VOX is forced off under aux limits even when ChnlVOX was not
								' requested. On devices without channel VOX, a requested copy
								' writes False.
								If CopyItems.Contains(ItemsToCopy.ChnlVOX) Or (AuxInputChanged And AuxLimitsApply) Then

									Dim VOX As Boolean
									If AuxLimitsApply Then
										VOX = False
									ElseIf DEVINFO(DevType).HasChannelVOX Then
										VOX = ChanRec.VOX
									Else
										VOX = False
									End If

									If r1.Item("vox") <> VOX Then
										r1.Item("vox") = VOX
										RecsChanged = True
										VOXChanged = True
										' NewVOXValue carries meaning only when VOXChanged is
										' True; otherwise it stays False from the reset.
										NewVOXValue = VOX
									End If

								End If

#End Region

#Region "Codec"
								' A codec missing from the destination's supported list is not
								' written and sets AnySkipped. The stored codec stays as it was.
								If CopyItems.Contains(ItemsToCopy.ChnlCodecType) AndAlso _
								 DEVINFO(DevType).HasChannelCodec AndAlso r1.Item("codectype") <> ChanRec.CodecType Then
									' Do not copy values not in the drop list for this device
									If DEVINFO(DevType).GetSupportedCodecs(FeatSet, FirmwareVersion).Contains _
									(CType(ChanRec.CodecType, Codecs)) Then
										r1.Item("codectype") = ChanRec.CodecType
										RecsChanged = True
									Else
										AnySkipped = True
									End If
								End If
#End Region

#Region "Forward on Busy"
								If CopyItems.Contains(ItemsToCopy.ChnlFwdBusy) AndAlso _
								 DEVINFO(DevType).HasChannelFwdBusy Then
									' Forwarding to the channel's own dial code is stored as
									' blank. The stored value is only cleared if it is not already
									' blank.
									If BaseDialCode = ChanRec.FwdBusy Then
										If r1.Item("fwdbusy") <> "" Then
											r1.Item("fwdbusy") = ""
											RecsChanged = True
										End If
									ElseIf r1.Item("fwdbusy") <> ChanRec.FwdBusy Then
										r1.Item("fwdbusy") = ChanRec.FwdBusy
										RecsChanged = True
									End If
								End If
#End Region

#Region "Forward on No Answer"
								If CopyItems.Contains(ItemsToCopy.ChnlFwdNoAnswer) AndAlso _
								 DEVINFO(DevType).ChannelFwdNoAnswer.HasFeature(FeatSet, FirmwareVersion) Then
									' Same rule as forward on busy: a target equal to the
									' channel's own dial code is stored blank.
									If BaseDialCode = ChanRec.FwdNoAnswer Then
										If r1.Item("fwdnoanswer") <> "" Then
											r1.Item("fwdnoanswer") = ""
											RecsChanged = True
										End If
									ElseIf r1.Item("fwdnoanswer") <> ChanRec.FwdNoAnswer Then
										r1.Item("fwdnoanswer") = ChanRec.FwdNoAnswer
										RecsChanged = True
									End If
								End If
#End Region

#Region "Number of Rings"
								' Ring count is gated on the forward-on-no-answer feature, the
								' same test used for the forwarding target above.
								If CopyItems.Contains(ItemsToCopy.ChnlNumRings) AndAlso _
								 DEVINFO(DevType).ChannelFwdNoAnswer.HasFeature(FeatSet, FirmwareVersion) Then
									Dim SourceRings As Integer = ChanRec.NumRings
									If r1.Item("numrings") <> SourceRings Then
										Dim MaxRings As Integer = DeviceInfo.GetMaxNumRings(FeatSet)
										' Only the upper bound is checked, and an out-of-range
										' count is skipped rather than clamped. For example, with
										' a maximum of 8, a source of 10 leaves the stored value
										' and sets AnySkipped.
										If SourceRings > MaxRings Then
											AnySkipped = True
										Else
											r1.Item("numrings") = SourceRings
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Active Call Timer"
								If CopyItems.Contains(ItemsToCopy.ChnlNoFwdTimeout) AndAlso _
								 DEVINFO(DevType).ChannelNoFwdTimeout.HasFeature(FeatSet, FirmwareVersion) Then
									If r1.Item("NoFwdTimeout") <> ChanRec.NoFwdTimeout Then
										r1.Item("NoFwdTimeout") = ChanRec.NoFwdTimeout
										RecsChanged = True
									End If
								End If
#End Region

#Region "Volumes"
								'Volumes
								If Not gwOneWay Then
									'Receive volume
									If CopyItems.Contains(ItemsToCopy.ChnlRecVol) AndAlso _
									 DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.RecVol) Then
										' Receive volume is reached only when the channel is not
										' one-way.
										If r1.Item("recvol") <> ChanRec.RecVol Then
											r1.Item("recvol") = ChanRec.RecVol
											RecsChanged = True
											VolsChanged = True
										End If
									End If
								End If
								'Transmit volume
								If CopyItems.Contains(ItemsToCopy.ChnlXmtVol) AndAlso _
								 DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.XmtVol) Then
									If r1.Item("xmtvol") <> ChanRec.XmtVol Then
										r1.Item("xmtvol") = ChanRec.XmtVol
										RecsChanged = True
										VolsChanged = True
										'"PageVol" tracks transmit volume for non-page devices (GEN5)
										If Not DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.PageVol) Then
											' On devices without a page volume, PageVol mirrors
											' the transmit volume. RecsChanged was already set by
											' the xmtvol change, so this write is still committed.
											If r1.Item("PageVol") <> ChanRec.XmtVol Then
												r1.Item("PageVol") = ChanRec.XmtVol
											End If
										End If
									End If
								End If
								'Page volume
								If CopyItems.Contains(ItemsToCopy.ChnlPageVol) AndAlso _
									DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.PageVol) Then
									If r1.Item("PageVol") <> ChanRec.PageVol Then
										r1.Item("PageVol") = ChanRec.PageVol
										RecsChanged = True
										VolsChanged = True
									End If
								End If
								'extension receive volume
								If Not gwOneWay AndAlso CopyItems.Contains(ItemsToCopy.ChnlExtRecVol) AndAlso _
								DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.ExtRecVol) Then
									' Extended receive volume follows the same one-way rule as
									' receive volume.
									If r1.Item("ExtRecVol") <> ChanRec.ExtRecVol Then
										r1.Item("ExtRecVol") = ChanRec.ExtRecVol
										RecsChanged = True
										VolsChanged = True
									End If
								End If
								'extension transmit volume
								If CopyItems.Contains(ItemsToCopy.ChnlExtXmtVol) AndAlso _
								  DEVINFO(DevType).HasVolume(FeatSet, FirmwareVersion, VolumeTypes.ExtXmtVol) Then
									If r1.Item("ExtXmtVol") <> ChanRec.ExtXmtVol Then
										r1.Item("ExtXmtVol") = ChanRec.ExtXmtVol
										RecsChanged = True
										VolsChanged = True
									End If
								End If
#End Region

#Region "Pre-announcement"
								' If its pre-ann copy bit is on and the source and target device types match and
								'  if the target channel is a paging channel, allow the copy
								'  CAUTION:  For iMG2, this could mean changing some of the trigger channels!
								If CopyItems.Contains(ItemsToCopy.ChnlPreAnnounce) AndAlso _
								 DEVINFO(DevType).ChannelPreAnnounce.HasFeature(FirmwareVersion) Then
									Dim SupRec As Boolean = False
									' Serial card devices accept pre-announce only on a card port
									' that has an input.
									If Not HasSerialCards Then
										SupRec = True 'non-color T-Bar accepts all pre-announcements
									ElseIf cardInfo IsNot Nothing AndAlso cardInfo.HasInput(SerialPort) Then
										SupRec = True
									End If
									If SupRec Then
										If r1.Item("PreAnnounce") <> ChanRec.PreAnnounce Then
											r1.Item("PreAnnounce") = ChanRec.PreAnnounce
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Tones"
								For count As Integer = 1 To 4
									Dim SetValue As Integer = 0
									Dim Name As String = String.Empty
									Dim copyItem As ItemsToCopy = ItemsToCopy.None
									Dim featItem As FeatureTypes = FeatureTypes.Unknown
									Select Case count
										Case 1
											Name = "RingToneVolume"
											SetValue = ChanRec.RingToneVolume
											copyItem = ItemsToCopy.VolOffset_RingTone
											featItem = FeatureTypes.NumRT_RingTones
										Case 2
											Name = "RingbackVolume"
											SetValue = ChanRec.RingbackVolume
											copyItem = ItemsToCopy.VolOffset_Ringback
											featItem = FeatureTypes.NumRT_RingbackTones
										Case 3
											Name = "PrivacyVolume"
											SetValue = ChanRec.PrivacyVolume
											copyItem = ItemsToCopy.VolOffset_Privacy
											featItem = FeatureTypes.NumRT_PrivacyTones
										Case 4
											Name = "PreAnnVolume"
											SetValue = ChanRec.PreAnnVolume
											copyItem = ItemsToCopy.VolOffset_PreAnn
											featItem = FeatureTypes.NumRT_PreAnnTones
									End Select
									If Not String.IsNullOrWhiteSpace(Name) Then
										' Tone volumes are copied only when a FeatSet is supplied.
										If FeatSet IsNot Nothing Then
											If CopyItems.Contains(copyItem) AndAlso FeatSet.Supports(featItem) Then
												' Comparison is done before clamping and again
												' after. For example, with a range of 0 to 10, a
												' source of 15 becomes 10, and if 10 is already
												' stored nothing is marked changed.
												If r1.Item(Name) <> SetValue Then
													Dim res As RangeInfo = FeatSet.GetFeatRangeInfo(featItem)
													' Without a valid range from FeatSet the tone volume
													' is not written, and AnySkipped is not set.
													If res IsNot Nothing AndAlso res.ValidRange Then
														' Keep the value within the allowed range
														If SetValue < res.MinValue Then SetValue = res.MinValue
														If SetValue > res.MaxValue Then SetValue = res.MaxValue
														If r1.Item(Name) <> SetValue Then
															r1.Item(Name) = SetValue
															RecsChanged = True
														End If
													End If
												End If
											End If
										End If
									End If
								Next
#End Region

#Region "PrivacyGroups"
								' Unlike paging, paging channels cannot be part of the same Rx group as
								' non-paging channels.
								If Not PageOnlyChan AndAlso CopyItems.Contains(ItemsToCopy.ChnlPrivacyTone) AndAlso _
								  DEVINFO(DevType).HasChannelPrivacyTone Then
									' Here we have some specific serial card handling rules for Privacy Groups.
									Dim SupRec As Boolean = False
									' Same card-port input rule as pre-announce.
									If Not HasSerialCards Then
										SupRec = True 'non-color T-Bar accepts all privacy groups
									ElseIf cardInfo IsNot Nothing AndAlso cardInfo.HasInput(SerialPort) Then
										SupRec = True
									End If
									If SupRec Then
										If r1.Item("privacytone") <> ChanRec.PrivacyTone Then
											r1.Item("privacytone") = ChanRec.PrivacyTone
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Ringback Tone"
								' Only copy Ringback Tone if supported
								If Not PageOnlyChan AndAlso CopyItems.Contains(ItemsToCopy.ChnlRingbackTone) AndAlso _
								  DEVINFO(DevType).ChannelRingbackTone.HasFeature(FirmwareVersion) Then
									If r1.Item("RingbackTone") <> ChanRec.RingbackTone Then
										r1.Item("RingbackTone") = ChanRec.RingbackTone
										RecsChanged = True
									End If
								End If
#End Region

#Region "Incomplete Destination Action"
								' Only copy IncompleteMsg (Actually work off RingbackTone) if supported
								If Not PageOnlyChan AndAlso CopyItems.Contains(ItemsToCopy.ChnlIncompleteMsg) AndAlso _
								  DEVINFO(DevType).ChannelIncompleteMsg.HasFeature(FirmwareVersion) Then
									If r1.Item("IncompleteMsg") <> ChanRec.IncompleteMsg Then
										r1.Item("IncompleteMsg") = ChanRec.IncompleteMsg
										RecsChanged = True
									End If
								End If
#End Region

#Region "RingTone Value"
								' Only copy Ring Tone if supported and not a page-only device.
								If Not PageOnlyChan AndAlso CopyItems.Contains(ItemsToCopy.ChnlRingToneValue) AndAlso _
								  DEVINFO(DevType).RingTones.HasFeature(FeatSet, FirmwareVersion) Then
									If r1.Item("RingToneValue") <> ChanRec.RingToneValue Then
										' Do not copy values not in the drop list for this device
										If FeatSet.GetFeatStringValues(FeatureTypes.GB_RingTones).Contains _
										(ChanRec.RingToneValue) Then
											r1.Item("RingToneValue") = ChanRec.RingToneValue
											RecsChanged = True
										Else
											AnySkipped = True
										End If
									End If
								End If
#End Region

#Region "DND Override"
								If CopyItems.Contains(ItemsToCopy.ChnlDNDOverride) AndAlso _
							DEVINFO(DevType).HasChannelDNDOverride Then
									If r1.Item("dndoverride") <> ChanRec.DNDOverride Then
										r1.Item("dndoverride") = ChanRec.DNDOverride
										RecsChanged = True
									End If
								End If
#End Region

#Region "Idle and Call Timeouts"
								If DEVINFO(DevType).ChannelTimers.HasFeature(FirmwareVersion) Then
									If CopyItems.Contains(ItemsToCopy.ChnlIdleTimeout) Then
										If r1.Item("IdleTimeout") <> ChanRec.IdleTimeout Then
											r1.Item("IdleTimeout") = ChanRec.IdleTimeout
											RecsChanged = True
										End If
									End If
									If CopyItems.Contains(ItemsToCopy.ChnlCallTimer) Then
										If r1.Item("CallTimer") <> ChanRec.CallTimer Then
											r1.Item("CallTimer") = ChanRec.CallTimer
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Supervised"

								If CopyItems.Contains(ItemsToCopy.ChnlSupervise) Then
									' Serial card devices need a supervised card type. Other
									' devices need the speaker supervision feature.
									Dim SupRec As Boolean = False
									If HasSerialCards Then
										If cardInfo IsNot Nothing Then
											If cardInfo.IsSupervised Then
												SupRec = True
											End If
										End If
									Else
										If DEVINFO(DevType).HasSpkrSupervision(FeatSet, FirmwareVersion) Then
											SupRec = True
										End If
									End If
									If SupRec Then
										If r1.Item("Supervised") <> ChanRec.Supervised Then
											r1.Item("Supervised") = ChanRec.Supervised
											RecsChanged = True
										End If
									End If
								End If

#End Region

#Region "Line Supervision"
								If Not HasSerialCards AndAlso DEVINFO(DevType).LineSuper_Main.HasFeature(FeatSet, FirmwareVersion) Then
									' This is read after the Supervised region, so it reflects the
									' value that may just have been copied. Line supervision
									' fields are copied only when the destination is now
									' supervised, or when the source value clears the field
									' (blank, zero, or the literal "0333" for test time).
									' Otherwise they are left unchanged and AnySkipped is not set.
									Dim chanCheck As Boolean = CBool(r1.Item("Supervised"))
									If CopyItems.Contains(ItemsToCopy.ChnlSupMsg) AndAlso (chanCheck Or _
									  String.IsNullOrWhiteSpace(ChanRec.SupLogMsg)) AndAlso _
									  StrComp(CStr(r1.Item("SupLogMsg")), ChanRec.SupLogMsg) <> 0 Then
										r1.Item("SupLogMsg") = ChanRec.SupLogMsg
										RecsChanged = True
									End If
									If CopyItems.Contains(ItemsToCopy.ChnlSupCode) AndAlso (chanCheck Or _
									  String.IsNullOrWhiteSpace(ChanRec.SupExtDialCode)) AndAlso _
									  r1.Item("SupExtDialCode") <> ChanRec.SupExtDialCode Then
										r1.Item("SupExtDialCode") = ChanRec.SupExtDialCode
										RecsChanged = True
									End If

									' Self-testing devices take SupTestTime and the rest take
									' SupRptInterval, so one call never writes both.
									If DEVINFO(DevType).LineSuper_Self.HasFeature(FeatSet, FirmwareVersion) Then
										If CopyItems.Contains(ItemsToCopy.ChnlSupTestTime) AndAlso (chanCheck Or _
										  String.IsNullOrWhiteSpace(ChanRec.SupTestTime) Or ChanRec.SupTestTime = "0333") AndAlso _
										  StrComp(CStr(r1.Item("SupTestTime")), ChanRec.SupTestTime) <> 0 Then
											r1.Item("SupTestTime") = ChanRec.SupTestTime
											RecsChanged = True
										End If
									Else
										If CopyItems.Contains(ItemsToCopy.ChnlSupInterval) AndAlso (chanCheck Or _
										  ChanRec.SupRptInterval = 0) AndAlso r1.Item("SupRptInterval") <> ChanRec.SupRptInterval Then
											r1.Item("SupRptInterval") = ChanRec.SupRptInterval
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Auto DTMF Tones Parameter"
								If CopyItems.Contains(ItemsToCopy.ChnlAutoDTMF) AndAlso _
								  DEVINFO(DevType).ChannelAutoDTMF.HasFeature(FirmwareVersion) Then
									If r1.Item("AutoDTMF") <> ChanRec.AutoDTMF Then
										Dim m As Integer
										If DEVINFO(DevType).ChannelLongDTMF.HasFeature(FirmwareVersion) Then
											m = 64
										Else
											m = 19
										End If
										' Do not copy values not allowed by the Database schema.
										If ChanRec.AutoDTMF.Length > m Then
											AnySkipped = True
										Else
											r1.Item("AutoDTMF") = ChanRec.AutoDTMF
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Auto Answer"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.ChnlAutoAnswer) AndAlso _
								  DEVINFO(DevType).ChannelAutoAnswer.HasFeature(FirmwareVersion) Then
									If r1.Item("AutoAnswer") <> ChanRec.AutoAnswer Then
										r1.Item("AutoAnswer") = ChanRec.AutoAnswer
										RecsChanged = True
									End If
								End If
#End Region

#Region "Disable Speaker"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.ChnlDisableSpeaker) AndAlso _
								  DEVINFO(DevType).ChannelDisableSpeaker.HasFeature(FirmwareVersion) Then
									If r1.Item("DisableSpeaker") <> ChanRec.DisableSpeaker Then
										r1.Item("DisableSpeaker") = ChanRec.DisableSpeaker
										RecsChanged = True
									End If
								End If
#End Region

#Region "SIP Analog Failover"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.SIPAnalogFailover) AndAlso _
								  DEVINFO(DevType).AllowSIPAnalogFailover(FeatSet, FirmwareVersion) Then
									If r1.Item("AnalogFailover") <> ChanRec.AnalogFailover Then
										r1.Item("AnalogFailover") = ChanRec.AnalogFailover
										RecsChanged = True
									End If
								End If
#End Region

#Region "DTMF Tone"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.ChnlDTMFTone) AndAlso _
									DEVINFO(DevType).ChannelDTMFTone.HasFeature(FeatSet, FirmwareVersion) Then
									If r1.Item("DTMFTone") <> ChanRec.DTMFTone Then
										r1.Item("DTMFTone") = ChanRec.DTMFTone
										RecsChanged = True
									End If
								End If
#End Region

#Region "Disable Call Queue"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.ChnlCallQueue) AndAlso _
									DEVINFO(DevType).DisableCallQueue.HasFeature(FeatSet, FirmwareVersion) Then
									If r1.Item("DisableCallQueue") <> ChanRec.DisableCallQueue Then
										r1.Item("DisableCallQueue") = ChanRec.DisableCallQueue
										RecsChanged = True
									End If
								End If
#End Region

#Region "Secondary Speaker"
								' Only copy if destination device supports it in current firmware.
								If CopyItems.Contains(ItemsToCopy.ChnlSecondSpkr) AndAlso _
									DEVINFO(DevType).SecondarySpeaker.HasFeature(FeatSet, FirmwareVersion) Then
									If r1.Item("SecondarySpeaker") <> ChanRec.SecondarySpeaker Then
										r1.Item("SecondarySpeaker") = ChanRec.SecondarySpeaker
										RecsChanged = True
									End If
								End If
#End Region

#Region "Call Status Settings"
								' Only copy if destination device supports it in current firmware
								If CopyItems.Contains(ItemsToCopy.CallStatus_EndPoint) AndAlso _
									DEVINFO(DevType).AllowCallStatusEndPoint(FeatSet, FirmwareVersion) Then
									If r1.Item("ExtStatusEnabled") <> ChanRec.ExtStatusEnabled Then
										r1.Item("ExtStatusEnabled") = ChanRec.ExtStatusEnabled
										RecsChanged = True
									End If
									If r1.Item("ExtStatusBankID") <> ChanRec.ExtStatusBankID Then
										r1.Item("ExtStatusBankID") = ChanRec.ExtStatusBankID
										RecsChanged = True
									End If
								End If
#End Region

#Region "Audio Status Settings"
								If CopyItems.Contains(ItemsToCopy.AudioStatus) AndAlso _
									DEVINFO(DevType).AudioStatus.HasFeature(FeatSet, FirmwareVersion) Then

									Dim SupRec As Boolean = True

									' An address that is not a valid IP is rejected for short-IP
									' addressing, and for host-name addressing when it is a long
									' host. A rejection skips all four audio status fields
									' together. Devices with no addressing skip this check.
									If destAddrStyle <> AddrStyles.AddrStyle_NoAddress And _
									  Not String.IsNullOrWhiteSpace(ChanRec.AudioStatusAddress) AndAlso _
									  Not IPSupport.ValidIPFormat(ChanRec.AudioStatusAddress) Then
										If destAddrStyle = AddrStyles.IPOnly Then
											SupRec = False
										ElseIf destAddrStyle = AddrStyles.ShortHost Then
											If DeviceInfo.AddrIsLongHost(ChanRec.AudioStatusAddress) Then SupRec = False
										End If
									End If

									' A rejected address leaves the audio status fields untouched
									' instead of copying the enable flag or port on their own.
									If Not SupRec Then
										AnySkipped = True
									Else
										If r1.Item("AudioStatusEnabled") <> ChanRec.AudioStatusEnabled Then
											r1.Item("AudioStatusEnabled") = ChanRec.AudioStatusEnabled
											RecsChanged = True
										End If
										If r1.Item("AudioStatusAddress") <> ChanRec.AudioStatusAddress Then
											r1.Item("AudioStatusAddress") = ChanRec.AudioStatusAddress
											RecsChanged = True
										End If
										If r1.Item("AudioStatusPort") <> ChanRec.AudioStatusPort Then
											r1.Item("AudioStatusPort") = ChanRec.AudioStatusPort
											RecsChanged = True
										End If
										If r1.Item("AudioStatusExtID") <> ChanRec.AudioStatusExtID Then
											r1.Item("AudioStatusExtID") = ChanRec.AudioStatusExtID
											RecsChanged = True
										End If
									End If
								End If
#End Region

#Region "Stealth Mode"
								' Only copy stealth mode and password if it is currently supported
								If Not PageOnlyChan AndAlso CopyItems.Contains(ItemsToCopy.StealthMode) AndAlso _
								  DEVINFO(DevType).AllowStealthMode(FeatSet, FirmwareVersion) Then
									' Only write them if either or both are different (and both are valid)
									If r1.Item("StealthEnable") <> ChanRec.StealthEnable Then
										r1.Item("StealthEnable") = ChanRec.StealthEnable
										RecsChanged = True
									End If
									' A password change is always written and always forces the
									' update through PassChanged. RecsChanged is set only when the
									' old or the new password is non-blank and not "lockdown". For
									' example, going from "" to "lockdown" writes the row but
									' leaves RecsChanged False.
									Dim DestPass As String = CStr(r1.Item("StealthPassword"))
									Dim SourcePass As String = ChanRec.StealthPassword
									If StrComp(DestPass, SourcePass) <> 0 Then
										r1.Item("StealthPassword") = SourcePass
										PassChanged = True
										If Not String.IsNullOrWhiteSpace(DestPass) AndAlso StrComp(DestPass, "lockdown") <> 0 Then
											' Tag a valid record change
											RecsChanged = True
										Else
											If Not String.IsNullOrWhiteSpace(SourcePass) AndAlso StrComp(SourcePass, "lockdown") <> 0 Then
												RecsChanged = True
											End If
										End If
									End If
								End If
#End Region

							End If

#Region "Record Update"
							' All edits to r1 are committed in one update here. A password-only
							' change (PassChanged) still commits even though RecsChanged stays
							' False.
							If RecsChanged Or PassChanged Then
								Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
									da.UpdateCommand = cb.GetUpdateCommand()
									PerformUpdate(da, tbl) ' Commit edit if change is successful.
								End Using
							End If
#End Region

						End If
					End Using
				End Using

			End If

			' Indicate success or failure
			Channels_CopySettings = success

		Catch ex As Exception
			' Any exception is logged and the method returns False. Output flags set before the
			' exception keep their values.
			Trace.WriteLine(ex.ToString)
			Channels_CopySettings = False
		End Try

	End Function

#End Region

End Class
