Imports System.Text

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo


Friend Class frmSummary

#Region " Private Constants "

	Private Const DATA_DEVICE As Integer = 0
	Private Const DATA_DEFAULTS As Integer = 1


#End Region


#Region " Private Fields "

	' These values store the original top and height.
	Private m_OrigBoxTop As Integer
	Private m_OrigBoxHeight As Integer
	Private m_OrigVersTop As Integer
	Private m_OrigVersHeight As Integer

	Private m_MacNum As String

	' These variables are used to track current state/format
	Private m_IgnoreClicks As Boolean
	Private m_AlwaysSecure As Boolean
	Private m_CurrentUseDefaults As Boolean

	Private m_Scaler As New GuiScaler


	Private Const MAX_CAPACITY As Integer = 50
	Private m_AllowUnlock As Boolean
	Private m_Builder As StringBuilder


#End Region


#Region " Public Constructors And Finalizers "

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub


#End Region


#Region " Friend Methods "

	Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)

		Try

			' Perform default scaling.
			MyBase.ScaleControl(factor, specified)

			' Get the current scale factor applied to the GUI.
			m_Scaler.AdjustCurrentFactor(factor)

			' Set up the button images for the current scale factor.
			SetupButtonImages()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub


	Private Sub frmSummary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Try

			' Ignore temporary events until we have completed the initialization.
			m_IgnoreClicks = True

			' Set default values.
			m_AlwaysSecure = False
			m_CurrentUseDefaults = False

			' Save original parent layout for use in calculations.
			m_OrigBoxTop = GroupBoxProps.Top
			m_OrigBoxHeight = GroupBoxProps.Height

			' Save original text box layout for use in calculations.
			m_OrigVersTop = txtVersionInfo.Top
			m_OrigVersHeight = txtVersionInfo.Height

			' Create collection object.
			m_Builder = New System.Text.StringBuilder(MAX_CAPACITY)

			' Initialize drop-down list.
			cboDataSource.Items.Clear()
			cboDataSource.Items.Add("Device - ( data is retrieved from the device )")
			cboDataSource.Items.Add("Defaults - ( defaults are used until device is updated )")
			cboDataSource.SelectedIndex = DATA_DEVICE

			' Initialize context menu.
			InitSecureContextMenu()

			' Load the current information for this form's data context.
			LoadData()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		Finally

			' Resume normal event processing.
			m_IgnoreClicks = False

		End Try

	End Sub

	Public Property MacNum() As String
		Get
			Return m_MacNum
		End Get
		Set(ByVal value As String)
			m_MacNum = value
		End Set
	End Property

	Private Sub cboDataSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDataSource.SelectedIndexChanged

		Try

			If m_IgnoreClicks Then Return

			Me.Cursor = Cursors.WaitCursor

			Dim UseDefaults As Boolean

			If cboDataSource.SelectedIndex = DATA_DEFAULTS Then
				UseDefaults = True
			Else
				UseDefaults = False
			End If

			' Only update the setting if it has changed.
			If UseDefaults = m_CurrentUseDefaults Then Return

			' Try changing to the new setting.
			If dbAccess.Boxes_SetUseDefaults(m_MacNum, UseDefaults) Then

				' This is updated only after a successful database change.
				m_CurrentUseDefaults = UseDefaults

			Else

				' In this case, just put back the original setting if it failed.

				Me.Cursor = Cursors.Default
				MsgBox("Unable to change the Scan Data Source at this time.", MsgBoxStyle.Exclamation, "Data Error")

				Try

					m_IgnoreClicks = True
					If m_CurrentUseDefaults Then
						cboDataSource.SelectedIndex = DATA_DEFAULTS
					Else
						cboDataSource.SelectedIndex = DATA_DEVICE
					End If

				Catch ex As Exception

					Trace.WriteLine(ex.ToString())

				Finally

					m_IgnoreClicks = False

				End Try

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		Finally

			SetDataSourceColor()
			Me.Cursor = Cursors.Default

		End Try

	End Sub

	Private Sub cmdCpuInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCpuInfo.Click

		Dim strText As String = String.Empty
		Dim objFileStore As dbFileStore = Nothing

		Try

			' Retrieve data from file store if it exists.
			If dbAccess.FileStore_GetItem(m_MacNum, DeviceEnums.FileStoreTypes.CpuInfo, objFileStore) Then

				If objFileStore IsNot Nothing Then

					If objFileStore.HasFileData Then

						strText = Encoding.UTF8.GetString(objFileStore.FileData)

					End If

				End If

			End If

			' Display custom message if no CPU info found.
			If String.IsNullOrWhiteSpace(strText) Then

				' No CPU information available.

				MsgBox("CPU information is not available for this device.", MsgBoxStyle.Exclamation, "Info Not Available")

			Else

				' We have CPU information to display.

				Dim frmViewer As New frmTextViewer
				frmViewer.Title = "CPU Info"
				frmViewer.TextString = strText
				frmViewer.RemoveTabs = True
				frmViewer.UseFixedFont = True

				frmViewer.ShowDialog()
				frmViewer.Dispose()

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub cmdFeatureDefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFeatureDefs.Click

		Try

			' Display form for viewing unknown feature codes.

			Dim frmDefs As New frmFeatureDefs
			frmDefs.MacNum = m_MacNum
			frmDefs.ShowDialog()
			frmDefs.Dispose()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub mnuProtocols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProtocols.Click

		Try

			Me.Cursor = Cursors.WaitCursor

			' Display form for adjusting secure comm settings.
			Dim frmAdjust As New frmSecureAdjust
			frmAdjust.SingleMac = m_MacNum
			frmAdjust.ShowDialog()
			frmAdjust.Dispose()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		Finally

			Me.Cursor = Cursors.Default

		End Try

	End Sub

	Private Sub cmdTrouble_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrouble.Click

		Try

			' Display form for troubleshooting.
			Dim frmTroub As New frmTroubleshoot
			frmTroub.MacNum = m_MacNum
			frmTroub.ShowDialog()
			frmTroub.Dispose()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub


	Private Sub LinkConfigure_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkConfigure.LinkClicked

		Try

			If Len(txtIP.Text) > 0 Then
				System.Diagnostics.Process.Start("http://" & txtIP.Text)
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub LinkStatus_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkStatus.LinkClicked

		Try

			If Len(txtIP.Text) > 0 Then
				System.Diagnostics.Process.Start("http://" & txtIP.Text & "/status")
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub


	Private Sub mnuStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStandard.Click

		Try

			If mnuStandard.Checked = False Then
				ChangeSecureMode(False)
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub mnuSecure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSecure.Click

		Try

			If mnuSecure.Checked = False Then
				ChangeSecureMode(True)
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub


	Private Sub AddToVersionDetails(ByVal VersStr As String, ByVal Prepend As Boolean)

		Try

			If String.IsNullOrWhiteSpace(VersStr) = False Then
				Dim strDetails As String = txtVersionInfo.Text
				If String.IsNullOrWhiteSpace(strDetails) Then
					txtVersionInfo.Text = VersStr
				Else
					If Prepend Then
						txtVersionInfo.Text = VersStr & vbNewLine & strDetails
					Else
						txtVersionInfo.Text = strDetails & vbNewLine & VersStr
					End If
				End If
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Public Function ChangeSecureMode(ByVal UseSecure As Boolean) As Boolean

		Dim blnSuccess As Boolean = False

		Try

			If m_AlwaysSecure Then Return blnSuccess

			Me.Cursor = Cursors.WaitCursor

			' Try changing to the new setting.
			If dbAccess.Boxes_SetUseSecure(m_MacNum, UseSecure, False) Then

				SetupSecureButton(False, UseSecure)
				frmMaine.DefInstance.RefreshSecureComm(True)
				blnSuccess = True

			Else

				' In this case, just display an error message if it failed.

				Me.Cursor = Cursors.Default
				Dim strProto As String = If(UseSecure, "secure", "standard")
				MsgBox("Unable to switch this device to " & strProto & " communications.", MsgBoxStyle.Exclamation, "Data Error")

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		Finally

			Me.Cursor = Cursors.Default

		End Try

		Return blnSuccess

	End Function

	Private Function InitSecureContextMenu() As Boolean

		Dim blnSuccess As Boolean = True

		Try

			Dim blnUseLarge As Boolean
			Dim blnScaleSet As Boolean

			cms1.RenderMode = GetRenderMode()

			If m_Scaler IsNot Nothing Then
				If m_Scaler.UseLargeImages Then blnUseLarge = True
			End If

			' Initialize the ImageList control.
			Dim objImageList As New ImageList()
			objImageList.ColorDepth = ColorDepth.Depth32Bit
			objImageList.TransparentColor = Color.Transparent

			If blnUseLarge Then
				objImageList.ImageSize = New Size(32, 32)
				objImageList.Images.Add(My.Resources.LockGrayLarge)
				objImageList.Images.Add(My.Resources.LockClosedLarge)
			Else
				objImageList.ImageSize = New Size(16, 16)
				objImageList.Images.Add(My.Resources.LockGraySmall)
				objImageList.Images.Add(My.Resources.LockClosedSmall)
			End If

			' Attempt to retrieve scaled images.
			Try

				If m_Scaler.CurrentScaleFactor.Width > 1.0F Then

					' Set up scaling factor.
					Dim sizeScale As New SizeF(m_Scaler.CurrentScaleFactor.Width, 1.0F)

					' Obtain the scaled image if available.
					Dim objScaledList As ImageList = GuiScaler.ScaleImageList(objImageList, sizeScale, True)

					cms1.ImageScalingSize = objScaledList.ImageSize
					mnuStandard.Image = objScaledList.Images(0)
					mnuSecure.Image = objScaledList.Images(1)

					blnScaleSet = True

				End If

			Catch ex As Exception

				blnSuccess = False
				Trace.WriteLine(ex.ToString())

			Finally

				If blnScaleSet = False Then
					cms1.ImageScalingSize = objImageList.ImageSize
					mnuStandard.Image = objImageList.Images(0)
					mnuSecure.Image = objImageList.Images(1)
				End If

			End Try


		Catch ex As Exception

			blnSuccess = False
			Trace.WriteLine(ex.ToString())

		End Try

		Return blnSuccess

	End Function


	Public Function LoadData() As Boolean

		Dim blnSuccess As Boolean = True

		Dim strWarning As String = ""
		Dim blnAllowCfg As Boolean
		Dim blnAllowStatus As Boolean
		Dim blnShowTrouble As Boolean
		Dim blnHasCpuInfo As Boolean
		Dim blnHasBox As Boolean
		Dim blnWasReplaced As Boolean
		Dim blnIsSample As Boolean
		Dim blnFirmSuggest As Boolean

		Dim strReqVers As String = ""		' Software version required for device.
		Dim strMaxVers As String = ""		' Highest version available for replacement.
		Dim strCurVers As String = ""
		Dim strPlatVers As String = ""
		Dim strTypeDesc As String = ""
		Dim strModelDesc As String
		Dim intDevType As Integer
		Dim intOrigType As Integer
		Dim intScanState As Integer

		' Primary / Secondary status
		Dim strFailover As String

		Dim strVersionMessage As String = ""

		Dim verRequired As Version
		Dim verTool As Version

		Dim objFeatures As FeatureSet = Nothing

		Dim NextControl As Control = Nothing		' Points to next control to focus on if applicable

		Dim objBox As dbBox = Nothing
		Dim objDevType As dbDevType = Nothing
		Dim objFailover As dbFailover = Nothing
		Dim objVersInfo As dbVersionInfo = Nothing
		Dim objFileStore As dbFileStore = Nothing
		Dim VMInfos As List(Of dbVMInfo) = Nothing
		Dim objVMInfo As dbVMInfo

		Try

			' Ignore temporary events until we have completed the initialization.
			m_IgnoreClicks = True

			' Initialize the control that should be focused.
			NextControl = txtSoftwareRev

			' Initialize the string builder.
			If m_Builder IsNot Nothing Then m_Builder.Clear()

			' Clear the Summary screen controls.
			txtName.Text = ""
			txtMacNum.Text = ""
			txtIP.Text = ""
			txtBoxType.Text = ""
			txtChannels.Text = ""
			txtSoftwareRev.Text = ""
			txtStartupRev.Text = ""
			txtPlatformRev.Text = ""
			txtTimeRev.Text = ""
			txtReplaceRev.Text = ""
			txtFailover.Text = ""
			txtVersionInfo.Text = ""
			cmdTrouble.Visible = False
			cmdCpuInfo.Visible = False
			LinkConfigure.Visible = False
			LinkStatus.Visible = False
			m_AllowUnlock = False

			' Set default values.
			m_AlwaysSecure = False
			m_CurrentUseDefaults = False

			' Selects the Device data source by default.
			cboDataSource.SelectedIndex = DATA_DEVICE

			blnIsSample = DeviceInfo.IsSampleDevice(m_MacNum)

			Dim blnHasDefs As Boolean
			If String.IsNullOrWhiteSpace(m_MacNum) Then
				blnHasDefs = False
			Else
				blnHasDefs = dbAccess.FeatureDefs_Exists(m_MacNum)
			End If
			If blnHasDefs Then
				cmdFeatureDefs.Visible = True
				txtSoftwareRev.Width = txtStartupRev.Width - cmdFeatureDefs.Width - m_Scaler.ScaleWidthByCurrent(5)
			Else
				cmdFeatureDefs.Visible = False
				txtSoftwareRev.Width = txtStartupRev.Width
			End If

			If String.IsNullOrWhiteSpace(m_MacNum) Or blnIsSample Then
				lblDataSource.Visible = False
				cboDataSource.Visible = False
			Else
				lblDataSource.Visible = True
				cboDataSource.Visible = True
			End If

			' Retrieve the version info for this unit.
			If dbAccess.VersionInfo_GetItem(m_MacNum, objVersInfo) Then
				If objVersInfo IsNot Nothing Then
					txtVersionInfo.Text = objVersInfo.GetAllForDispaly()
				End If
			End If

			' Retrieve the box information from the database
			If dbAccess.Boxes_GetItem(objBox, m_MacNum) = False Then

				blnSuccess = False

				' Setup buttons for this box.
				SetupSecureButton(False, False)
				SetupProtocolButton(0)

				Exit Try

			End If

			blnHasBox = True

			' Get shortcut references for some fields.
			Dim IPAddress As String = objBox.IPAddr
			intDevType = objBox.DevType
			intOrigType = objBox.OrigType
			intScanState = objBox.ScanState
			blnFirmSuggest = objBox.FirmSuggest

			' Determine if GUI fields for software revs should display.
			blnWasReplaced = objBox.WasReplaced
			Dim blnWasRecovered As Boolean = objBox.WasRecovered
			Dim blnWasVerified As Boolean = objBox.WasVerified

			Dim verCurrent As Version = objBox.GetVersion()		' The current version of firmware on the device, this normally reflects the startup.
			verTool = objBox.GetToolVersion()

			' Retrieve the feature set for this device.
			If dbAccess.Features_GetDeviceSet(objFeatures, m_MacNum, Nothing, False) = False Then
				blnSuccess = False
				If objFeatures Is Nothing Then
					objFeatures = New FeatureSet(m_MacNum)
				End If
			End If

			' Set default values based on this box's configuration.
			If objBox.UseDefaults Then
				cboDataSource.SelectedIndex = DATA_DEFAULTS
				' This value is updated only after a successful database change.
				m_CurrentUseDefaults = True
			End If

			' Check for Secure Comm status.
			m_AlwaysSecure = DEVINFO(intDevType).AlwaysSecureComm(objBox.PlatformTag)

			' Setup buttons for this box.
			If SetupSecureButton(m_AlwaysSecure, objBox.UseSecure) = False Then
				blnSuccess = False
			End If
			If SetupProtocolButton(objBox.CommState) = False Then
				blnSuccess = False
			End If

			If blnWasReplaced Then

				Dim verAvailReplace As Version = objBox.GetReplaceVersion()
				Dim strReplaceStartup As String = objBox.ReplaceStartup
				If VersFuncs.VersionIsDefined(verAvailReplace) Then
					strMaxVers = DEVINFO.FixSoftwareRev(verAvailReplace, strReplaceStartup, intDevType)
				End If

			End If

			If DEVINFO(intDevType).AllowWebConfig Then
				If blnWasVerified Then
					blnAllowCfg = True
				End If
			End If

			If blnWasVerified Then
				If DEVINFO(intDevType).WebStatus.HasFeature(verCurrent) Then
					blnAllowStatus = True
				Else
					If DEVINFO(intDevType).IC_Main.HasFeature(objFeatures) Then
						blnAllowStatus = True
						If DEVINFO(intDevType).IC_Manual.HasFeature(objFeatures, verCurrent) = False Then
							If DEVINFO(intDevType).IC_SnmpTraps.HasFeature(objFeatures, verCurrent) Then
								blnAllowStatus = False
							End If
						End If
					End If
				End If
			End If

			' The displayed required version is for installation only.

			If dbAccess.DevTypes_GetItem(intDevType, objDevType) = False Then

				blnSuccess = False
				strReqVers = String.Empty
				verRequired = VersFuncs.DefaultVersion()

			Else

				verRequired = objDevType.GetReqVersion()
				strReqVers = DEVINFO.FixSoftwareRev(verRequired, "", intDevType)

			End If

			' Check for the tool upgrade requirements.
			If VersFuncs.MeetsVersion(WhoAmIVers, verTool, False) = False Then
				strVersionMessage = "Note:  This device requires version " & verTool.ToString() & " or greater of the tool."
			Else
				If VersFuncs.MeetsVersion(verCurrent, verRequired) = False Then
					strVersionMessage = "Note:  The Software Rev of this device must be "
					If String.IsNullOrWhiteSpace(strReqVers) Then
						strVersionMessage &= "a greater version."
					Else
						strVersionMessage &= "version " & strReqVers & " or greater."
					End If
				End If
			End If

			Select Case intScanState

				Case ScanStates.StateUnknown

					blnShowTrouble = True
					strWarning = "This device has not been detected.  Please ensure it has power and the network cable is firmly attached.  You may rescan to search again or troubleshoot the device."
					LinkConfigure.Visible = False
					LinkStatus.Visible = False

				Case ScanStates.StateScanFound

					blnShowTrouble = blnWasVerified
					strWarning = "This device was detected but direct communications have not occurred.  " & _
								 "Please re-scan the device or assign it a valid IP address if necessary."
					If DEVINFO(intDevType).AllowClearDNS AndAlso DeviceInfo.HasDefaultIPAddr(IPAddress) = False Then
						strWarning &= vbNewLine & vbNewLine & _
									  "Note:  Invalid DNS settings can sometimes cause communication errors " & _
									  "and can be cleared from the device if suspected under the 'Programming' menu."
					End If
					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateVersOK

					blnShowTrouble = blnWasVerified
					strWarning = "This device was detected but its data was not retrieved.  Please re-scan to obtain the data."
					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateToolOld

					strWarning = "This device requires version " & verTool.ToString() & " or greater of the tool for configuration.  " & _
								 "Please obtain the latest tool from Technical Support."
					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateGotFiles

					If blnIsSample Then
						strWarning = "The data and settings for this device were not properly loaded."
					Else
						blnShowTrouble = blnWasVerified
						strWarning = "The data for this device was retrieved, but it could not be properly analyzed.  " & _
									 "This might indicate missing or corrupt data files or database errors.  " & _
									 "Please re-scan to try again."
					End If

					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateRescan

					strWarning = "This device requires a re-scan before it can be configured."
					LinkConfigure.Visible = False
					LinkStatus.Visible = False

				Case ScanStates.StateIPConflict

					blnShowTrouble = blnWasVerified
					strWarning = "This device has an IP address that conflicts with other devices.  " & _
								 "Please assign it a new address or disconnect the conflicting devices and re-scan."
					LinkConfigure.Visible = False
					LinkStatus.Visible = False

				Case ScanStates.StateFirmOld

					strWarning = "The Software Rev of this device must be "
					If Len(strReqVers) = 0 Then strWarning &= "a greater version "
					If Len(strReqVers) > 0 Then strWarning &= "version " & strReqVers & " or greater "
					strWarning &= "to be configured with this version of the tool.  " & _
								  "Please obtain the latest firmware from Technical Support in order to upgrade this device."
					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateBadPasswd

					strWarning = "The password required to access this device is invalid.  " & _
								 "Either change the password used by the device or set the main password " & _
								 "that is used by the tool to the proper value and rescan."
					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

				Case ScanStates.StateNeedsFirmware

					strWarning = "Please use the necessary firmware from Technical Support to program this device."
					LinkConfigure.Visible = False
					LinkStatus.Visible = False

				Case ScanStates.StateLoaded

					If blnWasReplaced Then
						strWarning = "An unfinished replacement is pending for this device.  " & _
									 "The device should be verified and updated as necessary in order to finalize and complete the replacement."
					End If

					If CardsRequiredBeforeUpdate(m_MacNum, intDevType, False) Then
						' Card info is required before the device can be updated, so display a message.
						If Len(strWarning) > 0 Then strWarning &= vbNewLine & vbNewLine
						strWarning &= GetCardsRequiredMessage(intDevType)
					ElseIf CodesRequiredBeforeUpdate(m_MacNum, intDevType) Then
						' The dial codes are enabled but not yet assigned.
						If Len(strWarning) > 0 Then strWarning &= vbNewLine & vbNewLine
						strWarning &= "Dial codes must be assigned to all channels on this device before it can be updated."
					End If

					If blnFirmSuggest Then
						If Len(strWarning) > 0 Then strWarning &= vbNewLine & vbNewLine
						strWarning &= "Note:  A Firmware upgrade is suggested for this device to achieve full functionality with other devices and features that are present in the system."
					End If

					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

					If blnIsSample = False Then

						If DEVINFO(intDevType).UpdateNeedsCards Then
							m_AllowUnlock = True
						End If

						' Only certain boxes allow viewing of CPU Info.
						If DEVINFO(intDevType).HasCpuInfo Then

							' Check for CPU Info in the database.
							If dbAccess.FileStore_GetItem(m_MacNum, DeviceEnums.FileStoreTypes.CpuInfo, objFileStore) Then

								' Store the flag only if the retrieve was successful.

								If objFileStore IsNot Nothing Then

									blnHasCpuInfo = objFileStore.HasFileData()

								End If

							Else

								' The retrieve failed.
								blnSuccess = False

							End If

						End If

					End If

				Case Else

					LinkConfigure.Visible = blnAllowCfg
					LinkStatus.Visible = blnAllowStatus

			End Select


			' Special case for no devices but next page is available.
			If blnShowTrouble Then
				If DEVINFO(intDevType).ShowOnly Then
					blnShowTrouble = False
				End If
			End If

			If blnWasRecovered Then
				' Indicates the site was recovered from an update failure.
				If Len(strWarning) > 0 Then strWarning &= vbNewLine & vbNewLine
				strWarning &= "This device was obtained through the Recovery feature and has an error status.  " & _
					"Data or firmware updates may be required to restore proper functionality.  " & _
					"A successful rescan or verification of the device will be necessary to remove it from recovery mode."
			End If

			If Len(strVersionMessage) > 0 Then
				blnShowTrouble = False
				If intScanState <> ScanStates.StateToolOld And intScanState <> ScanStates.StateFirmOld Then
					If Len(strWarning) > 0 Then strWarning &= vbNewLine & vbNewLine
					strWarning &= strVersionMessage
				End If
			End If

			' Set the text entered into the Summary screen fields.

			txtName.Text = objBox.BoxName()
			txtMacNum.Text = objBox.MacNum()
			If DeviceSupport.IsDefinedAddress(objBox.IPAddr) Then
				txtIP.Text = objBox.IPAddr
			End If

			strTypeDesc = dbAccess.DevTypes_GetDesc(intDevType)
			strTypeDesc = DEVINFO.BuildDevTypeDesc(strTypeDesc, intDevType, objBox.OneWayFlag)

			strModelDesc = dbAccess.ModelInfo_GetDesc(intDevType, objBox.Channels)
			If Len(strModelDesc) > 0 Then
				If UCase(strTypeDesc) <> UCase(strModelDesc) Then
					If Len(strTypeDesc) > 0 Then strTypeDesc &= " : "
					strTypeDesc &= strModelDesc
				End If
			End If

			txtBoxType.Text = strTypeDesc
			txtChannels.Text = CStr(objBox.Channels)
			txtTimeRev.Text = objBox.TimeRev
			strCurVers = DEVINFO.FixSoftwareRev(verCurrent, objBox.StartupRev, intDevType)
			txtSoftwareRev.Text = strCurVers
			txtReplaceRev.Text = strMaxVers
			strPlatVers = DeviceInfo.FixPlatformRev(objBox.PlatformRev, objBox.PlatformTag, objBox.FirmwareTag)
			txtPlatformRev.Text = strPlatVers

			' Display the startup version in the startup rev field if it will not become part of the software rev.
			If DEVINFO(intDevType).StartupRevType = DeviceEnums.StartupRevTypes.RevIsUsed Then
				If blnWasReplaced Then
					txtStartupRev.Text = objBox.ReplaceStartup
				Else
					txtStartupRev.Text = objBox.StartupRev
				End If
			End If

			If DEVINFO(intDevType).HasFailover() Then
				If dbAccess.Failover_GetItem(objFailover, m_MacNum) = False Then
					blnSuccess = False
				Else
					If objFailover IsNot Nothing Then
						strFailover = "Secondary"
						If objFailover.IsPrimary() Then strFailover = "Primary"
						strFailover &= " ( " & CStr(objFailover.VHID()) & " )"
						If Len(objFailover.VirtualIP()) > 0 Then strFailover &= " : " & objFailover.VirtualIP()
						txtFailover.Text = strFailover
					End If
				End If
			End If

			' If the device has one or more VMs, add the item here.
			If DEVINFO(intDevType).HasVMInfo Then

				If dbAccess.VMInfo_GetItems(m_MacNum, True, VMInfos) = False Then

					' Failed to retrieve VM info.
					blnSuccess = False

				Else

					' We got VM info back successfully.

					If VMInfos IsNot Nothing Then

						If VMInfos.Count > 0 Then

							strFailover = String.Empty

							For Each objVMInfo In VMInfos

								If (String.IsNullOrWhiteSpace(objVMInfo.ItemMac) = False) AndAlso _
								   (String.IsNullOrWhiteSpace(objVMInfo.ItemTag) = False) Then
									strFailover &= objVMInfo.ItemTag & " : " & objVMInfo.ItemMac & vbNewLine
								End If

							Next

							' Update the version details with VM info if it is available.
							If String.IsNullOrWhiteSpace(strFailover) = False Then

								strFailover = "Virtual Machines:" & vbNewLine & strFailover
								AddToVersionDetails(strFailover, True)

							End If

						End If

					End If

				End If

			End If

			If (intDevType <> intOrigType) AndAlso (intDevType = DeviceTypes.DevTBGateway And intOrigType = DeviceTypes.DevTieLine) Then
				' Indicates that this device has changed from the original device type that started this project.
				strFailover = dbAccess.DevTypes_GetDesc(intOrigType)
				If String.IsNullOrWhiteSpace(strFailover) = False Then
					strFailover = "Formally Known As : " & strFailover
					AddToVersionDetails(strFailover, True)
				End If
			End If


		Catch ex As Exception

			blnSuccess = False
			NextControl = Nothing
			Trace.WriteLine(ex.ToString())

		Finally

			Try

				' Fill the lblMsg control with the warning message if it exists.
				If Len(strWarning) > 0 Then
					lblMsg.Text = strWarning
					lblMsg.ForeColor = FAIL_COLOR
					lblMsg.Visible = True
				Else
					lblMsg.Text = ""
					lblMsg.Visible = False
				End If

				Dim blnSet As Boolean
				Dim intAdjust As Integer

				' Show label and box for Channels if there is a number.
				blnSet = (Val(txtChannels.Text) > 0)
				lblChannels.Visible = blnSet
				txtChannels.Visible = blnSet

				' Show label and box for Startup Rev and point to it if needed.
				blnSet = (Len(txtStartupRev.Text) > 0)
				lblStartupRev.Visible = blnSet
				txtStartupRev.Visible = blnSet
				If blnSet Then
					NextControl = txtStartupRev
				End If

				' Show label and box for Platform Rev and point to it if needed.
				blnSet = (Len(txtPlatformRev.Text) > 0)
				lblPlatformRev.Visible = blnSet
				txtPlatformRev.Visible = blnSet
				If blnSet Then
					NextControl = txtPlatformRev
				End If

				' Show label and box for Time Control Rev and point to it if needed.
				blnSet = (Len(txtTimeRev.Text) > 0)
				lblTimeRev.Visible = blnSet
				txtTimeRev.Visible = blnSet
				If blnSet Then
					NextControl = txtTimeRev
				End If

				' Show label and box for Failover System and point to it if needed.
				blnSet = (Len(txtFailover.Text) > 0)
				lblFailover.Visible = blnSet
				txtFailover.Visible = blnSet
				If blnSet Then
					NextControl = txtFailover

					' Adjust for optional failover field.
					intAdjust = txtReplaceRev.Top - txtFailover.Top
					txtVersionInfo.Top = txtReplaceRev.Top
					txtVersionInfo.Height = m_OrigVersHeight - intAdjust

				Else

					' Reset original value.
					txtVersionInfo.Top = m_OrigVersTop
					txtVersionInfo.Height = m_OrigVersHeight

				End If

				' Show label and box for Replace Rev.
				If Len(strMaxVers) > 0 And StrComp(strCurVers, strMaxVers, CompareMethod.Binary) <> 0 Then
					lblSoftwareRev.Text = "Data Software Rev:"
					lblReplaceRev.Visible = True
					txtReplaceRev.Visible = True
					lblVersionInfo.Visible = False
					txtVersionInfo.Visible = False
					lblSoftwareRev.ForeColor = FAIL_COLOR
					lblReplaceRev.ForeColor = FAIL_COLOR
					NextControl = txtReplaceRev
				Else
					lblSoftwareRev.Text = "Software Rev:"
					lblReplaceRev.Visible = False
					txtReplaceRev.Visible = False
					lblSoftwareRev.ForeColor = SystemColors.ControlText
					lblReplaceRev.ForeColor = SystemColors.ControlText
					blnSet = (blnWasReplaced = False And String.IsNullOrWhiteSpace(txtVersionInfo.Text) = False)
					If blnSet Then
						lblVersionInfo.Visible = True
						txtVersionInfo.Visible = True
						NextControl = txtVersionInfo
					Else
						lblVersionInfo.Visible = False
						txtVersionInfo.Visible = False
					End If
				End If

				If blnIsSample = False Then
					If blnShowTrouble Then
						' Allow the user to troubleshoot this unit if it is not ready for programming.
						cmdTrouble.Visible = True
					ElseIf blnHasCpuInfo Then
						' Provide access to CPU info if it is available.
						cmdCpuInfo.Visible = True
					End If
				End If

			Catch ex As Exception

				blnSuccess = False
				NextControl = Nothing
				Trace.WriteLine(ex.ToString())

			Finally

				' Setup secure button for this box if applicable.
				SetupForSecurityButtons(blnHasBox)

				' Make adjustments based on the next displayed field.
				ResizeForLastField(NextControl)

				' Set the form depending on the number of visible fields.
				ResizeFormForContents()

				' Resume normal event processing.
				m_IgnoreClicks = False

			End Try

		End Try

		Return blnSuccess

	End Function

	Public Function RefreshDeviceDataSource() As Boolean

		Dim blnSuccess As Boolean = True

		Dim objBox As dbBox = Nothing

		Try

			If String.IsNullOrWhiteSpace(m_MacNum) Then
				Return blnSuccess
			End If

			' Retrieve the box information from the database.
			If dbAccess.Boxes_GetItem(objBox, m_MacNum) = False Then

				' Flag failure.
				blnSuccess = False

			Else

				Try

					' Set flag to ignore any index change events while updating the combo box values
					m_IgnoreClicks = True

					' Set the data source for this box.
					If objBox.UseDefaults Then

						cboDataSource.SelectedIndex = DATA_DEFAULTS
						m_CurrentUseDefaults = True

					Else

						cboDataSource.SelectedIndex = DATA_DEVICE
						m_CurrentUseDefaults = False

					End If

				Catch ex As Exception

					Trace.WriteLine(ex.ToString())

				Finally

					SetDataSourceColor()
					m_IgnoreClicks = False

				End Try

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())
			Return False

		End Try

		Return blnSuccess

	End Function

	Public Function RefreshSecurity() As Boolean

		Dim blnSuccess As Boolean = True
		Dim blnHasBox As Boolean
		Dim objBox As dbBox = Nothing

		Try

			If String.IsNullOrWhiteSpace(m_MacNum) Then
				Return blnSuccess
			End If

			' Retrieve the box information from the database.
			If dbAccess.Boxes_GetItem(objBox, m_MacNum) = False Then

				' Flag failure.
				blnSuccess = False

			Else

				blnHasBox = True

				' Setup secure comm buttons.
				If SetupSecureButton(m_AlwaysSecure, objBox.UseSecure) = False Then
					blnSuccess = False
				End If

				If SetupProtocolButton(objBox.CommState) = False Then
					blnSuccess = False
				End If

			End If

		Catch ex As Exception

			blnSuccess = False
			Trace.WriteLine(ex.ToString())

		Finally

			SetupForSecurityButtons(blnHasBox)

		End Try

		Return blnSuccess

	End Function

	Public Sub ResizeForLastField(ByVal LastField As Control)

		Dim ptAdjust As Point		' Used to adjust for scrolled form
		Dim intHeight As Integer	' Calculated height of the box
		Dim blnError As Boolean

		' Set original values.
		Try

			' See if the form is scrolling.
			If Me.AutoScroll Then

				' Reset scroll position always to the top left for calculations.
				Me.AutoScrollPosition = New Point(0, 0)

				' Obtain the new scroll position from the client area's origin.
				ptAdjust = Me.AutoScrollPosition

			Else

				' Set origin point for use on non-scrolling forms.
				ptAdjust = New Point(0, 0)

			End If

			If LastField Is Nothing Then

				' Maximize the group box.
				blnError = True

			Else

				' Calculate new height of the box based on last control.

				intHeight = LastField.Top + LastField.Height + (3 * cmdTrouble.Height)

				GroupBoxProps.Height = intHeight

				' The group box top is always original because we don't want labels to hide under boxed text.
				GroupBoxProps.Top = m_OrigBoxTop + ptAdjust.Y

				lblMsg.Top = (m_OrigBoxTop * 2) + intHeight + ptAdjust.Y

			End If

		Catch ex As Exception

			' Attempt to restore original size by maximizing the group box.

			blnError = True
			Trace.WriteLine(ex.ToString())

		End Try

		' Set to original values if any error occurred.
		Try

			If (blnError AndAlso (m_OrigBoxHeight > 0)) Then

				GroupBoxProps.Height = m_OrigBoxHeight
				GroupBoxProps.Top = m_OrigBoxTop + ptAdjust.Y
				lblMsg.Top = (m_OrigBoxTop * 2) + m_OrigBoxHeight + ptAdjust.Y

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Public Sub ResizeFormForContents()

		Try

			Dim intHeight As Integer = GroupBoxProps.Height + lblMsg.Height + (m_OrigBoxTop * 3)

			Me.Height = intHeight

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

#End Region


#Region " Private Methods "

	Private Sub SetDataSourceColor()

		Try

			If cboDataSource.SelectedIndex = DATA_DEFAULTS Then
				' Ensure that values that use the device database are emphasized visually.
				lblDataSource.ForeColor = Color.Red
			Else
				' Default color for data from device.
				lblDataSource.ForeColor = SystemColors.ControlText
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub SetupButtonImages()

		Try

			If m_Scaler.UseLargeImages Then
				cmdFeatureDefs.Image = My.Resources.WarningLarge
			Else
				cmdFeatureDefs.Image = My.Resources.WarningSmall
			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub SetupForSecurityButtons(ByVal AllowButtons As Boolean)

		Try

			' Suspend layout to avoid painting problems.
			GroupBoxProps.SuspendLayout()

			' Determine if any device is selected.

			If (AllowButtons = False) OrElse (String.IsNullOrWhiteSpace(m_MacNum)) OrElse (DeviceInfo.IsSampleDevice(m_MacNum)) Then

				' No device is selected, so remove all secure buttons.

				cmdSecure.Visible = False
				cmdProtocols.Visible = False
				txtName.Width = txtMacNum.Width

			Else

				' Determine if the buttons should show.

				Dim blnShowBtns As Boolean = GetBoolFromReg(REG_KEY_COMM_STATUS, REG_DEF_COMM_STATUS)
				If blnShowBtns AndAlso (Not GetBoolFromReg(REG_KEY_COMM_SUMMARY, REG_DEF_COMM_SUMMARY)) Then blnShowBtns = False
				If blnShowBtns AndAlso (Not USE_SECURE_COMM) AndAlso GetBoolFromReg(REG_KEY_COMM_REQUIRED, REG_DEF_COMM_REQUIRED) Then blnShowBtns = False

				If blnShowBtns Then

					' Show the security buttons.

					cmdSecure.Visible = True
					cmdProtocols.Visible = True
					cmdSecure.Left = cmdProtocols.Left - cmdSecure.Width - m_Scaler.ScaleWidthByCurrent(5)
					txtName.Width = txtMacNum.Width - cmdSecure.Width - cmdProtocols.Width - m_Scaler.ScaleWidthByCurrent(10)

				Else

					' Only show the comm type button.
					cmdSecure.Visible = True
					cmdProtocols.Visible = False
					cmdSecure.Left = txtMacNum.Left + txtMacNum.Width - cmdSecure.Width
					txtName.Width = txtMacNum.Width - cmdSecure.Width - m_Scaler.ScaleWidthByCurrent(5)

				End If

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		Finally

			' Re-enable the layout and apply changes.
			GroupBoxProps.ResumeLayout(True)

		End Try

	End Sub

	Private Function SetupProtocolButton(ByVal CommState As DeviceEnums.CommStates) As Boolean

		Dim blnSuccess As Boolean = True
		Dim blnUseLarge As Boolean

		Try

			If m_Scaler IsNot Nothing Then
				If m_Scaler.UseLargeImages Then blnUseLarge = True
			End If

			Dim strCommState As String

			Select Case CommState
				Case DeviceEnums.CommStates.Secure, DeviceEnums.CommStates.AlwaysSecure
					cmdProtocols.Image = If(blnUseLarge, My.Resources.ShieldGreenLarge, My.Resources.ShieldGreenSmall)
				Case DeviceEnums.CommStates.Unsecure, DeviceEnums.CommStates.AlwaysUnsecure
					cmdProtocols.Image = If(blnUseLarge, My.Resources.ShieldRedLarge, My.Resources.ShieldRedSmall)
				Case DeviceEnums.CommStates.Indeterminate
					cmdProtocols.Image = If(blnUseLarge, My.Resources.ShieldYellowLarge, My.Resources.ShieldYellowSmall)
				Case Else
					cmdProtocols.Image = If(blnUseLarge, My.Resources.ShieldGrayLarge, My.Resources.ShieldGraySmall)
			End Select

			Select Case CommState
				Case DeviceEnums.CommStates.AlwaysSecure, DeviceEnums.CommStates.AlwaysUnsecure
					cmdProtocols.BackColor = Color.Silver
					cmdProtocols.UseVisualStyleBackColor = False
				Case DeviceEnums.CommStates.Secure, DeviceEnums.CommStates.Unsecure, DeviceEnums.CommStates.Indeterminate
					cmdProtocols.BackColor = Color.White
					cmdProtocols.UseVisualStyleBackColor = False
				Case Else
					cmdProtocols.BackColor = SystemColors.Control
					cmdProtocols.UseVisualStyleBackColor = True
			End Select

			strCommState = DeviceInfo.GetCommStateTip(CommState)
			ToolTip1.SetToolTip(cmdProtocols, strCommState)

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())
			blnSuccess = False

		End Try

		Return blnSuccess

	End Function

	Private Function SetupSecureButton(ByVal AlwaysSecure As Boolean, ByVal UseSecure As Boolean) As Boolean

		Dim blnSuccess As Boolean = True
		Dim blnUseLarge As Boolean

		Try

			If m_Scaler IsNot Nothing Then
				If m_Scaler.UseLargeImages Then blnUseLarge = True
			End If

			If AlwaysSecure Then

				' The device will only respond to secure comm.

				' Update the menu.
				mnuSecure.Checked = True
				mnuStandard.Checked = False
				mnuStandard.Visible = False

				' Update the button.
				cmdSecure.Image = If(blnUseLarge, My.Resources.LockClosedLarge, My.Resources.LockClosedSmall)
				If USE_SECURE_COMM Then
					cmdSecure.BackColor = SECURE_GOOD_COLOR
				Else
					cmdSecure.BackColor = SECURE_ITEM_COLOR
				End If

			Else

				' Update the menu.
				mnuSecure.Checked = UseSecure
				mnuStandard.Checked = Not UseSecure
				mnuStandard.Visible = True

				' Update the button.
				If USE_SECURE_COMM Then

					If UseSecure Then
						cmdSecure.Image = If(blnUseLarge, My.Resources.LockClosedLarge, My.Resources.LockClosedSmall)
						cmdSecure.BackColor = SECURE_GOOD_COLOR
					Else
						cmdSecure.Image = If(blnUseLarge, My.Resources.LockOpenLarge, My.Resources.LockOpenSmall)
						cmdSecure.BackColor = SECURE_FAIL_COLOR
					End If

				Else

					If UseSecure Then
						cmdSecure.Image = If(blnUseLarge, My.Resources.LockClosedLarge, My.Resources.LockClosedSmall)
						cmdSecure.BackColor = SECURE_ITEM_COLOR
					Else
						cmdSecure.Image = If(blnUseLarge, My.Resources.LockGrayLarge, My.Resources.LockGraySmall)
						cmdSecure.BackColor = SECURE_NONE_COLOR
					End If

				End If

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())
			blnSuccess = False

		End Try

		Return blnSuccess

	End Function


	Private Sub txtMacNum_FocusChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMacNum.GotFocus, txtMacNum.LostFocus

		Try

			If m_Builder IsNot Nothing Then m_Builder.Clear()

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub txtMacNum_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMacNum.KeyDown

		Try

			If m_AllowUnlock = False Then Return

			Select Case e.KeyCode

				Case Keys.Enter

					Dim AttemptCode As String = m_Builder.ToString()
					m_Builder.Clear()
					e.Handled = True

					' Try to validate the unlock code only if all the requirements are met.
					If (String.IsNullOrWhiteSpace(AttemptCode) = False) And (String.IsNullOrWhiteSpace(m_MacNum) = False) Then

						Dim objEncrypt As New clsSimpleCrypto()
						Dim strPassword As String = objEncrypt.Decrypt("")

						Dim strDateCode As String = String.Format("{0:MMddyyyy}", Now)
						Dim strAllowCode As String = String.Format("{0}{1}", strPassword, strDateCode)

						If StrComp(AttemptCode, strAllowCode, CompareMethod.Binary) = 0 Then

							' Code was successful, so toggle the state of the box.
							If UNLOCKED_MACS Is Nothing Then UNLOCKED_MACS = New HashSet(Of String)

							If UNLOCKED_MACS.Contains(m_MacNum) Then
								UNLOCKED_MACS.Remove(m_MacNum)
							Else
								UNLOCKED_MACS.Add(m_MacNum)
							End If

							LoadData()

						End If

					End If

				Case Keys.Escape

					' Abort build sequence on Escape.
					m_Builder.Clear()
					e.Handled = True

			End Select

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub

	Private Sub txtMacNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMacNum.KeyPress

		Try

			If m_AllowUnlock = False Then Return

			' Check for max capacity first.
			If m_Builder.Length < MAX_CAPACITY Then

				' Check for valid ASCII range.
				Dim intKey As Integer = AscW(e.KeyChar)
				If (intKey >= Asc(" ")) And (intKey <= Asc("~")) Then

					' Save the char to the collection.
					m_Builder.Append(e.KeyChar)

					' No text is displayed in the text box.
					e.Handled = True

				End If

			End If

		Catch ex As Exception

			Trace.WriteLine(ex.ToString())

		End Try

	End Sub


#End Region

End Class
