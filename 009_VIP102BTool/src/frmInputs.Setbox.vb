' Configures the inputs form for the chosen card, input type and function: it fills combo boxes,
' shows or hides panels, and stacks the visible controls from top to bottom. SetupForActiveCard
' sets the number of talkback tabs and picks which tab to select. On the way it updates
' m_SuperStyle and m_InputConfig, which SetupForFunction and SetupForInputType read later.
' SetupForInputType chooses between the 848, standard and not-configured panels and rebuilds the
' function list. SetupForFunction then shows and positions only the controls that the selected
' function allows. The 848 list fillers each fill their combo only while it is empty, so repeated
' calls leave existing entries and selections alone.
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Imports VoipSearch
Imports VoipShell

Imports VIP102BTool.modVIPTool

Partial Friend Class frmInputs
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Works out how many talkback tabs the selected card needs and which tab to select. It returns
	''' False when SetNumTabs fails, or when the stored input channel can't be read or its config
	''' isn't in the combo. Even then it still tries to select a tab. Exceptions are traced and also
	''' give False.
	''' </summary>
	Private Function SetupForActiveCard() As Boolean
		Dim NewState As Boolean = False
		' Set when the initial port chose the tab, so the last-used port below does not override
		' it.
		Dim ChannelIndex As Boolean = False
		Dim SelectIndex As Integer = Nothing
		Dim NumTalk As Integer = Nothing

		Dim BoxCardItem As VCSDevice.CardItem = Nothing
		Dim InChanItem As dbInputChannel = Nothing

		Try
			NewState = True
			SelectIndex = 0
			ChannelIndex = False

			' First time: There were only serial cards with Expanded Talkback
			If (m_HasSerialCards) Then
				m_SuperSettings = False
				m_SuperStyle = SuperviseStyles.None
			End If

			If (cboCardNum.SelectedIndex < 0) Then
				' Not set up yet, get setups for No cards, so we can safely disable controls
				If (Not (SetNumTabs(0))) Then
					NewState = False
				End If
			Else
				' Get the card setups
				Dim SelectItem As clsItemForList = CType(cboCardNum.SelectedItem, clsItemForList)
				Dim CardNum As Integer = SelectItem.ItemVal
				' The tab count starts from the list item's tag. It is replaced by a serial card's
				' NumTalkback or by the config logic below. With no card item and a style that is
				' neither SingleConfig nor MultiConfig, the tag value stays.
				NumTalk = CType(SelectItem.ItemTag, Integer)

				' A non-Nothing card item is handled as a serial card.
				BoxCardItem = GetCardItem(CardNum)
				If (BoxCardItem IsNot Nothing) Then
					' Serial Card
					NumTalk = BoxCardItem.NumTalkback
					If (BoxCardItem.IsSupervised) Then
						' Card is Supervised
						m_SuperStyle = SuperviseStyles.Local
					End If
				Else
					'	N/A if no serial card
					If (m_CountdownItem IsNot Nothing And DeviceInfo.InputChannelAllowsCountdown(CardNum)) Then
						If (m_CountdownIndex < 0) Then
							m_CountdownIndex = cboInputConfig.Items.Add(m_CountdownItem)
						End If
					Else
						If (m_CountdownIndex >= 0) Then
							cboInputConfig.Items.RemoveAt(m_CountdownIndex)
							m_CountdownIndex = -1
						End If
					End If

					' Under SingleConfig the selected config's tag gives the tab count. For
					' example, a tag of 4 gives four tabs. A missing selection, or m_InputConfig
					' of 255, forces a single tab.
					If (m_ConfigStyle = InputConfigStyles.SingleConfig) Then
						If (cboInputConfig.SelectedItem Is Nothing Or m_InputConfig = 255) Then
							NumTalk = 1
						Else
							NumTalk = CType(CType(cboInputConfig.SelectedItem, clsItemForList).ItemTag, Integer)
						End If
					ElseIf (m_ConfigStyle = InputConfigStyles.MultiConfig) Then
						' Under MultiConfig the config is read from this box's stored record for
						' the card, and the combo is matched to it. If the read or the match
						' fails, m_InputConfig becomes 255, the first combo entry is selected, and
						' the 255 check below drops NumTalk to 1.
						If (dbAccess.InputChannels_GetItem(InChanItem, m_MacNum, CardNum) = False) Then
							NewState = False
							m_InputConfig = 255
						Else
							m_InputConfig = InChanItem.InputConfig
							If (SelectComboByValue(cboInputConfig, m_InputConfig) = False) Then
								NewState = False
								m_InputConfig = 255
							End If
						End If

						If (m_InputConfig = 255) Then
							If (cboInputConfig.Items.Count > 0) Then
								cboInputConfig.SelectedIndex = 0
							End If
						End If

						If (cboInputConfig.SelectedItem Is Nothing Or m_InputConfig = 255) Then
							NumTalk = 1
						Else
							NumTalk = CType(CType(cboInputConfig.SelectedItem, clsItemForList).ItemTag, Integer)
						End If
					End If
				End If

				' The tab is chosen in this order: the initial port for the initial card, used
				' only with serial cards or MultiConfig; then the last port used on the same box
				' and card; otherwise tab 0. Each candidate must lie in 0 to TabCount-1. For
				' example, with TabCount 2 and m_LastPortNum 3 the last port is ignored and tab 0
				' stays.
				If (SetNumTabs(NumTalk) = False) Then
					NewState = False
				Else
					If (TabControl1.TabCount > 0) Then
						If (m_HasSerialCards Or m_ConfigStyle = InputConfigStyles.MultiConfig) Then
							If (m_InitCardNum <> -1 And CardNum = m_InitCardNum) Then
								If (m_InitPortNum >= 0 And m_InitPortNum < TabControl1.TabCount) Then
									SelectIndex = m_InitPortNum
									ChannelIndex = True
								End If
							End If
						End If

						If (ChannelIndex = False) Then
							If (m_MacNum = m_LastMacNum And CardNum = m_LastCardNum) Then
								If (m_LastPortNum >= 0 And m_LastPortNum < TabControl1.TabCount) Then
									SelectIndex = m_LastPortNum
								End If
							End If
						End If
					End If
				End If
			End If

			' This guard also covers the no-card path, where SelectIndex is 0 and the tab count
			' may be zero.
			If (TabControl1.TabCount > 0) Then
				If (SelectIndex >= 0 And SelectIndex < TabControl1.TabCount) Then
					TabControl1.SelectedIndex = SelectIndex
				End If
			End If

			Return NewState
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' In standard (non-848) mode, decides which controls the selected function needs, sets their
	''' visibility, and restacks the visible ones downward from below cboFunction. In 848 mode only
	''' the channel-button position and the channel width are set. Errors are traced and return
	''' False.
	''' </summary>
	Private Function SetupForFunction() As Boolean
		Dim NewState As Boolean = Nothing
		Dim ShowChannel As Boolean = Nothing

		Try
			NewState = True

			If (Not (m_Use848Values)) Then
				Dim FunctionIndex As Integer
				Dim ShowActivateOn As Boolean = Nothing
				Dim ShowExtendedSuper As Boolean = Nothing
				Dim ShowSupervise As Boolean = Nothing
				Dim ShowSendAuto As Boolean = Nothing
				Dim ShowSIPAuto As Boolean = Nothing
				Dim ShowSIPFwdRequest As Boolean = Nothing
				Dim ShowAccessLevel As Boolean = Nothing
				Dim ShowGroupSelect As Boolean = Nothing
				Dim ShowStrobePanel As Boolean = Nothing
				Dim ShowStrobe As Boolean = Nothing
				Dim ShowValidityDelay As Boolean = Nothing
				Dim ShowDND As Boolean = Nothing
				Dim ShowSiteManager As Boolean = Nothing
				Dim ShowMisc As Boolean = Nothing
				Dim MiscCheckBox As Boolean = Nothing
				Dim MiscStrobe As Boolean = Nothing
				Dim LocalTop As Integer = Nothing
				Dim ShowItemBox As Boolean
				Dim ShowIt As Boolean
				Dim actualControl As Control = Nothing
				Dim actualLabel As Control
				' The spacing is scaled to the current display. MISC_BORDER moves each label
				' slightly below its control's top so the text lines up with it.
				Dim CtrlSpace As Integer = m_Scaler.ScaleHeightByCurrent(CONTROL_SPACE)
				Dim MISC_BORDER As Integer = m_Scaler.ScaleHeightByCurrent(2)

				FunctionIndex = GetSelectedFunction()

				ShowActivateOn = False
				ShowChannel = False
				ShowExtendedSuper = False
				ShowSendAuto = False
				ShowSIPAuto = False
				ShowSIPFwdRequest = False
				ShowAccessLevel = False
				ShowSupervise = False
				ShowGroupSelect = False
				ShowStrobePanel = False
				MiscStrobe = False
				ShowStrobe = False
				MiscCheckBox = False
				ShowValidityDelay = False
				ShowMisc = False
				ShowDND = False
				ShowSiteManager = False

				' Only these functions open a dedicated panel. SynAppsControl and CallAnswer, like
				' unlisted functions, add no panel here.
				Select Case FunctionIndex
					Case (CInt(InputFuncsStnd.ExtSupervision))
						ShowExtendedSuper = True

					Case (CInt(InputFuncsStnd.GroupSelect))
						ShowGroupSelect = True

					Case (CInt(InputFuncsStnd.DoNotDisturb))
						ShowDND = True

					Case (CInt(InputFuncsStnd.SiteManager))
						ShowSiteManager = True

					Case (CInt(InputFuncsStnd.StrobeTimer))
						ShowStrobe = True

					Case (CInt(InputFuncsStnd.SynAppsControl))
					Case (CInt(InputFuncsStnd.CallAnswer))
				End Select

				' The channel picker appears only when there is more than one channel, the channel
				' isn't taken from the base (MultiConfig), and the function allows a channel.
				If (cboChannel.Items.Count > 1 AndAlso UseChannelFromBase(m_ConfigStyle) = False AndAlso DeviceInfo.InputFuncAllowsChannel(FunctionIndex) = True) Then
					ShowChannel = True
				End If
				ShowActivateOn = DeviceInfo.InputFuncAllowsActivateOn(FunctionIndex)
				ShowSendAuto = DeviceInfo.InputFuncAllowsAutoDest(m_ConfigStyle, FunctionIndex)
				ShowAccessLevel = DeviceInfo.InputFuncAllowsAccessLevel(m_HasSerialCards, FunctionIndex)
				MiscStrobe = DeviceInfo.InputFuncAllowsStrobeGroup(FunctionIndex)
				' The supervise checkbox can appear only after SetupForActiveCard set the style to
				' Local.
				If (m_SuperStyle = SuperviseStyles.Local) Then
					ShowSupervise = DeviceInfo.InputFuncAllowsSupervise(FunctionIndex)
				End If

				' The SIP auto-destination fields only ever appear together with the normal
				' auto-destination fields.
				If (ShowSendAuto And m_HasSIPSettings) Then
					ShowSIPAuto = True
				End If

				If (AllowSIPFwdRequest(FunctionIndex)) Then
					ShowSIPFwdRequest = True
				End If

				MiscCheckBox = AllowIgnoreBoot(FunctionIndex)

				If (AllowValidityDelayStnd(FunctionIndex)) Then
					ShowValidityDelay = True
				End If

				' The strobe panel holds both the strobe group and the strobe duration items. The
				' misc panel holds the supervise, ignore-boot and validity-delay items, so each
				' panel shows if any of its items do.
				ShowStrobePanel = MiscStrobe Or ShowStrobe
				ShowMisc = ShowSupervise Or MiscCheckBox Or ShowValidityDelay

				' Setup the Normal Controls
				lblChannel.Visible = ShowChannel
				cboChannel.Visible = ShowChannel
				' The default-channel button is shown only with serial cards.
				cmdDefaultChannel.Visible = ShowChannel And m_HasSerialCards

				lblType.Visible = ShowActivateOn
				cboType.Visible = ShowActivateOn

				SetAutoDestVisibility(ShowSendAuto)
				SetSecAutoDestVisibility(ShowSendAuto)

				lblSIPAuto.Visible = ShowSIPAuto
				txtSIPAuto.Visible = ShowSIPAuto
				lblSIPSec.Visible = ShowSIPAuto
				txtSIPSec.Visible = ShowSIPAuto

				lblSIPFwdRequest.Visible = ShowSIPFwdRequest
				txtSIPFwdRequest.Visible = ShowSIPFwdRequest

				lblAccessLevel.Visible = ShowAccessLevel
				cboAccessLevel.Visible = ShowAccessLevel
				lblAccessNight.Visible = ShowAccessLevel
				cboAccessNight.Visible = ShowAccessLevel

				PanelMisc.Visible = ShowMisc
				chkSuperInputLocal.Visible = ShowSupervise
				chkIgnoreBoot.Visible = MiscCheckBox
				chkValidityDelayStnd.Visible = ShowValidityDelay
				dpValidityDelayStnd.Visible = ShowValidityDelay

				PanelStrobe.Visible = ShowStrobePanel
				lblStrobeGroup.Visible = MiscStrobe
				cboStrobeGroup.Visible = MiscStrobe
				lblStrobeDuration.Visible = ShowStrobe
				dpStrobeDuration.Visible = ShowStrobe
				chkAllowCancel.Visible = ShowStrobe

				PanelDND.Visible = ShowDND

				PanelExtSuper.Visible = ShowExtendedSuper

				PanelSiteManager.Visible = ShowSiteManager

				PanelGroupSelect.Visible = ShowGroupSelect

				' LocalTop is the running vertical position, and each visible item moves it down.
				LocalTop = cboFunction.Top + cboFunction.Height + CtrlSpace

				' Each pass places one item, and the case number sets its order from top to
				' bottom, one pass for each of the 14 items.
				For PassNum As Integer = 1 To 14

					' These are cleared each pass so a control from the previous pass isn't placed
					' again.
					ShowItemBox = False
					ShowIt = False
					actualControl = Nothing
					actualLabel = Nothing

					Select Case PassNum
						Case 1
							ShowIt = ShowChannel
							actualControl = cboChannel
							actualLabel = lblChannel
						Case 2
							ShowIt = ShowActivateOn
							actualControl = cboType
							actualLabel = lblType
						Case 3
							ShowIt = ShowSendAuto
							' When a lookup is available, the combo is positioned; otherwise the
							' text box is. The other control is not moved.
							actualControl = CType(IIf(Not (m_HasAutoDestLookup), txtValAuto, cboValAuto), System.Windows.Forms.Control)
							actualLabel = lblValAuto
						Case 4
							ShowIt = ShowSendAuto
							actualControl = CType(IIf(Not (m_HasAutoDestLookup), txtValSec, cboValSec), System.Windows.Forms.Control)
							actualLabel = lblValSec
						Case 5
							ShowIt = ShowSIPAuto
							actualControl = txtSIPAuto
							actualLabel = lblSIPAuto
						Case 6
							ShowIt = ShowSIPAuto
							actualControl = txtSIPSec
							actualLabel = lblSIPSec
						Case 7
							ShowIt = ShowSIPFwdRequest
							actualControl = txtSIPFwdRequest
							actualLabel = lblSIPFwdRequest
						Case 8
							ShowIt = ShowAccessLevel
							actualControl = cboAccessLevel
							actualLabel = lblAccessLevel
							' ShowItemBox puts the night access-level pair on the same row as the
							' access level instead of giving it a row of its own.
							ShowItemBox = True
						Case 9
							ShowIt = ShowExtendedSuper
							actualControl = PanelExtSuper
							actualLabel = Nothing
						Case 10
							ShowIt = ShowStrobePanel
							actualControl = PanelStrobe
							actualLabel = Nothing
						Case 11
							ShowIt = ShowDND
							actualControl = PanelDND
							actualLabel = Nothing
						Case 12
							ShowIt = ShowSiteManager
							actualControl = PanelSiteManager
							actualLabel = Nothing
						Case 13
							ShowIt = ShowMisc
							actualControl = PanelMisc
							actualLabel = Nothing
						Case 14 ' Group Select
							ShowIt = ShowGroupSelect
							actualControl = PanelGroupSelect
							actualLabel = Nothing

							' Group select comes last and stretches to fill what is left of
							' PanelStandard. For example, a height of 400 with LocalTop at 100
							' gives a 300-high panel. The list leaves room for the clear button
							' and three spacings, and the button sits below the list. This sizing
							' runs even when the panel is hidden.
							PanelGroupSelect.Height = (PanelStandard.Height - LocalTop)
							lvGroups.Height = (PanelGroupSelect.Height - cmdClearGroups.Height) - (3 * CtrlSpace)
							cmdClearGroups.Top = lvGroups.Top + lvGroups.Height + CtrlSpace
						Case Else
							ShowIt = False
							actualControl = Nothing
							actualLabel = Nothing
					End Select

					' Hidden items don't move LocalTop, so visible items close up. For example,
					' with cboFunction at Top 10, Height 21 and CtrlSpace 6, the channel combo
					' goes to 37. If it is 21 high, the next visible item goes to 64.
					If (actualControl IsNot Nothing) Then
						If (ShowIt) Then
							actualControl.Top = LocalTop
							If (actualLabel IsNot Nothing) Then
								actualLabel.Top = LocalTop + MISC_BORDER
							End If

							LocalTop += actualControl.Height + CtrlSpace

							If (ShowItemBox) Then
								lblAccessNight.Top = actualLabel.Top
								cboAccessNight.Top = actualControl.Top
							End If
						End If
					End If
				Next
			End If

			' This runs in both modes and keeps the default-channel button one pixel above the
			' channel combo.
			cmdDefaultChannel.Top = cboChannel.Top - 1

			' Expanded Talk audio defined by which serial card is selected
			If (ShowChannel And m_HasSerialCards) Then
				cboChannel.Width = m_ShortCtrlWidth
			Else
				cboChannel.Width = m_NormCtrlWidth
			End If

			Return NewState
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Derives m_InputType from the device type, config style, config and input number. It then
	''' picks the visible panel, sets which copy buttons are enabled, and in standard mode rebuilds
	''' the function list. It returns False only on an exception.
	''' </summary>
	Private Function SetupForInputType() As Boolean
		Try
			m_InputType = CInt(DeviceInfo.GetInputType(CType(m_DevType, DeviceTypes), m_ConfigStyle, CType(m_InputConfig, InputConfigs), m_InputNum))

			If (m_Use848Values) Then
				Panel848.Visible = True
				PanelStandard.Visible = False
				PanelUnknown.Visible = False

				cmdCopy.Enabled = False
				cmdCopyConfig.Enabled = False
				chkSuperInputBase.Enabled = False
			Else
				Panel848.Visible = False
				'	Show Not yet configured and allow to create
				If (StyleUsesConfig(m_ConfigStyle) And m_InputType = 0) Then
					PanelStandard.Visible = False
					PanelUnknown.Visible = True

					cmdCopy.Enabled = False
					chkSuperInputBase.Enabled = False

					cmdCopyConfig.Enabled = (m_InputConfig <> 254)
				Else
					PanelStandard.Visible = True
					PanelUnknown.Visible = False

					chkSuperInputBase.Enabled = True

					If (StyleUsesConfig(m_ConfigStyle)) Then
						' Under a config style, copy is allowed only for input types 1 and 2.
						' Otherwise copy config is off, and copy is allowed only when there are no
						' serial cards.
						cmdCopy.Enabled = (m_InputType = 1 Or m_InputType = 2)
						cmdCopyConfig.Enabled = (m_InputConfig <> 254)
					Else
						cmdCopyConfig.Enabled = False
						If (m_HasSerialCards) Then
							cmdCopy.Enabled = False
						Else
							cmdCopy.Enabled = True
						End If
					End If

					' The function list is rebuilt from scratch. A function is kept only if it has
					' a non-empty description. Push-to-page and group select also need the device
					' version to have that feature, and SynApps control needs SynApps enabled for
					' this box.
					cboFunction.Items.Clear()

					Dim AllowDevice As Boolean = Nothing
					Dim Desc As String
					Dim ItemVal As Integer

					Dim FunctionList As List(Of Integer) = DeviceInfo.GetStndInputFunctions(CType(m_DevType, DeviceTypes), CType(m_InputType, DeviceEnums.InputTypes), m_FeatSet)
					' When the list is Nothing or empty, cboFunction is left empty.
					If (FunctionList IsNot Nothing) Then
						If (FunctionList.Count > 0) Then
							For Each ItemVal In FunctionList
								AllowDevice = True

								Desc = ""
								If (AllowDevice) Then
									Desc = DeviceInfo.GetInputFunctionDesc(0, ItemVal)
									If (Len(Desc) = 0) Then
										AllowDevice = False
									End If
								End If

								If (AllowDevice) Then
									Select Case ItemVal
										Case (CInt(InputFuncsStnd.PushToPage))
											If (Not (DEVINFO(m_DevType).InputPushToPage.HasFeature(m_VersObj))) Then
												AllowDevice = False
											End If
										Case (CInt(InputFuncsStnd.GroupSelect))
											If (Not (DEVINFO(m_DevType).InputGroupSelect.HasFeature(m_VersObj))) Then
												AllowDevice = False
											End If
										Case (CInt(InputFuncsStnd.SynAppsControl))
											If (Not (dbAccess.SynAppsMain_IsEnabled(m_MacNum))) Then
												AllowDevice = False
											End If
									End Select
								End If
								If (AllowDevice) Then
									cboFunction.Items.Add(New clsItemForList(ItemVal, Desc))
								End If
							Next
						End If
					End If
				End If
			End If

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' Fills the group list view and the strobe group combo from the same groups for this box. The
	''' combo always gets a blank first entry, selected, even when it returns False because m_MacNum
	''' is blank or the query fails. The Finally block always ends both updates.
	''' </summary>
	Private Function SetupGroupsList() As Boolean
		Dim GroupList As List(Of dbGroup) = Nothing

		Try
			Dim NewState As Boolean = True

			lvGroups.BeginUpdate()

			' With sorting off, the items keep the order the query returned.
			lvGroups.Sorting = SortOrder.None
			lvGroups.ListViewItemSorter = Nothing
			lvGroups.Items.Clear()
			lvGroups.MultiSelect = False

			cboStrobeGroup.BeginUpdate()

			cboStrobeGroup.Items.Clear()
			cboStrobeGroup.Items.Add(New clsItemForStrList("", ""))
			cboStrobeGroup.SelectedIndex = 0

			Dim GroupKey As String
			Dim GroupItem As dbGroup
			Dim GroupName As String
			Dim ViewItem As ListViewItem

			If String.IsNullOrWhiteSpace(m_MacNum) Then
				NewState = False
			Else
				If Not (dbAccess.Groups_GetByBox(m_MacNum, GroupList)) Then
					NewState = False
				Else
					If GroupList.Count > 0 Then
						For Each GroupItem In GroupList
							' And binds tighter than Or here. With a scope every group is listed;
							' without one, only groups whose ScopeID is 0.
							If m_HasScope Or Not (m_HasScope) And GroupItem.ScopeID = 0 Then
								GroupName = GroupItem.ToString()

								cboStrobeGroup.Items.Add(New clsItemForStrList(GroupItem.GroupID, GroupName))

								' The item's Name holds the GroupID, so items can be found by key
								' rather than by the shown name.
								GroupKey = GroupItem.GroupID
								ViewItem = New ListViewItem(GroupName)
								ViewItem.Name = GroupKey
								ViewItem.Checked = False

								lvGroups.Items.Add(ViewItem)
							End If
						Next
					End If
				End If
			End If

			Return NewState
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			cboStrobeGroup.EndUpdate()
			lvGroups.EndUpdate()
		End Try

	End Function

	''' <summary>
	''' Fills the resend interval list only in 848 mode and only while it is empty. Each index
	''' equals its seconds: 0 means no resends and 120 means 120 seconds. It returns True when
	''' nothing is done.
	''' </summary>
	Private Function SetupResendInterval() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (cboResendInterval.Items.Count = 0) Then
				Try
					Dim Index As Integer

					cboResendInterval.BeginUpdate()

					cboResendInterval.Items.Clear()
					cboResendInterval.Items.Add("0 - No Resends")
					For Index = 1 To 120
						cboResendInterval.Items.Add(CStr(Index) & " seconds")
					Next

					cboResendInterval.SelectedIndex = 0

				Catch ex As Exception
					NewState = False
					Trace.WriteLine(ex.ToString)
				Finally
					cboResendInterval.EndUpdate()
				End Try
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' Always rebuilds the send states, each stored with a string code. With extended 848 values
	''' the two momentary states come before Disabled, so Disabled is at index 4 rather than 2.
	''' </summary>
	Private Function SetupSendStateList() As Boolean
		Try
			cboSendState.Items.Clear()

			cboSendState.BeginUpdate()

			cboSendState.Items.Add(New clsItemForStrList("OPEN", "Open"))
			cboSendState.Items.Add(New clsItemForStrList("CLOSED", "Closed"))
			If (m_Ext848Values) Then
				cboSendState.Items.Add(New clsItemForStrList("MOMOPEN", "Toggle Momentary Open"))
				cboSendState.Items.Add(New clsItemForStrList("MOMCLOSED", "Toggle Momentary Closed"))
			End If
			cboSendState.Items.Add(New clsItemForStrList("DISABLED", "Disabled"))
			cboSendState.SelectedIndex = 0

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			cboSendState.EndUpdate()
		End Try

	End Function

	''' <summary>
	''' Fills the base active-time list once, in 848 mode with VPH. The index equals the seconds
	''' from 0 to 99, and 0 means indefinite.
	''' </summary>
	Private Function SetupBaseActiveTime() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (m_HasVPH) Then
				If (cboBaseActiveTime.Items.Count = 0) Then
					Try
						Dim NewValue As String
						Dim Index As Integer

						cboBaseActiveTime.BeginUpdate()

						cboBaseActiveTime.Items.Clear()
						cboBaseActiveTime.Items.Add("0 - Indefinite")
						For Index = 1 To 99
							NewValue = String.Format("{0} seconds", Index)
							cboBaseActiveTime.Items.Add(NewValue)
						Next

						cboBaseActiveTime.SelectedIndex = 0

					Catch ex As Exception
						NewState = False
						Trace.WriteLine(ex.ToString)
					Finally
						cboBaseActiveTime.EndUpdate()
					End Try
				End If
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' Same 0 to 99 second list as the base active time, but gated on SIP active-time support
	''' instead of VPH.
	''' </summary>
	Private Function SetupSIPActiveTime() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (m_HasSIPActiveTime) Then
				If (cboSIPActiveTime.Items.Count = 0) Then
					Try
						Dim NewValue As String
						Dim Index As Integer

						cboSIPActiveTime.BeginUpdate()

						cboSIPActiveTime.Items.Clear()
						cboSIPActiveTime.Items.Add("0 - Indefinite")
						For Index = 1 To 99
							NewValue = String.Format("{0} seconds", Index)
							cboSIPActiveTime.Items.Add(NewValue)
						Next

						cboSIPActiveTime.SelectedIndex = 0

					Catch ex As Exception
						NewState = False
						Trace.WriteLine(ex.ToString)
					Finally
						cboSIPActiveTime.EndUpdate()
					End Try
				End If
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' Same gating and 0 to 99 second list as the base active time, for the VPH active time.
	''' </summary>
	Private Function SetupVPHActiveTime() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (m_HasVPH) Then
				If (cboVPHActiveTime.Items.Count = 0) Then
					Try
						Dim NewValue As String
						Dim Index As Integer

						cboVPHActiveTime.BeginUpdate()

						cboVPHActiveTime.Items.Clear()
						cboVPHActiveTime.Items.Add("0 - Indefinite")
						For Index = 1 To 99
							NewValue = String.Format("{0} seconds", Index)
							cboVPHActiveTime.Items.Add(NewValue)
						Next

						cboVPHActiveTime.SelectedIndex = 0

					Catch ex As Exception
						NewState = False
						Trace.WriteLine(ex.ToString)
					Finally
						cboVPHActiveTime.EndUpdate()
					End Try
				End If
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' Fills the control-mode list once, in 848 mode with VPH. Each AddItem takes a value, a
	''' display text and a tooltip, and the values 0 to 3 match the list order.
	''' </summary>
	Private Function SetupCtlMode() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (m_HasVPH) Then
				If (cboCtlMode.Items.Count = 0) Then
					Try
						Dim ToolTipText As String

						' *****************************************************************************
						cboCtlMode.BeginUpdate()
						' Linking ToolTip1 lets the combo show each item's tooltip text.
						cboCtlMode.ToolTipControl = ToolTip1

						cboCtlMode.Items.Clear()

						ToolTipText = "Inputs and/or SIP/VIP Phones can control the Input Activation/Deactivation."
						cboCtlMode.AddItem(0, "Input or Phone", ToolTipText)

						ToolTipText = "Only the actual Input can control its Input Activation/Deactivation."
						cboCtlMode.AddItem(1, "Input Only", ToolTipText)

						ToolTipText = "Only SIP/VIP Phones can control the Input Activation/Deactivation."
						cboCtlMode.AddItem(2, "Phone Only", ToolTipText)

						ToolTipText = "When the Input is Activated, the Activator type (Input or SIP/VIP Phone) must Deactivate it, before the other Activator type can Activate it."
						cboCtlMode.AddItem(3, "Activator Only", ToolTipText)

						cboCtlMode.SelectedIndex = 0

					Catch ex As Exception
						NewState = False
						Trace.WriteLine(ex.ToString)
					Finally
						cboCtlMode.EndUpdate()
					End Try
				End If
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' Fills the deactivation-mode list once, in 848 mode with VPH. The values 0 to 3 match the
	''' list order, and each item has its own tooltip.
	''' </summary>
	Private Function SetupDeactivationMode() As Boolean
		Dim NewState As Boolean = True

		If (m_Use848Values) Then
			If (m_HasVPH) Then
				If (cboDeactivateMode.Items.Count = 0) Then
					Try
						Dim ToolTipText As String

						' *****************************************************************************
						cboDeactivateMode.BeginUpdate()
						cboDeactivateMode.ToolTipControl = ToolTip1

						cboDeactivateMode.Items.Clear()

						ToolTipText = "Input functionality remains Activated until the Input is Deactivated."
						cboDeactivateMode.AddItem(0, "Input Only", ToolTipText)

						ToolTipText = "Input functionality remains Activated until its Activation Duration expires."
						cboDeactivateMode.AddItem(1, "Timeout Only", ToolTipText)

						ToolTipText = "Input functionality remains Activated until the Input is Deactivated, or its Activation Duration expires, whichever occurs first."
						cboDeactivateMode.AddItem(2, "Input or Timeout - ( Whichever Occurs First )", ToolTipText)

						ToolTipText = "Input functionality remains Activated until the Input is Deactivated, or its Activation Duration expires, whichever occurs last."
						cboDeactivateMode.AddItem(3, "Input or Timeout - ( Whichever Occurs Last )", ToolTipText)

						cboDeactivateMode.SelectedIndex = 0

					Catch ex As Exception
						NewState = False
						Trace.WriteLine(ex.ToString)
					Finally
						cboDeactivateMode.EndUpdate()
					End Try
				End If
			End If
		End If

		Return NewState
	End Function

	''' <summary>
	''' The supervise settings button is enabled only while base supervision is checked.
	''' </summary>
	Private Sub SetupSuperButton()

		Try
			cmdSuperSettings.Enabled = chkSuperInputBase.Checked

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Shows or hides the VOX info icon and narrows the function combo to make room for it. The
	''' conflicting channel is stored, or -1 when hidden.
	''' </summary>
	Private Function SetVOXInfoState(ByVal ShowInfo As Boolean, ByVal Channel As Integer) As Boolean

		Try
			If (ShowInfo) Then
				m_VoxConflictChannel = Channel
				pbVOXInfo.Visible = True
				cboFunction.Width = m_ShortCtrlWidth
			Else
				m_VoxConflictChannel = -1
				pbVOXInfo.Visible = False
				cboFunction.Width = m_NormCtrlWidth
			End If

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try

	End Function

	''' <summary>
	''' True only for SingleConfig and MultiConfig. SetupForInputType uses this to decide whether
	''' the input config drives the panels and copy buttons.
	''' </summary>
	Private Function StyleUsesConfig(ByVal ConfigStyle As InputConfigStyles) As Boolean

		If (ConfigStyle = InputConfigStyles.SingleConfig Or ConfigStyle = InputConfigStyles.MultiConfig) Then
			Return True
		End If

		Return False

	End Function

	''' <summary>
	''' True only for MultiConfig. In that case SetupForFunction hides the channel picker.
	''' </summary>
	Private Function UseChannelFromBase(ByVal ConfigStyle As InputConfigStyles) As Boolean

		If (ConfigStyle = InputConfigStyles.MultiConfig) Then
			Return True
		End If

		Return False

	End Function

End Class
