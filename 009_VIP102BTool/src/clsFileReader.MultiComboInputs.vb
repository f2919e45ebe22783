' Reads input-channel and input settings for one unit from device text files and turns them into
' lists of database records tagged with the unit's MAC number. ReadMultiComboInputs parses a
' sectioned file: "[n]" opens a channel section, "[n-m]" opens an input section, and name=value
' lines fill the record of the open section. Afterwards it adds default records for each channel
' and (channel, input) pair that neither the caller nor the file supplied. ReadMultiInputChannels
' builds one channel record per channel the caller has not loaded, taking its input configuration
' from a chain of sources that ends in device defaults. Both functions return False on an
' unreadable file or an exception, and log the exception with Trace.
Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports System.IO
Imports Nortavio.LogWriters
Imports System.Text.RegularExpressions

Partial Friend Class clsFileReader


	' <summary>
	' Read the ComboInput settings for a group of inputs from a file.
	' </summary>
	' <param name="ReadVals">Parameter values</param>
	' <param name="ChanRecs">Changed channel records</param>
	' <param name="InputRecs">Changed input recs</param>
	' <param name="LoadedChannels">Tells which channels have been loaded already</param>
	' <param name="LoadedInputs">Tells: (channel, input) which inputs have been loaded already</param>
	' <returns>True if successful</returns>
	Private Function ReadMultiComboInputs(ByRef ReadVals As clsReadVals, ByRef ChanRecs As List(Of dbInputChannel), ByRef InputRecs As List(Of dbInput), ByVal LoadedChannels() As Boolean, ByVal LoadedInputs(,) As Boolean) As Boolean

		Const thisMethod As String = "ReadMultiComboInputs"
		Dim NameVals As String
		Dim iPos As Integer
		Dim EqualPos As Integer
		Dim TempStr As String
		Dim RecType As String
		Dim Value As String
		Dim i As Integer
		Dim j As Integer

		Dim MacNum As String
		Dim DevType As Integer
		Dim VersObj As Version
		Dim ChannelsPerBox As Integer
		Dim LastInput As Integer
		Dim InputFunctionDefault As Integer

		Dim sr As StreamReader = Nothing
		Dim Loaded() As Boolean
		Dim inInput(,) As Boolean
		Dim i1 As Integer
		Dim i2 As Integer

		Dim InChannelTag As Boolean
		Dim InInputTag As Boolean

		Dim Chan As dbInputChannel = Nothing
		Dim InputRec As dbInput = Nothing
		Dim DNDPrioritySeen As Boolean
		Dim DNDDurationSeen As Boolean
		Dim DNDNotifySeen As Boolean
		Dim SMProtocolSeen As Boolean
		Dim SMValidateSeen As Boolean

		Try
			' The result is cleared only when the file is missing. The fill-in pass below runs
			' only while it stays True, so a missing file returns False with both lists empty.
			ReadMultiComboInputs = True		  ' Assume success
			MacNum = ReadVals.MacNum
			DevType = ReadVals.DevType
			VersObj = ReadVals.VersObj
			ChannelsPerBox = ReadVals.Channels

			ChanRecs = New List(Of dbInputChannel)
			InputRecs = New List(Of dbInput)

			' This default function goes into every new input record, both those read from the
			' file and those added by the fill-in pass.
			InputFunctionDefault = DEVINFO(DevType).InputFuncDefault

			' The pattern must match the whole trimmed tag body. For example, "3-12" gives
			' baseindex 3 and inputnum 12, while "3-12a" or "3-" fails and the section is ignored.
			Dim regMatch As Match
			' One regex check: this checks the tag part [#-#]
			Dim regGroup As Regex = New Regex("\A(?<baseindex>\d+)-(?<inputnum>\d+)\z")

			' Open the file to read.
			NameVals = DataFiles.GetFileName(DeviceEnums.VoipFiles.ComboInputs)
			NameVals = GetFullPath(ReadVals, NameVals)
			If Not File.Exists(NameVals) Then
				ReadMultiComboInputs = False
				Exit Try
			End If

			InChannelTag = False
			InInputTag = False
			' These are working copies of the caller's flags. Entries the caller already loaded
			' are skipped, and the caller's Boolean arrays stay unchanged because Clone gives an
			' independent array.
			Loaded = LoadedChannels.Clone()
			inInput = LoadedInputs.Clone()

			sr = File.OpenText(NameVals)
			While sr.Peek <> -1

				RecType = ""
				Value = ""
				TempStr = sr.ReadLine()
				TempStr = Trim(TempStr)
				' Blank lines are skipped without closing the current section.
				If String.IsNullOrWhiteSpace(TempStr) Then Continue While

				' Any bracketed line closes the open section first. After a tag that is malformed,
				' out of range or already loaded, the following name=value lines are ignored until
				' the next valid tag.
				If TempStr.StartsWith("[") Then		' A tag
					' New unit
					InChannelTag = False
					InInputTag = False
					Chan = Nothing
					InputRec = Nothing

					' InStr is 1-based, so iPos > 2 needs at least one character between the
					' brackets. For example, "[12]" gives iPos 4 and Mid(TempStr, 2, 2) = "12".
					' "[]" gives 2 and a missing "]" gives 0, and both are ignored.
					iPos = InStr(TempStr, "]")
					If iPos > 2 Then
						RecType = Trim(Mid(TempStr, 2, iPos - 2))
						If AllDigits(RecType) Then

							' Channel tag found
							j = CType(RecType, Integer)
							' Out-of-range channels and channels already marked loaded are
							' skipped. The mark is set below, so when a tag is repeated only its
							' first section is used.
							If j < 0 Or j > Loaded.GetUpperBound(0) Then Continue While
							If Loaded(j) Then Continue While

							InChannelTag = True
							Chan = New dbInputChannel()
							' The record is added to the list at once with default values. Later
							' name=value lines change this same object in place.
							Call InitDefaults(Chan, j, ChannelsPerBox)
							Chan.MacNum = MacNum
							ChanRecs.Add(Chan)
							Loaded(j) = True
						Else
							regMatch = regGroup.Match(RecType)
							If regMatch.Success Then

								i1 = CType(regMatch.Groups("baseindex").Value, Integer)
								i2 = CType(regMatch.Groups("inputnum").Value, Integer)

								' Both numbers must fall inside the bounds of the loaded-inputs
								' array, or the section is ignored.
								If i1 < 0 Or i1 > inInput.GetUpperBound(0) Then Continue While
								If i2 < 0 Or i2 > inInput.GetUpperBound(1) Then Continue While
								If inInput(i1, i2) Then Continue While

								' Good channel-input number
								InInputTag = True
								InputRec = New dbInput()
								Call InitDefaults(InputRec, InputFunctionDefault)
								InputRec.MacNum = MacNum

								InputRec.BaseIndex = i1
								InputRec.InputNum = i2
								' An input's Channel is always set equal to its BaseIndex.
								InputRec.Channel = i1
								InputRecs.Add(InputRec)
								inInput(i1, i2) = True

								' These flags record which DND and SiteManager fields this section
								' set itself, so the defaults applied below do not overwrite them.
								DNDPrioritySeen = False
								DNDDurationSeen = False
								DNDNotifySeen = False
								SMProtocolSeen = False
								SMValidateSeen = False

							End If
						End If
					End If
				ElseIf InChannelTag Or InInputTag Then

					' A name must come before the "=". For example, "Led=3" gives iPos 4, name
					' "led" and value "3". Names are compared in lower case, while values keep
					' their case.
					iPos = InStr(TempStr, "=")
					If iPos > 1 Then
						' might be a valid line
						RecType = LCase(Trim(Mid(TempStr, 1, iPos - 1)))
						' When "=" is the last character, Value stays empty and the next check
						' skips the line. An empty value therefore never clears a field.
						If iPos < Len(TempStr) Then Value = Trim(Mid(TempStr, iPos + 1))

						If String.IsNullOrWhiteSpace(Value) Then Continue While		  ' Don't do nothing

						If InChannelTag And Chan IsNot Nothing Then
							' Got channel param tag
							Select Case RecType
								Case "channel"
									' IsDigitString guards the CType, so a non-numeric value
									' leaves the default in place instead of throwing.
									If IsDigitString(Value) Then Chan.Channel = CType(Value, Integer)
								Case "inputconfig"
									If IsDigitString(Value) Then Chan.InputConfig = CType(Value, Integer)
								Case "supervision"
									Chan.Supervised = StringToBool(Value)
								Case "suplogmsg"
									Chan.SupLogMsg = Value
								Case "suprptinterval"
									If IsDigitString(Value) Then Chan.SupRptInterval = CType(Value, Integer)
								Case "supextdialcode"
									Chan.SupExtDialCode = Value
							End Select

						ElseIf InInputTag And InputRec IsNot Nothing Then
							' Got something for input
							Select Case RecType	    ' item name	=  item value
								' This list corresponds to the Input class spread over several sections
								Case "type" : InputRec.InputType = CInt(Val(Value))
								' Val reads only the leading numeric part and gives 0 for
								' non-numeric text, so numeric input fields never throw. For
								' example, "12abc" gives 12 and "abc" gives 0.
								Case "function" : InputRec.InputFunction = CInt(Val(Value))
								Case "vauto" : InputRec.ValAuto = Value
								Case "vsec" : InputRec.ValSec = Value
								Case "sauto" : InputRec.SIPAuto = Value
								Case "ssec" : InputRec.SIPSec = Value
								Case "led" : InputRec.Led = CInt(Val(Value))
								Case "toolflag" : InputRec.ToolFlag = CInt(Val(Value))
								Case "destcode" : InputRec.DestCode = Value
								Case "syslogmsg" : InputRec.SyslogMsg = Value
								Case "ldmsg" : InputRec.LockMsg = Value
								Case "strobegroup" : InputRec.StrobeGroup = Value
								Case "strobeduration" : InputRec.StrobeDuration = CInt(Val(Value))
								Case "allowcancel" : InputRec.AllowCancel = StringToBool(Value)
								Case "sipfwdrequest" : InputRec.SIPFwdRequest = Value
								Case "swvaliditydelay" : InputRec.ValidityDelay = CInt(Val(Value))
								Case "ignorebootinput" : InputRec.IgnoreBoot = StringToBool(Value)
								' Setting the Seen flag here stops the DoNotDisturb defaults below
								' from replacing this value.
								Case "dndprioritythreshold" : InputRec.DNDPriority = CInt(Val(Value)) : DNDPrioritySeen = True
								Case "dndtimedduration" : InputRec.DNDDuration = CInt(Val(Value)) : DNDDurationSeen = True
								Case "dndactivenotification" : InputRec.DNDNotify = CInt(Val(Value)) : DNDNotifySeen = True
								Case "smaddress" : InputRec.SMAddress = Value
								Case "smapitoken" : InputRec.SMToken = Value
								Case "smplaylistname" : InputRec.SMPlaylist = Value
								Case "smprotocol"
									If IsDigitString(Value) Then
										InputRec.SMProtocol = CInt(Val(Value))
										SMProtocolSeen = True
									End If
								Case "smvalidate" : InputRec.SMValidate = StringToBool(Value) : SMValidateSeen = True
							End Select

							' This check runs after every name=value line, so DND defaults appear
							' as soon as the function is DoNotDisturb, whether the "function" line
							' comes before or after the DND lines. For example, "function" set to
							' DoNotDisturb first gives duration 30; a later "dndtimedduration=60"
							' then assigns 60 directly.
							If InputRec.InputFunction = DeviceEnums.InputFuncsStnd.DoNotDisturb Then
								If Not DNDPrioritySeen Then InputRec.DNDPriority = 5 : DNDPrioritySeen = True
								If Not DNDDurationSeen Then InputRec.DNDDuration = 30 : DNDDurationSeen = True
								If Not DNDNotifySeen Then InputRec.DNDNotify = 0 : DNDNotifySeen = True
							End If

							' SMProtocol is taken only from a digit string. Otherwise it defaults
							' to 0 once the function is SiteManager.
							If InputRec.InputFunction = DeviceEnums.InputFuncsStnd.SiteManager Then
								' This uses the same Seen-flag scheme as the DND defaults: a
								' default is written once, and an explicit line read later still
								' overwrites it.
								If Not SMProtocolSeen Then InputRec.SMProtocol = 0 : SMProtocolSeen = True
								If Not SMValidateSeen Then InputRec.SMValidate = False : SMValidateSeen = True
							End If

						End If
					End If
				End If
			End While

			' Records added here come after those read from the file, in index order.
			If ReadMultiComboInputs Then
				' Go through loaded values and look for values not loaded
				For i = 0 To Loaded.GetUpperBound(0)
					' Each channel not loaded by the caller or by the file gets a record with only
					' default values.
					If Not Loaded(i) Then
						' Build record with default values
						Chan = New dbInputChannel()
						Call InitDefaults(Chan, i, ChannelsPerBox)
						Chan.MacNum = MacNum
						ChanRecs.Add(Chan)
						Loaded(i) = True
					End If
				Next

				' Inputs are filled row by row. With upper bounds (1, 2) the order is (0,0),
				' (0,1), (0,2), (1,0) and so on, and each new record has Channel = BaseIndex = i.
				LastInput = inInput.GetUpperBound(1)
				For i = 0 To inInput.GetUpperBound(0)
					For j = 0 To LastInput
						If Not inInput(i, j) Then
							InputRec = New dbInput()
							Call InitDefaults(InputRec, InputFunctionDefault)
							InputRec.MacNum = MacNum
							InputRec.BaseIndex = i
							InputRec.InputNum = j
							InputRec.Channel = i
							InputRecs.Add(InputRec)
							inInput(i, j) = True
						End If
					Next
				Next
			End If

			Return ReadMultiComboInputs

		Catch ex As Exception
			' The exception is logged and False is returned, but the lists can still hold the
			' records read up to that point.
			Trace.WriteLine(ex.ToString())
			Return False
		Finally
			' This runs on every path, including Exit Try and exceptions, so the reader is always
			' closed.
			If sr IsNot Nothing Then
				sr.Close()
				sr = Nothing
			End If
		End Try
	End Function

	' <summary>
	' Read the MultiInput settings for VIP-128-IP IO units.  These are the 128 inputs that
	' use the InputSupervision..., etc. flags.
	' </summary>
	' <param name="ReadVals">Various values passed to this method</param>
	' <param name="ChanRecs">Updated channel database records</param>
	' <param name="LoadedChannels">One entry per channel, which will tell which of the</param>
	' <returns>True if successful</returns>
	Private Function ReadMultiInputChannels(ByRef ReadVals As clsReadVals, ByRef ChanRecs As List(Of dbInputChannel), ByVal LoadedChannels() As Boolean) As Boolean

		Const thisMethod As String = "ReadMultiInputChannels"
		Dim NameVals As String
		Dim OldStyleValues As String = ""	  ' File values using old style names
		Dim OldStyle2Values As String = ""	 ' File values for a specific input number
		Dim oneField As String
		Dim MacNum As String
		Dim DevType As Integer
		Dim VersObj As Version
		Dim FeatSet As FeatureSet
		Dim InputsPerChannel As Integer
		Dim ChannelsPerBox As Integer
		Dim nBox As Integer
		Dim Ndx As Integer
		Dim NumChannels As Integer
		Dim inputFileName As String
		Dim OutNum As Integer

		Dim TagName As String
		Dim dbName As String
		Dim FoundIt As Boolean
		Dim HaveVal As Boolean
		Dim CountdownInput As Boolean
		Dim AltInputConfig As Boolean
		Dim CIC As DeviceEnums.InputConfigStyles
		Dim IsCDMain As Boolean
		Dim PropRec As dbProperties = Nothing
		Dim CanInitialize As Boolean
		Dim BoxRec As dbBox = Nothing
		Dim Chan As dbInputChannel

		Try
			' ChanRecs is created before the early exits, so exiting for no channels or for a
			' combo-config device returns True with an empty list.
			ReadMultiInputChannels = True
			MacNum = ReadVals.MacNum
			DevType = ReadVals.DevType
			VersObj = ReadVals.VersObj
			FeatSet = ReadVals.FeatSet
			InputsPerChannel = ReadVals.Inputs		 ' # of back-end inputs
			ChannelsPerBox = ReadVals.Channels		 ' #of back-end channels
			' This is an upper bound, not a count: the loop below covers channels 0 to NumChannels
			' inclusive.
			NumChannels = LoadedChannels.GetUpperBound(0)		'  # of front-end channels

			ChanRecs = New List(Of dbInputChannel)()

			If NumChannels < 0 Then Exit Try	 ' Should never happen!
			' Devices with combined input configuration get no records from this function.
			If DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, VersObj) Then Exit Try ' For this device, each channel is combined inputs

			' If we are looking at a multi-input unit, we can figure out input config
			' settings quickly if the unit's input config is fixed.  This variable will
			' tell us that
			CIC = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)
			' When this is set, deriving the configuration from a toolflag or a device default
			' also sets ReadVals.NeedsUpdate, except for sample devices.
			AltInputConfig = DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, VersObj)

			' Countdown handling is active only when the device's input-config types include 6 and
			' the feature holds. Each channel then asks InputChannelAllowsCountdown whether it is
			' forced to configuration 6.
			If DeviceInfo.GetInputConfigTypes(CType(DevType, DeviceEnums.DeviceTypes)).Contains(6) _
			  AndAlso DEVINFO(DevType).SignCD_Main.HasFeature(FeatSet, VersObj) Then IsCDMain = True

			' Get data from the database for this box
			If Not dbAccess.Properties_GetItem(PropRec, MacNum) Then
				' A failed lookup is treated as having no properties record, so the step that uses
				' the properties record is skipped.
				PropRec = Nothing
			End If

			' CanInitialize stays False unless neither MissingOnly nor UseDefaults is set and the
			' box record is found; in that case it takes WasEverUpdated.
			If Not ReadVals.MissingOnly And Not ReadVals.UseDefaults AndAlso dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
				CanInitialize = BoxRec.WasEverUpdated
			End If

			' First the input configuration
			NameVals = DataFiles.GetFileName(DeviceEnums.VoipFiles.System)
			NameVals = GetFullPath(ReadVals, NameVals)
			' The whole system file is read once into OldStyleValues and searched by name for each
			' channel.
			If Not ReadCompleteFile(NameVals, OldStyleValues) Then
				ReadMultiInputChannels = False
				Exit Try
			End If

			' Does this unit have any configurable input channels
			For i As Integer = 0 To NumChannels
				' Channels the caller already loaded get no record from here.
				If Not LoadedChannels(i) Then

					' The first channel uses unnumbered names and the others use i + 1. Channel 0
					' reads "inputconfiguration", channel 1 reads "inputconfiguration2" and
					' channel 2 reads "inputconfiguration3".
					If i = 0 Then
						TagName = String.Empty	  ' No number for first channel
					Else
						TagName = CType((i + 1), String)
					End If

					Chan = New dbInputChannel()
					Call InitDefaults(Chan, i, ChannelsPerBox)
					Chan.MacNum = MacNum

					If IsCDMain Then CountdownInput = DeviceInfo.InputChannelAllowsCountdown(i)

					' Any ReadVals.InputConfig other than 254 is used directly, with countdown
					' channels forced to 6. Only 254 starts the lookup chain below.
					If ReadVals.InputConfig <> 254 Then
						If CountdownInput Then
							Chan.InputConfig = 6
						Else
							Chan.InputConfig = ReadVals.InputConfig
						End If

					Else
						' The sources are tried in order: system file, properties record, toolflag
						' of the first input file, device default. Each later step runs only while
						' InputConfig is still &HFF and nothing has been found.
						FoundIt = False
						oneField = "inputconfiguration" & TagName
						dbName = GetItemValue(OldStyleValues, oneField, HaveVal)
						If HaveVal AndAlso Not String.IsNullOrWhiteSpace(dbName) AndAlso AllDigits(dbName) Then
							Chan.InputConfig = CType(Val(dbName), Integer)
							FoundIt = True
						End If

						' The properties record is used only when the configuration style is 1 and
						' its own value is not 254.
						If Chan.InputConfig = &HFF And Not FoundIt And Not CountdownInput Then
							If CIC = 1 And PropRec IsNot Nothing Then
								If PropRec.InputConfig <> 254 Then
									Chan.InputConfig = PropRec.InputConfig
									FoundIt = True
								End If

							End If
						End If

						If Chan.InputConfig = &HFF And Not FoundIt And Not CountdownInput Then
							' Still don't know see if its in toolflag...
							If Not ReadVals.MissingOnly And Not ReadVals.UseDefaults Then
								OldStyle2Values = String.Empty
								' The channel's first input is numbered from 1. For example,
								' channel 2 with 8 inputs per channel reads input file 17.
								OutNum = (i * InputsPerChannel) + 1		 ' Get flags from first bank input of this channel
								inputFileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.Input)
								inputFileName = GetFullPath(ReadVals, String.Format(inputFileName, OutNum))
								If File.Exists(inputFileName) Then
									' A failed read sets the result to False, but the loop goes on
									' and this channel is still added, with a default
									' configuration.
									If Not ReadCompleteFile(inputFileName, OldStyle2Values) Then
										ReadMultiInputChannels = False
									Else
										dbName = GetItemValue(OldStyle2Values, "toolflag", HaveVal)
										If HaveVal AndAlso Not String.IsNullOrWhiteSpace(dbName) AndAlso AllDigits(dbName) Then
											Chan.InputConfig = CType(Val(dbName), Integer)
											' A toolflag of 255 counts as found only when
											' CanInitialize is True; otherwise the default below
											' replaces it.
											If Chan.InputConfig <> 255 Then
												FoundIt = True
											ElseIf CanInitialize Then
												FoundIt = True
											End If

											If (FoundIt) Then
												If AltInputConfig AndAlso Not DeviceInfo.IsSampleDevice(MacNum) Then
													ReadVals.NeedsUpdate = True
												End If
											End If
										End If
									End If
								End If
							End If
						End If

						' Countdown channels get 6. Other channels get the device default,
						' computed with InputsPerChannel when CanInitialize is True and with 1
						' otherwise.
						If Chan.InputConfig = &HFF And Not FoundIt Then
							If CountdownInput Then
								Chan.InputConfig = 6
							Else
								If CanInitialize Then
									Chan.InputConfig = DeviceInfo.GetDefaultInputConfig(CType(DevType, DeviceEnums.DeviceTypes), InputsPerChannel)
								Else
									Chan.InputConfig = DeviceInfo.GetDefaultInputConfig(CType(DevType, DeviceEnums.DeviceTypes), 1)
								End If
							End If

							If AltInputConfig AndAlso Not DeviceInfo.IsSampleDevice(MacNum) Then
								ReadVals.NeedsUpdate = True
							End If
						End If
					End If

					' Supervision fields are read from the system file for every added channel,
					' whatever path set the configuration. Missing or blank values keep the
					' defaults.
					oneField = "inputsupervision" & TagName
					dbName = GetItemValue(OldStyleValues, oneField, HaveVal)
					If HaveVal And Not String.IsNullOrWhiteSpace(dbName) Then Chan.Supervised = StringToBool(dbName)

					oneField = "inputsuplogmsg" & TagName
					dbName = GetItemValue(OldStyleValues, oneField, HaveVal)
					If HaveVal And Not String.IsNullOrWhiteSpace(dbName) Then Chan.SupLogMsg = dbName

					oneField = "inputsuprptinterval" & TagName
					dbName = GetItemValue(OldStyleValues, oneField, HaveVal)
					If HaveVal And Not String.IsNullOrWhiteSpace(dbName) Then
						' IsDigitString guards the CInt, so a non-numeric interval keeps its
						' default.
						If IsDigitString(dbName) Then Chan.SupRptInterval = CInt(dbName)
					End If

					oneField = "inputsupextdialcode" & TagName
					dbName = GetItemValue(OldStyleValues, oneField, HaveVal)
					If HaveVal And Not String.IsNullOrWhiteSpace(dbName) Then Chan.SupExtDialCode = dbName

					' Add record to the list
					ChanRecs.Add(Chan)
				End If
			Next

		Catch ex As Exception
			' ChanRecs keeps any records added before the exception, even though False is
			' returned.
			ReadMultiInputChannels = False
			Trace.WriteLine(ex.ToString())
		End Try

	End Function

End Class
