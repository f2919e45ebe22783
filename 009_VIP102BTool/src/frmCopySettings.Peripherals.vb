' Four private routines of the copy-settings form copy one group of settings each (video, serial,
' strobe group, Polycom) from the source device m_MacNum to a list of destination devices. All
' four follow the same path: the selected ItemsToCopy are turned into flags, the source rows are
' read once, and then each destination gets its own database transaction in which changed values
' are written, the box is flagged with Boxes_SetUpdateRequired, and the work is committed or
' rolled back. Each destination's outcome goes to UpdateItemResult, and successful keys are
' collected in SuccessItems. m_StopPressed is checked before each destination and ends the loop;
' destinations not yet reached get no result.
Imports System.Text.RegularExpressions
Imports System.Net.NetworkInformation
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipShell
Imports VoipSearch

Partial Friend Class frmCopySettings
	Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Private Methods"

	''' <summary>
	''' Copies the video settings in two parts: VideoMain fields (DVR stream and phone system) are
	''' merged into the destination's existing row, and VideoConfig rows are replaced wholesale. It
	''' returns Incomplete if any destination accepted only part of the settings, otherwise Failed
	''' if any destination failed, otherwise Success.
	''' </summary>
	Private Function CopyVideo(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		' bAnyFailed and bAnyIssues accumulate across all destinations, while bSourceFailed,
		' bItemIssues and bStopped are reset at the start of each destination and decide that
		' destination's result in the Finally block.
		Dim bAnyFailed As Boolean = False
		Dim bAnyIssues As Boolean = False
		Dim bSourceFailed As Boolean = False
		Dim bItemIssues As Boolean = False
		Dim bStopped As Boolean = False
		Dim bCleanNeeded As Boolean = False
		Dim bJustRestart As Boolean = False
		Dim bSrcVideoOk As Boolean
		Dim bCopyRow As Boolean

		Dim bConfigOnly As Boolean = False
		Dim bCopyVideoPort As Boolean = False
		Dim bCopyVideoip As Boolean = False
		Dim bCopyVideoConfig As Boolean = False

		Dim sErr As String = ""
		Dim objCleanDevice As clsCleanDevice

		Dim objSrcVideoMain As dbVideoMain = Nothing
		Dim objCopyVideoMain As dbVideoMain = Nothing

		Dim oPropsToCopy As List(Of ItemsToCopy) = Nothing

		Dim oSrcVideoConfig As List(Of dbVideoConfig) = Nothing
		Dim oCopyVideoConfig As List(Of dbVideoConfig) = Nothing

		Dim iDestType As Integer
		Dim sDestMac As String
		Dim bVideoChanged As Boolean

		Try

			SuccessItems = New List(Of String)

			' Copy Video basically involves two separate components.  The Video table which contains capture and compressor channel info,
			' as well as Video Version.  The other component is the VideoConfig table which contains non-volatile config settings for
			' capture and decoder channels.  Because of this, we try to start by pulling information from the tables we need to copy
			' if selected, but will record flags for those so we just won't try to copy them later if we fail at this point.  The
			' VideoVersion table only stores version info for the device, and the content there is only used for error checking, not
			' functionality.  So we don't need to copy that.
			oPropsToCopy = CopyItems.ToList
			' VideoDefaults sets only bConfigOnly. On its own, that option deletes the
			' destination's VideoConfig rows and adds nothing back, because the add step further
			' down requires bCopyVideoConfig.
			If oPropsToCopy.Count > 0 Then

				For Each oProp As ItemsToCopy In oPropsToCopy
					Select Case oProp

						Case ItemsToCopy.VideoPhoneSys
							bCleanNeeded = True
							bCopyVideoPort = True

						Case ItemsToCopy.VideoDVR
							bCleanNeeded = True
							bCopyVideoip = True

						Case ItemsToCopy.VideoAdvanced
							bCleanNeeded = True
							bCopyVideoConfig = True

						Case ItemsToCopy.VideoDefaults
							bCleanNeeded = True
							bConfigOnly = True

					End Select
				Next

			End If

			' Source rows are read once for all destinations. VideoMain is read only when port or
			' DVR values are wanted, and VideoConfig only when advanced settings are wanted, so
			' the unread object stays Nothing and later code must not touch it.
			If bCleanNeeded Then
				If (bCopyVideoPort Or bCopyVideoip) AndAlso Not bAnyFailed Then
					If Not dbAccess.VideoMain_GetItem(m_MacNum, objSrcVideoMain) Then bAnyFailed = True
				End If

				If bCopyVideoConfig AndAlso Not bAnyFailed Then
					If Not dbAccess.VideoConfig_GetItems(m_MacNum, oSrcVideoConfig) Then bAnyFailed = True
				End If
			End If

			' If any source read failed, every destination below is marked Failed without opening
			' a transaction.
			bSrcVideoOk = Not bAnyFailed

			' Loop through the selected destinations
			If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then

				' One clsCleanDevice instance serves every destination in the loop.
				objCleanDevice = New clsCleanDevice

				For Each oDestItem As CopyDestItem In DestItems

					Try

						sErr = ""
						bSourceFailed = False
						bVideoChanged = False
						bStopped = False
						bItemIssues = False

						' Exit For still runs the Finally block, but bStopped suppresses the
						' result for this destination. bAnyFailed makes the overall result Failed
						' unless an earlier destination was Incomplete.
						If m_StopPressed Then
							bStopped = True
							bAnyFailed = True
							Exit For
						End If

						If Not bSrcVideoOk Then
							bSourceFailed = True
						Else

							' Get the destination device information
							sDestMac = oDestItem.MacNum
							iDestType = oDestItem.DevType

							' Only start a transaction if we determined that there is anything to copy
							If bCleanNeeded Then

								' Each destination gets its own transaction, so a failure rolls
								' back only that destination's writes and earlier commits stay in
								' place.
								If Not dbAccess.Transaction_Begin(sErr) Then
									bSourceFailed = True
								Else

									' If the VideoVersion entry doesn't exist, we reject this attempt.  It should get caught and
									' corrected by the RescanFirmware method.  We're checking for the existence of its data, not for
									' the validity of its contents at this point.
									If Not bSourceFailed AndAlso String.IsNullOrWhiteSpace(dbAccess.VideoVersion_GetVersion(sDestMac)) Then
										bSourceFailed = True
									End If

									' Copy the VideoMain values that we can
									If Not bSourceFailed AndAlso (bCopyVideoPort Or bCopyVideoip) Then

										' The destination's own VideoMain row is loaded and only
										' the selected fields are overwritten, so its capture and
										' compressor values survive the copy.
										If Not dbAccess.VideoMain_GetItem(sDestMac, objCopyVideoMain) Then
											bSourceFailed = True
										Else

											' The four DVR fields are copied together whenever
											' Dvr_Matches reports a difference, even if only one
											' of them differs.
											If bCopyVideoip AndAlso Not objCopyVideoMain.Dvr_Matches(objSrcVideoMain) Then
												objCopyVideoMain.DvrStream = objSrcVideoMain.DvrStream
												objCopyVideoMain.DvrPort = objSrcVideoMain.DvrPort
												objCopyVideoMain.DvrDest = objSrcVideoMain.DvrDest
												objCopyVideoMain.DvrRtpPload = objSrcVideoMain.DvrRtpPload
												bVideoChanged = True
											End If

											' The phone system is copied only if the destination
											' accepts the value. If it does not, bItemIssues marks
											' the destination Incomplete, but the other changes
											' are still committed.
											If bCopyVideoPort AndAlso objCopyVideoMain.PhoneSystem <> objSrcVideoMain.PhoneSystem Then

												' Certain versions of the VIP-102B device do not accept certain phone system values
												If dbAccess.VideoParams_IsValid(sDestMac, DeviceEnums.VideoParamTypes.PhoneSystem, objSrcVideoMain.PhoneSystem) Then
													objCopyVideoMain.PhoneSystem = objSrcVideoMain.PhoneSystem
													bVideoChanged = True
												Else
													' The destination device does not accommdate that setting
													bItemIssues = True
												End If

											End If

											' VideoMain_AddEdit is skipped when neither field
											' group changed, which avoids a needless write and
											' restart.
											If bVideoChanged AndAlso Not dbAccess.VideoMain_AddEdit(objCopyVideoMain) Then
												bSourceFailed = True
											End If
										End If
									End If

									' Copy VideoConfig values
									If Not bSourceFailed AndAlso (bCopyVideoConfig Or bConfigOnly) Then

										' bJustRestart is cleared before VideoConfig_Delete can
										' set it. When set, it counts as a change, and it is also
										' passed on to CleanVideo below.
										bJustRestart = False
										If Not dbAccess.VideoConfig_Delete(sDestMac, bJustRestart) Then
											bSourceFailed = True
										ElseIf bJustRestart Then
											bVideoChanged = True
										End If

									End If

									' Now if there is something to add, see if we can add each row.
									If Not bSourceFailed Then
										' AndAlso keeps the Count check from running when only
										' defaults were selected, because oSrcVideoConfig is still
										' Nothing then.
										If bCopyVideoConfig AndAlso oSrcVideoConfig.Count > 0 Then

											oCopyVideoConfig = New List(Of dbVideoConfig)

											For Each oVidRow As dbVideoConfig In oSrcVideoConfig

												bCopyRow = False

												' Here we know which tables we want to support for a given device type.  We can set
												' that information for each table inside of a case statement.
												Select Case oVidRow.ParamType

													Case VideoParamTypes.SIPStream

														' These parameters can simply be copied to any device
														bCopyRow = True

													' These values depend on the destination's hardware
													' or firmware, so each one is checked against that
													' device before it is copied. For example, a
													' Resolution row the destination rejects is skipped,
													' while the other rows still go in.
													Case VideoParamTypes.Resolution, VideoParamTypes.Profile, VideoParamTypes.Level, VideoParamTypes.BitRate, VideoParamTypes.RateControl

														' We do have to check if the value is supported on the device
														If dbAccess.VideoParams_IsValid(sDestMac, oVidRow.ParamType, oVidRow.ItemValue) Then
															bCopyRow = True
														End If

												End Select

												If bCopyRow Then

													' Set the MAC address and add to the collection
													Dim oTmpTbl As dbVideoConfig = oVidRow.Clone
													oTmpTbl.MacNum = sDestMac

													oCopyVideoConfig.Add(oTmpTbl)

												Else
													' This particular setting is not supported by the destination device
													bItemIssues = True
												End If

											Next

											' If every row was rejected, nothing is added, and the
											' destination is left with no VideoConfig rows after
											' the delete above.
											If oCopyVideoConfig.Count > 0 Then

												If dbAccess.VideoConfig_Add(oCopyVideoConfig) Then
													bVideoChanged = True
												Else
													bSourceFailed = True
												End If

											End If

										End If
									End If

									' Clean the device if required
									If Not bSourceFailed Then

										' The device is cleaned only after all database writes for
										' it succeeded and only if something changed. A failed
										' clean rolls back the whole transaction.
										If bVideoChanged AndAlso Not objCleanDevice.CleanVideo(sDestMac, iDestType, True, bJustRestart) Then
											bSourceFailed = True
										End If
									End If

									' Set the UpdateRequired flag
									If Not bSourceFailed Then

										' The UpdateRequired flag is set inside the same
										' transaction, so it is committed only together with the
										' settings it describes.
										If bVideoChanged AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, sDestMac) Then
											bSourceFailed = True
										End If

									End If

									' Either commit or rollback the transaction if we did something within it.
									If bSourceFailed Then
										' On failure the rollback discards every write made for
										' this destination. A failed commit also counts as a
										' failure.
										dbAccess.Transaction_Rollback()
									ElseIf Not dbAccess.Transaction_Commit() Then
										bSourceFailed = True
									Else
										sErr = ""
									End If

								End If

							End If

						End If

					Catch ex As Exception

						' An exception at any step rolls back this destination and marks it
						' Failed; the loop then moves on to the next destination.
						bSourceFailed = True
						dbAccess.Transaction_Rollback(sErr)
						Trace.WriteLine(ex.ToString())

					Finally

						' Failure outranks item issues: a destination that both had an unsupported
						' value and then failed is reported Failed, not Incomplete.
						If Not bStopped Then
							If bSourceFailed Then
								bAnyFailed = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Failed)
							ElseIf bItemIssues Then
								bAnyIssues = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Incomplete)
							Else
								SuccessItems.Add(oDestItem.ItemKey)
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Success)
							End If
						End If
					End Try
				Next
			End If

			' Incomplete outranks Failed. For example, with one destination Failed and another
			' Incomplete, the method returns Incomplete.
			If bAnyIssues Then
				Return CopyResults.Incomplete
			ElseIf bAnyFailed Then
				Return CopyResults.Failed
			Else
				Return CopyResults.Success
			End If

		Catch ex As Exception
			' This outer handler covers errors outside the per-destination Try, such as in the
			' flag setup or the source reads, and keeps the Incomplete-first ordering.
			Trace.WriteLine(ex.ToString())
			If bAnyIssues Then
				Return CopyResults.Incomplete
			Else
				Return CopyResults.Failed
			End If
		End Try

	End Function

	''' <summary>
	''' Copies the serial port settings. Any one of the eight serial options makes the source row be
	''' read, and the choice of which fields to write is left to SerialProps_Copy, which receives
	''' the full CopyItems set.
	''' </summary>
	Private Function CopySerialProps(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		Dim bAnyFailed As Boolean = False
		Dim bSourceFailed As Boolean = False
		Dim bAnyIssues As Boolean = False
		Dim bItemIssues As Boolean = False
		Dim bStopped As Boolean = False

		Dim bSrcOk As Boolean
		Dim bNeedSrcCopy As Boolean = False
		Dim bCopyMain As Boolean = False

		Dim sErr As String = ""

		Dim sDestMac As String

		Dim objSerialProps As dbSerialProps = Nothing

		Dim oPropsToCopy As List(Of ItemsToCopy) = Nothing
		Dim bSerialChanged As Boolean
		Dim bDevRestart As Boolean

		Try

			SuccessItems = New List(Of String)

			oPropsToCopy = CopyItems.ToList

			If oPropsToCopy.Count > 0 Then

				For Each oProp As ItemsToCopy In oPropsToCopy
					Select Case oProp

						' All eight serial options map to the same two flags. Which of them were
						' actually chosen matters only inside SerialProps_Copy.
						Case ItemsToCopy.SerialConnectTimeout, ItemsToCopy.SerialTcpPorts, ItemsToCopy.SerialMaxConnect, ItemsToCopy.SerialStopBits, ItemsToCopy.SerialFlowCtrl, ItemsToCopy.SerialDataBits, ItemsToCopy.SerialBaudRate, ItemsToCopy.SerialParity
							bNeedSrcCopy = True
							bCopyMain = True

					End Select
				Next

			End If

			If bNeedSrcCopy Then
				' The source row is looked up by m_MacNum together with m_ItemNum, so the source
				' item within the device is fixed here for every destination.
				If bCopyMain AndAlso Not bAnyFailed AndAlso Not dbAccess.SerialProps_GetItem(m_MacNum, m_ItemNum, objSerialProps) Then bAnyFailed = True
			End If

			bSrcOk = Not bAnyFailed

			' Loop through the selected destinations
			If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then

				For Each oDestItem As CopyDestItem In DestItems

					Try

						sErr = ""
						bStopped = False
						bSourceFailed = False
						bDevRestart = False
						bItemIssues = False

						If m_StopPressed Then
							bStopped = True
							bAnyFailed = True

							Exit For
						End If

						' A failed source read marks every destination Failed.
						If Not bSrcOk Then
							bSourceFailed = True
						Else
							' Get the destination device information
							sDestMac = oDestItem.MacNum

							' Only start a transaction if we determined that there is anything to copy
							If bNeedSrcCopy Then

								If Not dbAccess.Transaction_Begin(sErr) Then
									bSourceFailed = True
								Else

									' Copy the sngd values
									If Not bSourceFailed Then
										If bCopyMain Then

											bSerialChanged = False
											' SerialProps_Copy reports through bSerialChanged
											' whether anything was written, and through
											' bItemIssues whether some values could not be applied
											' to this destination.
											If Not dbAccess.SerialProps_Copy(objSerialProps, oDestItem, CopyItems, bSerialChanged, bItemIssues) Then
												bSourceFailed = True
											ElseIf bSerialChanged Then
												bDevRestart = True
											End If

										End If
									End If

									' Set the UpdateRequired flag
									If Not bSourceFailed Then

										' UpdateRequired is set only when the copy changed
										' something, inside the same transaction as the copy.
										If bDevRestart AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, sDestMac) Then
											bSourceFailed = True
										End If

									End If


									' The transaction ends the same way as in the other routines:
									' roll back on any failure, or count a failed commit as a
									' failure.
									If bSourceFailed Then
										dbAccess.Transaction_Rollback()
									ElseIf Not dbAccess.Transaction_Commit() Then
										bSourceFailed = True
									Else
										sErr = ""
									End If

								End If

							End If

						End If

					Catch ex As Exception

						' An exception rolls back only this destination's transaction.
						bSourceFailed = True
						dbAccess.Transaction_Rollback(sErr)
						Trace.WriteLine(ex.ToString())

					Finally
						' Destinations with an empty ItemKey are processed but get no reported
						' result and are not added to SuccessItems.
						If (Len(oDestItem.ItemKey) > 0) And Not bStopped Then
							If bSourceFailed Then
								bAnyFailed = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Failed)
							ElseIf bItemIssues Then
								bAnyIssues = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Incomplete)
							Else
								SuccessItems.Add(oDestItem.ItemKey)
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Success)
							End If
						End If
					End Try
				Next
			End If

			' Same result ordering as the video copy: Incomplete, then Failed, then Success.
			If bAnyIssues Then
				Return CopyResults.Incomplete
			ElseIf bAnyFailed Then
				Return CopyResults.Failed
			Else
				Return CopyResults.Success
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			If bAnyIssues Then
				Return CopyResults.Incomplete
			Else
				Return CopyResults.Failed
			End If
		End Try

	End Function


	''' <summary>
	''' Copies the strobe group. When the source device has a group, destinations that cannot take
	''' part in it are skipped and reported Incomplete instead of being written.
	''' </summary>
	Private Function CopyStrobeProps(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		Dim bAnyFailed As Boolean = False
		Dim bAnyIssues As Boolean = False
		Dim bSourceFailed As Boolean = False
		Dim bItemIssues As Boolean = False
		Dim bStopped As Boolean = False
		Dim bSrcOk As Boolean
		Dim bCopyMain As Boolean = False
		Dim bStrobeDestMatch As Boolean = False
		Dim bRecordCopySuccess As Boolean

		Dim sErr As String = ""

		Dim iDestType As Integer
		Dim oDestVers As Version
		Dim sDestMac As String

		Dim objStrobeProps As dbStrobe = Nothing

		Dim oPropsToCopy As List(Of ItemsToCopy) = Nothing
		Dim bStrobeChanged As Boolean
		Dim bDevRestart As Boolean
		Dim sGroup As String = ""
		' dtGroupScopes holds scope values keyed by MAC string for the source's strobe group. It
		' stays Nothing when the source has no group.
		Dim dtGroupScopes As Dictionary(Of String, Integer) = Nothing

		Try

			SuccessItems = New List(Of String)
			oPropsToCopy = CopyItems.ToList

			If oPropsToCopy.Count > 0 Then

				For Each oProp As ItemsToCopy In oPropsToCopy
					Select Case oProp

						Case ItemsToCopy.StrobeGroup
							bCopyMain = True
							bStrobeDestMatch = True

					End Select
				Next

			End If

			If bCopyMain Then
				If bStrobeDestMatch AndAlso Not bAnyFailed Then

					If Not dbAccess.Strobe_GetItem(m_MacNum, objStrobeProps) Then
						bAnyFailed = True
					Else

						' Get the strobe group and all of its members for the source strobe.  Then we check the 
						' destinations against that information
						sGroup = objStrobeProps.StrobeGroup

						' Group scopes are looked up only for a non-blank group, so a source
						' without a group copies its blank group value without any destination
						' check.
						If Not String.IsNullOrWhiteSpace(sGroup) AndAlso Not dbAccess.Groups_GetScopeByID(sGroup, dtGroupScopes) Then
							bAnyFailed = True
						End If

					End If
				End If
			End If

			' A failure reading the strobe row or the group scopes marks every destination Failed.
			bSrcOk = Not bAnyFailed

			' Loop through the selected destinations
			If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then

				For Each oDestItem As CopyDestItem In DestItems

					Try

						sErr = ""
						bStopped = False
						bSourceFailed = False
						bDevRestart = False
						bItemIssues = False

						If m_StopPressed Then
							bStopped = True
							bAnyFailed = True

							Exit For
						End If

						If Not bSrcOk Then
							bSourceFailed = True
						Else

							' bRecordCopySuccess starts True for each destination and is cleared
							' only by the scope check below. When cleared, it skips the
							' transaction entirely.
							bRecordCopySuccess = True
							' Get the destination device information
							sDestMac = oDestItem.MacNum
							iDestType = oDestItem.DevType
							oDestVers = oDestItem.VersObj

							' First, if the destination doesn't support Groups and is not in the Strobe Group, we just ignore that destination.
							If bStrobeDestMatch AndAlso Not String.IsNullOrWhiteSpace(sGroup) AndAlso Not DEVINFO(iDestType).ScopeDefs.HasFeature(oDestVers) AndAlso Not dtGroupScopes Is Nothing Then
								If dtGroupScopes.ContainsKey(sDestMac) Then
									If dtGroupScopes(sDestMac) > 0 Then
										bRecordCopySuccess = False
										bItemIssues = True
									End If
								ElseIf dtGroupScopes.ContainsKey("00-00-00-00-00-00") AndAlso dtGroupScopes("00-00-00-00-00-00") > 0 Then
									bRecordCopySuccess = False
									bItemIssues = True
								End If
							End If


							' Only start a transaction if we determined that there is anything to copy
							If bCopyMain And bRecordCopySuccess Then

								If Not dbAccess.Transaction_Begin(sErr) Then
									bSourceFailed = True
								Else

									' Copy the strbd values
									If Not bSourceFailed Then
										If bStrobeDestMatch Then

											bStrobeChanged = False
											' The shared source object is retargeted to each
											' destination's MAC in turn before being written, so
											' after the first destination it no longer carries the
											' source MAC.
											objStrobeProps.MacNum = sDestMac
											' Strobe_SetStrobeGroupVals sets bStrobeChanged when
											' it changed the destination, and only then is the box
											' flagged for update.
											If Not dbAccess.Strobe_SetStrobeGroupVals(objStrobeProps, bStrobeChanged) Then
												bSourceFailed = True
											ElseIf bStrobeChanged Then
												bDevRestart = True
											End If

										End If
									End If

									' Set the UpdateRequired flag
									If Not bSourceFailed Then

										If bDevRestart AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, sDestMac) Then
											bSourceFailed = True
										End If
									End If


									' The commit or rollback is per destination, as in the other
									' routines.
									If bSourceFailed Then
										dbAccess.Transaction_Rollback()
									ElseIf Not dbAccess.Transaction_Commit() Then
										bSourceFailed = True
									Else
										sErr = ""
									End If

								End If

							End If

						End If

					Catch ex As Exception

						' An exception rolls back this destination and reports it Failed.
						bSourceFailed = True
						dbAccess.Transaction_Rollback(sErr)
						Trace.WriteLine(ex.ToString())

					Finally
						If Not bStopped Then
							If bSourceFailed Then
								bAnyFailed = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Failed)
							ElseIf bItemIssues Then
								bAnyIssues = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Incomplete)
							Else
								SuccessItems.Add(oDestItem.ItemKey)
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Success)
							End If
						End If
					End Try
				Next
			End If

			' Incomplete here means at least one destination was skipped by the scope check or
			' otherwise had item issues.
			If bAnyIssues Then
				Return CopyResults.Incomplete
			ElseIf bAnyFailed Then
				Return CopyResults.Failed
			Else
				Return CopyResults.Success
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			If bAnyIssues Then
				Return CopyResults.Incomplete
			Else
				Return CopyResults.Failed
			End If
		End Try

	End Function

	''' <summary>
	''' Copies Polycom multicast address and port and group memberships. Unlike the other routines,
	''' it never reports Incomplete: each destination is either Failed or Success.
	''' </summary>
	Private Function CopyPolycom(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults

		Dim bAnyFailed As Boolean = False
		Dim bSourceFailed As Boolean = False
		Dim bAnyIssues As Boolean = False
		Dim bStopped As Boolean = False
		Dim bPolyChanged As Boolean = False
		Dim bDevCondToggle As Boolean = False
		Dim bSrcOk As Boolean

		Dim bNeedSrcCopy As Boolean = False
		Dim bCopyMain As Boolean = False
		Dim bCopyGroupMembers As Boolean = False

		Dim sErr As String = ""

		Dim sDestMac As String

		Dim objSrcPolycom As dbPolycom = Nothing
		' MACs whose address and port were already committed during this run are recorded here, so
		' a MAC listed more than once gets that write only once.
		Dim oPolycomMacsCopied As HashSet(Of String)

		Dim oSrcGroupProps As Dictionary(Of String, dbGroup) = Nothing
		Dim oSrcGroupMembers As Dictionary(Of String, dbGroupMember) = Nothing
		Dim oGroupCache As Dictionary(Of String, Dictionary(Of String, dbGroup)) = Nothing

		Dim oDevRestart As Boolean

		Dim oPropsToCopy As List(Of ItemsToCopy) = Nothing

		Try

			SuccessItems = New List(Of String)

			oPropsToCopy = CopyItems.ToList

			If oPropsToCopy.Count > 0 Then

				For Each oProp As ItemsToCopy In oPropsToCopy

					Select Case oProp

						Case ItemsToCopy.PolycomAddrPort
							bNeedSrcCopy = True
							bCopyMain = True

						Case ItemsToCopy.PolycomGroups
							bNeedSrcCopy = True
							bCopyGroupMembers = True

					End Select
				Next

			End If

			If bNeedSrcCopy Then

				If bCopyMain AndAlso Not bAnyFailed AndAlso Not dbAccess.Polycom_GetItem(m_MacNum, objSrcPolycom) Then
					bAnyFailed = True
				End If

				' Group properties, members and the group cache are gathered once for the source
				' and reused by PerformGroupMemCopy for every destination.
				If bCopyGroupMembers AndAlso Not bAnyFailed AndAlso Not GetGroupMemberInfo(m_MacNum, oSrcGroupProps, oSrcGroupMembers, oGroupCache) Then
					bAnyFailed = True
				End If

			End If

			bSrcOk = Not bAnyFailed

			' Loop through the selected destinations
			If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then

				oPolycomMacsCopied = New HashSet(Of String)

				For Each oDestItem As CopyDestItem In DestItems

					Try

						sErr = ""
						bPolyChanged = False
						bStopped = False
						bSourceFailed = False
						oDevRestart = False
						' bAnyIssues is cleared per destination and handed to PerformGroupMemCopy.
						' When it is True afterwards, it is treated as a membership change that
						' needs a restart, not as a partial copy.
						bAnyIssues = False

						If m_StopPressed Then
							bStopped = True
							bAnyFailed = True

							Exit For
						End If

						If Not bSrcOk Then
							bSourceFailed = True
						Else

							' Get the destination device information
							sDestMac = oDestItem.MacNum

							If bNeedSrcCopy Then

								If Not dbAccess.Transaction_Begin(sErr) Then
									bSourceFailed = True
								Else

									If Not bSourceFailed Then
										If bCopyMain AndAlso Not oPolycomMacsCopied.Contains(sDestMac) Then
											bPolyChanged = False
											' Only the source's PolyMCast and PolyPort values are
											' written. bPolyChanged reports whether the
											' destination actually differed.
											If Not dbAccess.Polycom_SetAddrPort(sDestMac, objSrcPolycom.PolyMCast, objSrcPolycom.PolyPort, bPolyChanged) Then
												bSourceFailed = True
											ElseIf bPolyChanged Then
												oDevRestart = True
											End If
										End If
									End If

									If Not bSourceFailed Then

										If bCopyGroupMembers Then
											If Not PerformGroupMemCopy(m_MacNum, m_ItemNum, oDestItem, True, oSrcGroupProps, oSrcGroupMembers, oGroupCache, bAnyIssues) Then
												bSourceFailed = True
											ElseIf bAnyIssues Then
												oDevRestart = True
												' The device-condition update for GroupMemList runs
												' only until a transaction containing a membership
												' change has committed. bDevCondToggle is set only
												' after a commit, so if a transaction rolls back,
												' the next destination that changes membership calls
												' it again.
												If Not bDevCondToggle AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.GroupMemList) Then
													bSourceFailed = True
												End If
											End If
										End If

									End If

									' Set the UpdateRequired flag
									If Not bSourceFailed Then

										' UpdateRequired is set for this destination when either
										' the address/port or the group membership changed.
										If oDevRestart AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, sDestMac) Then
											bSourceFailed = True
										End If

									End If


									If bSourceFailed Then
										dbAccess.Transaction_Rollback()
									ElseIf Not dbAccess.Transaction_Commit() Then
										bSourceFailed = True
									Else
										sErr = ""
										' These records are made only after a successful commit,
										' so a rolled-back destination neither blocks a retry of
										' the same MAC nor counts as having done the condition
										' update.
										If bAnyIssues Then bDevCondToggle = True

										If bCopyMain AndAlso Not oPolycomMacsCopied.Contains(sDestMac) Then
											oPolycomMacsCopied.Add(sDestMac)
										End If
									End If
								End If

							End If

						End If

					Catch ex As Exception

						' An exception rolls back this destination's transaction and reports it
						' Failed.
						bSourceFailed = True
						dbAccess.Transaction_Rollback(sErr)
						Trace.WriteLine(ex.ToString())

					Finally
						' With no Incomplete branch, every destination that did not fail is
						' reported Success and added to SuccessItems.
						If Not bStopped Then
							If bSourceFailed Then
								bAnyFailed = True
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Failed)
							Else
								SuccessItems.Add(oDestItem.ItemKey)
								UpdateItemResult(oDestItem.ItemKey, CopyResults.Success)
							End If
						End If
					End Try
				Next
			End If

			' Only Failed or Success can be returned, because bAnyIssues here tracks membership
			' changes rather than partial copies.
			If bAnyFailed Then
				Return CopyResults.Failed
			Else
				Return CopyResults.Success
			End If

		Catch ex As Exception
			' Errors outside the per-destination loop always yield Failed.
			Trace.WriteLine(ex.ToString())
			Return CopyResults.Failed
		End Try

	End Function

#End Region


End Class
