Option Explicit On
Option Infer Off
Option Strict On

Partial Public Class DeviceInfo
#Region "Class Methods"
	''' <summary>Check for function that allows ignore boot must be in manual mode</summary>
	''' <param name="InputFunction">Input function</param>
	Public Shared Function InputFuncAllowsIgnoreBoot(ByVal InputFunction As Integer) As Boolean
		' Returns True for every input function except NotActive, VolumeUp, VolumeDown and
		' GroupSelect, so an integer the enumeration does not define also passes.
		' InputFuncAllowsValidityDelay uses the same exclusion list, so change both together if
		' they should stay alike.
		Dim RetVal As Boolean

		Try
			RetVal = False

			If (InputFunction <> DeviceEnums.InputFuncsStnd.NotActive And
				InputFunction <> DeviceEnums.InputFuncsStnd.VolumeUp And
				InputFunction <> DeviceEnums.InputFuncsStnd.VolumeDown And
				InputFunction <> DeviceEnums.InputFuncsStnd.GroupSelect) Then
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ConfigStyle">Config line style</param>
	''' <param name="InputFunction">Input function</param>
	''' <returns>TRUE when input is allowed (Group style with SIP Fwd Req active)</returns>
	Public Shared Function InputFuncAllowsSIPFwdRequest(ByVal ConfigStyle As DeviceEnums.InputConfigStyles, ByVal InputFunction As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' Both parts must hold: the style is anything other than FixedInputs, and the function
			' is one of the four call or page functions. A function value outside those four
			' always gives False, whatever the style.
			If (ConfigStyle <> DeviceEnums.InputConfigStyles.FixedInputs AndAlso
				(InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitchEmerg Or
				InputFunction = DeviceEnums.InputFuncsStnd.CallSwitch904 Or
				InputFunction = DeviceEnums.InputFuncsStnd.PushToPage)) Then

				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="InputFunction">Input function</param>
	''' <returns>TRUE when input is allowed for Strobed handling</returns>
	Public Shared Function InputFuncAllowsStrobeGroup(ByVal InputFunction As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' Only the three strobe functions qualify; every other value, defined or not, returns
			' False.
			If (InputFunction = DeviceEnums.InputFuncsStnd.PushToStrobe Or
				InputFunction = DeviceEnums.InputFuncsStnd.ToggleStrobe Or
				InputFunction = DeviceEnums.InputFuncsStnd.StrobeTimer) Then
				RetVal = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="InputFunction">Input function</param>
	''' <returns>TRUE when input is allowed for Supervised check</returns>
	Public Shared Function InputFuncAllowsSupervise(ByVal InputFunction As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' This is a deny-list check. Any value other than NotActive allows supervision,
			' including integers the enumeration does not define.
			If (InputFunction <> DeviceEnums.InputFuncsStnd.NotActive) Then
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Check for function that allows validity delay (zero not allowed)</summary>
	''' <param name="InputFunction">Input function</param>
	Public Shared Function InputFuncAllowsValidityDelay(ByVal InputFunction As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' Same exclusion list as InputFuncAllowsIgnoreBoot; all other values, defined or not,
			' allow a validity delay.
			If (InputFunction <> DeviceEnums.InputFuncsStnd.NotActive And
				InputFunction <> DeviceEnums.InputFuncsStnd.VolumeUp And
				InputFunction <> DeviceEnums.InputFuncsStnd.VolumeDown And
				InputFunction <> DeviceEnums.InputFuncsStnd.GroupSelect) Then
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Check for Polycom group code for display/translation</summary>
	''' <param name="DialCode">Dialed character from keypad (1-9 only) of the group code</param>
	''' <param name="CodeLength">Specified length of the group code</param>
	''' <returns>True if value is a Polycom character entry</returns>
	Public Shared Function IsPolycomGroup(ByVal DialCode As String, ByVal CodeLength As Integer) As Boolean
		Dim RetVal As Boolean
		Dim GrpEnt As Long

		Try
			RetVal = False

			' A code is accepted only when it has exactly CodeLength characters, all digits, and
			' its number minus 25 falls in 1 to 25, that is, the number is 26 to 50. Leading zeros
			' count toward the length: "26" with length 2 and "0026" with length 4 both pass,
			' while "51" gives 26 and fails. Capping the length at 11 digits keeps CLng well
			' inside the Long range.
			If (CodeLength >= 1 And CodeLength <= 11) Then
				If (Not String.IsNullOrWhiteSpace(DialCode)) Then
					If (DialCode.Length = CodeLength) Then
						' The \A and \z anchors reject signs, spaces, a trailing newline and any
						' other non-digit, so CLng only ever receives a plain digit string.
						If (New System.Text.RegularExpressions.Regex("\A[0-9]+\z").Match(DialCode).Success = True) Then
							GrpEnt = CLng(DialCode)
							GrpEnt = (GrpEnt - 25&)
							If (GrpEnt >= 1& And GrpEnt <= 25&) Then
								RetVal = True
							End If
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
		End Try

		Return RetVal

	End Function
	''' <summary>Check to identify Sample Devices in the Inventory Dictionary</summary>
	''' <param name="MacNum">Mac address from Inventory</param>
	''' <returns>TRUE if device is a sample device (MAC address starts with FF-FF-FF)</returns>
	Public Shared Function IsSampleDevice(ByVal MacNum As String) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' InStr returns 1 only when the text starts with FF-FF-FF; the same text found later
			' gives a larger position and so False. Upper-casing both sides makes the prefix match
			' case-insensitive.
			If (InStr(UCase(MacNum), UCase("FF-FF-FF")) = 1) Then
				RetVal = True
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try

	End Function
	''' <summary>Given a Polycom GMT value, determine what the offset between GMT and local time</summary>
	''' <param name="VIPTimeZone">Device Time Zone</param>
	''' <returns>Offset for time zone or 0 if defaulted (Zone 0 is EST...and is allowed by the device page)</returns>
	Public Shared Function MapVIPTimeZoneToOffset(ByVal VIPTimeZone As Integer) As Integer
		Dim RetVal As Integer

		Try
			RetVal = 0

			' Only zones 0 to 3 are mapped. Zone 0 maps to -5, so a result of 0 always means the
			' zone was not recognised, never GMT.
			Select Case VIPTimeZone
				Case DeviceConstants.TZ_EASTERN_VAL			 'GMT-5 EST
					RetVal = DeviceConstants.TZ_EASTERN_OFF
				Case DeviceConstants.TZ_CENTRAL_VAL			 'GMT-6 CST
					RetVal = DeviceConstants.TZ_CENTRAL_OFF
				Case DeviceConstants.TZ_MOUNTAIN_VAL			 'GMT-7 MST
					RetVal = DeviceConstants.TZ_MOUNTAIN_OFF
				Case DeviceConstants.TZ_PACIFIC_VAL			 'GMT-8 PST
					RetVal = DeviceConstants.TZ_PACIFIC_OFF
				Case Else

			End Select
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Function to resolve changes in device types</summary>
	''' <param name="DevType">Reported Device Type</param>
	''' <returns>Corrected Device Type if needed</returns>
	Public Shared Function TranslateDeviceType(ByVal DevType As Integer, ByVal VersMajor As Integer, ByVal VersMinor As Integer, ByVal VersBuild As Integer) As Integer
		' Only VersMajor affects the result; VersMinor and VersBuild are accepted but never read.
		Dim RetVal As Integer

		Try
			RetVal = DevType
			' A DevTieLine reporting major version 6 or later is treated as DevTBGateway. For
			' example, major 6 converts while major 5 keeps DevTieLine. Every other type is
			' returned unchanged.
			If (DevType = DeviceEnums.DeviceTypes.DevTieLine AndAlso VersMajor >= 6) Then
				RetVal = DeviceEnums.DeviceTypes.DevTBGateway
			End If

		Catch ex As Exception
		End Try

		Return RetVal
	End Function
	''' <summary>Function to convert a reported octet to an accepted value</summary>
	''' <returns>Reported or Translated value at the end of all checks</returns>
	Public Shared Function TranslateDSCP(ByVal Value As Integer) As Integer
		' Order of checks: a value already defined in DSCP_Bytes is returned as is. Otherwise
		' IP_Precedence is tried before DSCP_Vals, so a number defined in both enumerations is
		' multiplied by 32, not 4.
		Dim RetVal As Integer

		Try
			RetVal = Value			' Assume no translate
			' First check if reported value is permitted (full byte?)
			If (System.Enum.IsDefined(GetType(DeviceEnums.DSCP_Bytes), Value) = False) Then
				' Multiplying by &H20 moves a 3-bit precedence to the top of the byte, so 5
				' becomes 160. Multiplying by &H4 moves a 6-bit code point up two bits, so 46
				' becomes 184. The product is kept only if DSCP_Bytes defines it; otherwise the
				' original value is returned.
				Dim Xlate As Integer

				' Not defined.  Check for other items
				If (System.Enum.IsDefined(GetType(DeviceEnums.IP_Precedence), Value) = True) Then
					' high order 3 bits (5 bits shifted)
					Xlate = (Value * &H20)
				ElseIf (System.Enum.IsDefined(GetType(DeviceEnums.DSCP_Vals), Value) = True) Then
					' high order 6 bits (Shifted 2 Bits)
					Xlate = (Value * &H4)
				Else
					' No conversion possible
					Xlate = Value
				End If

				' Now, check if the value is acceptable
				If (System.Enum.IsDefined(GetType(DeviceEnums.DSCP_Bytes), Xlate) = True) Then
					' keep translated value
					RetVal = Xlate
				End If
			End If

		Catch ex As Exception
			' Enum.IsDefined throws when an enumeration's underlying type does not match Integer.
			' In that case the input value is returned unchanged.
			RetVal = Value
		End Try

		Return RetVal
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="VerifyType">Check if verify type would act only on a single device selected</param>
	Public Shared Function VerifyAllowsSingleSelect(ByVal VerifyType As DeviceEnums.VerifyTypes) As Boolean
		' Only the listed verify types act on a single selection. Any other VerifyTypes member
		' returns False until a case is added here.
		Dim RetVal As Boolean

		Try
			RetVal = False

			Select Case VerifyType
				Case DeviceEnums.VerifyTypes.UpdateSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.ResetSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.AssignIPSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.VerifySelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.DetectSerial
					RetVal = True
				Case DeviceEnums.VerifyTypes.FirmwareSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.UploadSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.TimeAdjust
					RetVal = True
				Case DeviceEnums.VerifyTypes.CertManage
					RetVal = True
				Case DeviceEnums.VerifyTypes.ShutdownDevice
					RetVal = True
				Case DeviceEnums.VerifyTypes.TimeZoneAdjust
					RetVal = True
				Case DeviceEnums.VerifyTypes.VolumeAdjustSelected
					RetVal = True
				Case DeviceEnums.VerifyTypes.ChannelPaging
					RetVal = True
				Case DeviceEnums.VerifyTypes.CSR_Selected
					RetVal = True
				Case Else

			End Select
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
#Region "State Checks"
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsAssignIP(ByVal ScanState As Integer) As Boolean
		' This is an allow-list check: only StateLoaded, StateGotFiles and StateIPConflict permit
		' assigning an IP. Because the parameter is an Integer, values outside ScanStates return
		' False.
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded Or
				ScanState = DeviceEnums.ScanStates.StateGotFiles Or
				ScanState = DeviceEnums.ScanStates.StateIPConflict) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsBoxListRec(ByVal ScanState As Integer) As Boolean
		' Unlike most checks here, this is a deny list. StateUnknown, StateRescan and
		' StateScanFound block it, and every other integer, including undefined states, allows it.
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateUnknown Or
				ScanState = DeviceEnums.ScanStates.StateRescan Or
				ScanState = DeviceEnums.ScanStates.StateScanFound) Then

				RetVal = False
			Else
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsCertManage(ByVal ScanState As Integer) As Boolean
		' Only StateLoaded allows certificate management. Channel paging, serial detection, time,
		' time zone, update and volume checks use the same single-state rule.
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsChangePasswd(ByVal ScanState As Integer) As Boolean
		' StateBadPasswd appears in no other allow list in this region, so a device waiting for
		' a password can still have its password changed.
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateScanFound Or
				ScanState = DeviceEnums.ScanStates.StateGotFiles Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded Or
				ScanState = DeviceEnums.ScanStates.StateBadPasswd) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsChannelPaging(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsClearDNS(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' The states match the firmware check minus StateGotFiles.
			If (ScanState = DeviceEnums.ScanStates.StateScanFound Or
				ScanState = DeviceEnums.ScanStates.StateVersOK Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsDetectSerialCards(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsFirmware(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' These six states match StateAllowsCommandShell; StateAllowsReset adds StateNeedsFirmware
			' to the same set.
			If (ScanState = DeviceEnums.ScanStates.StateScanFound Or
				ScanState = DeviceEnums.ScanStates.StateGotFiles Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded Or
				ScanState = DeviceEnums.ScanStates.StateVersOK) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsGettingFiles(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateVersOK) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <param name="WasRecovered">When TRUE the item was a recovery reboot</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsRecovery(ByVal ScanState As Integer, ByVal WasRecovered As Boolean) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			' StateUnknown and StateRescan always allow recovery, and StateLoaded and StateIPConflict
			' never do, whatever WasRecovered says. Every other state, including undefined values,
			' follows WasRecovered.
			Select Case ScanState
				Case DeviceEnums.ScanStates.StateUnknown
					RetVal = True
				Case DeviceEnums.ScanStates.StateRescan
					RetVal = True
				Case DeviceEnums.ScanStates.StateLoaded
					RetVal = False
				Case DeviceEnums.ScanStates.StateIPConflict
					RetVal = False
				Case Else
					RetVal = WasRecovered
			End Select
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsReplace(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' Unlike reset, StateScanFound and StateLoaded do not allow replacement.
			If (ScanState = DeviceEnums.ScanStates.StateVersOK Or
				ScanState = DeviceEnums.ScanStates.StateNeedsFirmware Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsReset(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateScanFound Or
				ScanState = DeviceEnums.ScanStates.StateGotFiles Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded Or
				ScanState = DeviceEnums.ScanStates.StateVersOK Or
				ScanState = DeviceEnums.ScanStates.StateNeedsFirmware) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsSelectScan(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' This is a deny list: only StateRescan and StateNeedsFirmware block a selective
			' scan, and undefined values are allowed.
			If (ScanState = DeviceEnums.ScanStates.StateRescan Or
				ScanState = DeviceEnums.ScanStates.StateNeedsFirmware) Then
				RetVal = False
			Else
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsCommandShell(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateScanFound Or
				ScanState = DeviceEnums.ScanStates.StateGotFiles Or
				ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded Or
				ScanState = DeviceEnums.ScanStates.StateVersOK) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsTimeAdjust(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsTimeZone(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsUpdate(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsUploadFiles(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' StateScanFound and StateGotFiles are not in this list, although both allow firmware and
			' reset.
			If (ScanState = DeviceEnums.ScanStates.StateFirmOld Or
				ScanState = DeviceEnums.ScanStates.StateToolOld Or
				ScanState = DeviceEnums.ScanStates.StateLoaded) Then

				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	''' <remarks>For the add and delete page selection boxes</remarks>
	Public Shared Function StateAllowsVerification(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			' Only StateRescan blocks verification. That state is blocked by every deny-list
			' check here and is allowed by no allow list except recovery.
			If (ScanState = DeviceEnums.ScanStates.StateRescan) Then
				RetVal = False
			Else
				RetVal = True
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
	''' <summary>Support methods to check allowed functions</summary>
	''' <param name="ScanState">Scan State for device (Initial state parameter is the dialog state)</param>
	''' <returns>True Allows function</returns>
	Public Shared Function StateAllowsVolumeAdjust(ByVal ScanState As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (ScanState = DeviceEnums.ScanStates.StateLoaded) Then
				RetVal = True
			Else
				RetVal = False
			End If
			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal
		End Try
	End Function
#End Region
#End Region
#Region "Event Methods"

#End Region
End Class
