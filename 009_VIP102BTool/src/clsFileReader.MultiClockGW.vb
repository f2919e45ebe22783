#Region " Imports "

Imports System.IO
Imports VB = Microsoft.VisualBasic

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VIP102BTool.FixedStrings

#End Region

Partial Friend Class clsFileReader

#Region " Read details from the 'IO_RelayMisc.cfg' file "

	''' <summary>
	''' The output records are created before the file is checked, so callers receive defaults even
	''' when False is returned for a missing file.
	''' </summary>
	Private Function ReadMultiClockGW(
	  ByRef ReadVals As clsReadVals,
	  ByRef PropsRec As dbClockGateway,
	  ByRef MailRec As dbEmail,
	  ByRef IOCodeRec As dbCodeMisc,
	  ByRef ServerRecs As List(Of dbTimeServer)) As Boolean


		Dim MacNum As String
		Dim DevType As Integer
		Dim FileName As String
		Dim FullPath As String
		Dim FS As StreamReader = Nothing
		Dim strLine As String
		Dim Key As String
		Dim Value As String
		Dim TimeServerDict As Dictionary(Of Integer, dbTimeServer)
		Dim Indexes As List(Of Integer)
		Dim ServerRec As dbTimeServer = Nothing
		Dim iPos As Integer
		Dim bDBRecExists As Boolean
		Dim ServerIndex As Integer			' The index curently being read from the file
		Dim NewKey As String
		Dim NewKeyVal As String
		Dim RecCount As Integer
		Dim TimeServer As Integer 			' the Time Server #

		Try

			' Only a missing file or an exception changes the result to False.
			ReadMultiClockGW = True

			'---------------------------------------------------------------
			' Get all the database records.
			'---------------------------------------------------------------
			MacNum = ReadVals.MacNum
			DevType = ReadVals.DevType

			' The clock/gateway properties
			PropsRec = New dbClockGateway
			InitDefaults(PropsRec)
			PropsRec.MacNum = MacNum

			' The email record
			MailRec = New dbEmail
			InitDefaults(MailRec)
			MailRec.MacNum = MacNum

			' Always one record
			IOCodeRec = New dbCodeMisc(MacNum, 0, 5)

			ServerRecs = New List(Of dbTimeServer)

			'---------------------------------------------------------------
			' Buld up a temporary dictionary of NTP time servers.
			' Use the ServerIndex as the key, because  if it isn't a
			' very low number then we will have serious problems.
			'---------------------------------------------------------------
			TimeServerDict = New Dictionary(Of Integer, dbTimeServer)

			' When time server records already exist for this MacNum, every ntp entry in the file
			' is ignored and ServerRecs is returned empty.
			bDBRecExists = modVIPTool.dbAccess.TimeServers_Exists(MacNum)

			FileName = DataFiles.GetFileName(VoipFiles.ClockGW)
			FullPath = GetFullPath(ReadVals, FileName)

			' If file doen not exist, then return False.
			If Not File.Exists(FullPath) Then
				ReadMultiClockGW = False
			Else

				FS = File.OpenText(FullPath)
				Do While FS.Peek <> -1
					NewKey = ""
					NewKeyVal = ""
					strLine = FS.ReadLine
					If Not String.IsNullOrWhiteSpace(strLine) Then
						iPos = InStr(strLine, "=")
						' A line with no "=" or starting with "=" has no key and is skipped.
						If iPos > 1 Then
							' The key is lower-cased but not trimmed, so a space before "=" stops
							' it matching any case.
							NewKey = LCase(Mid(strLine, 1, iPos - 1))
							' A line ending in "=" or holding only spaces after it leaves the
							' value empty, so the line is skipped and the field keeps its default.
							If iPos < strLine.Length Then NewKeyVal = Trim(Mid(strLine, iPos + 1))
							If Not String.IsNullOrWhiteSpace(NewKeyVal) Then

								Key = NewKey
								Value = NewKeyVal
								Select Case Key

									Case "relaysdialcode"
										IOCodeRec.DialCode = Value

									Case "relaysdesc"
										IOCodeRec.Description = Value

									Case "ntpdaemon_enable"
										PropsRec.NTPDaemon = StringToBool(Value)

									Case "daytimedaemon_enable"
										PropsRec.DaytimeDaemon = StringToBool(Value)

									Case "unitpresencemsg_enable"
										PropsRec.PresenceEnable = StringToBool(Value)

									Case "unitpresencemsg_interval"
										' Val takes the leading numeric part, so "15s" gives 15
										' and text gives 0; a number too large for CInt throws and
										' the function returns False.
										PropsRec.PresenceInterval = CInt(Val(Value))

									Case "digitalclockcorrect_bcd_enable"
										PropsRec.BCDEnable = StringToBool(Value)

									Case "digitalclockinterval_bcd"
										PropsRec.BCDInterval = CInt(Val(Value))

										' RS485
									Case "digitalclockcorrect_rs485_enable"
										PropsRec.RS485Enable = StringToBool(Value)

									Case "digitalclockinterval_rs485"
										PropsRec.RS485Interval = CInt(Val(Value))

									Case "ntp_time_server_enable"
										PropsRec.NTPCorrect = StringToBool(Value)

									Case "ntpdailysynch_hour"
										PropsRec.NTPHour = CInt(Val(Value))

									Case "ntpdailysynch_minutes"
										PropsRec.NTPMinutes = CInt(Val(Value))

									Case "lcd_timeformat"
										PropsRec.LCDTimeFormat = CInt(Val(Value))

									Case "restoremainlcdscreencnt"
										PropsRec.RestoreLCD = CInt(Val(Value))

									Case "useemailssl"
										MailRec.UseSSL = StringToBool(Value)

									Case "emailserverip"
										MailRec.EmailServer = Value

									Case "emailserverport"
										MailRec.EmailPort = CInt(Val(Value))

									Case "emaildest1"
										MailRec.Dest1 = Value

									Case "emaildest2"
										MailRec.Dest2 = Value

									Case "installation"
										MailRec.Installation = Value

									Case "location"
										MailRec.Location = Value

									Case "contactemail"
										MailRec.ContactEmail = Value

									Case "contactphone"
										MailRec.ContactPhone = Value

									Case "contactname"
										MailRec.ContactName = Value

									Case "ntpdailysynchinterval"
										PropsRec.NTPSynchInt = CInt(Val(Value))

									Case "dststartdate"
										PropsRec.DSTStartDate = Value

									Case "dststarttime"
										PropsRec.DSTStartTime = Value

									Case "dstenddate"
										PropsRec.DSTEndDate = Value

									Case "dstendtime"
										PropsRec.DSTEndTime = Value

									Case "dsttimeoffset"
										PropsRec.DSTTimeOffset = CInt(Val(Value))

									Case Else

										' If the DB record already exists, then do not re-load
										If Not bDBRecExists Then
											'----------------------------------------------------
											' Cannot use a 'Select Case' for this because of 
											' the possibility of an Underflow (no digits in the
											' Extension number. The resulting extension number
											' test for a digit would always evaluate as TRUE in
											' that case (silently !!). Very hard to trace error.
											'----------------------------------------------------
											Const BASE_NAME As String = "ntp"
											Dim KeyStr As String = String.Empty

											If Key.StartsWith(BASE_NAME) Then
												If CheckForBaseNameTag(Key, BASE_NAME) Then
													KeyStr = Mid(Key, BASE_NAME.Length + 1)
												End If
											End If

											If IsDigitString(KeyStr) Then
												' ntp01 = <server address>
												TimeServer = CInt(KeyStr)
												' The first entry for an index wins; ntp1 and ntp01
												' both give index 1, so the later one is discarded.
												If Not TimeServerDict.ContainsKey(TimeServer) Then
													ServerRec = New dbTimeServer
													ServerRec.MacNum = MacNum
													ServerRec.ServerID = TimeServer
													ServerRec.ServerAddress = Value
													TimeServerDict.Add(TimeServer, ServerRec)
												End If
											End If
										End If
								End Select

							End If
						End If
					End If
				Loop

				' Setup the sort so that the ServerIDs are in the proper order
				' Only Add maximum of 2 time servers to the return list
				If TimeServerDict.Count > 0 Then
					RecCount = 0
					' Sorted file indexes are renumbered from zero and only the first two are
					' kept, e.g. ntp03, ntp07, ntp12 become ServerIDs 0 and 1, and ntp12 is
					' dropped.
					Indexes = TimeServerDict.Keys.ToList
					Indexes.Sort()
					For Each ServerIndex In Indexes
						If TimeServerDict.TryGetValue(ServerIndex, ServerRec) Then
							ServerRec.ServerID = RecCount
							ServerRecs.Add(ServerRec)
							RecCount += 1
							If RecCount >= 2 Then Exit For
						End If
					Next
				End If


			End If

			Return ReadMultiClockGW

		Catch Ex As Exception
			' The records may be partly filled when an exception ends the read.
			Trace.WriteLine(Ex.ToString)
			Return False
		Finally
			' Closes the reader on both the normal and the exception paths.
			If FS IsNot Nothing Then
				FS.Close()
				FS = Nothing
			End If
		End Try

	End Function

#End Region


End Class
