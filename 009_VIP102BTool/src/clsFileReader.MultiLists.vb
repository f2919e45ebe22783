' Reads one board's flat configuration files into typed record lists, with one function per file
' kind. Each reader gets the file name from DataFiles.GetFileName, resolves it against ReadVals
' with GetFullPath, and replaces its ByRef output list with a new empty list before reading, so
' the caller never sees stale records. Each line is then checked for field count, non-empty keys
' and numeric ranges, and only lines that pass become records. Exceptions are written with
' Trace.WriteLine and turn the result False, but records added before the failure stay in the
' list. When the file is missing, the code list, lockdown, ExtSuperList, Nortel map and group DTMF
' readers return True with an empty list, while the time zone, group member, box list and Nortel
' readers return False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

	'**************************************************************************************
	'** Function Name	:	ReadMultiGroupDTMF
	'**
	'** Purpose		    :   Reads the multi-board auto DTMF and auto SIP files into the temp database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      DTMFRecs - Records array.
	'**                      HasAutoDTMF - Read the auto DTMF file.
	'**                      HasAutoSIP - Read the auto SIP file.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiGroupDTMF(ByRef ReadVals As clsReadVals, _
		                                ByRef DTMFRecs As List(Of dbGroupDTMF), _
										ByVal HasAutoDTMF As Boolean, _
										ByVal HasAutoSIP As Boolean) As Boolean

		Dim InStr2 As StreamReader
		Dim FileName As String
		Dim RecStr As String
		Dim tst As String
		Dim TestCtr As Integer
		Dim TestNum As Integer
		' DTMFChan is the zero-based channel that entry lines currently belong to, or -1 while
		' entry lines must be skipped. DTMFIndex is the highest channel accepted so far in the
		' current file, so channel headers only take effect in ascending order.
		Dim DTMFChan As Integer
		Dim DTMFIndex As Integer
        Dim Key As String
        Dim NextChan As String
        Dim ItemDTMF As String
        Dim EqualPos As Integer

        Try
            ' Only an exception turns this False. An unnamed or missing file is just skipped, so
            ' when neither file exists the result is True and DTMFRecs is empty.
            ReadMultiGroupDTMF = True
            DTMFRecs = New List(Of dbGroupDTMF)
            Dim DTMFRec As dbGroupDTMF

            'Need this to see if a dtmf entry has already been added for this channel.
            Dim DTMFSet As HashSet(Of String) = New HashSet(Of String) 'key is input num.
            ' Keyed by "channel;group" and kept across both passes. This lets the SIP pass find
            ' the record built by the DTMF pass and fill in its AutoSIP, rather than adding a
            ' second record for the same channel and group.
            Dim DTMFDict As Dictionary(Of String, dbGroupDTMF) = New Dictionary(Of String, dbGroupDTMF)

            Dim ChanItemStr As String = "[Channel"
            Dim BoardNum As String = ReadVals.MacNum
            Dim BoardChans As Integer = ReadVals.Channels

            ' With zero channels, or with both flags off, no file is opened and the empty list is
            ' returned with True.
            If BoardChans > 0 And (HasAutoDTMF Or HasAutoSIP) Then 'and have at least one channel
                'open each file using a streamreader
                For TestNum = 1 To 2
                    ' Pass 1 reads the auto DTMF file and pass 2 reads the auto SIP file. FileName
                    ' stays empty when that pass's flag is off, which skips the pass.
                    FileName = String.Empty
                    If TestNum = 1 Then
                        If HasAutoDTMF Then
                            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.GroupDTMF)
                        End If
                    ElseIf HasAutoSIP Then
                        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.SIPGroupDTMF)
                    End If
                    If Not String.IsNullOrWhiteSpace(FileName) Then
                        FileName = GetFullPath(ReadVals, FileName)
                        If System.IO.File.Exists(FileName) Then
                            ' Channel tracking restarts for each file, so the SIP file may list
                            ' channels from the lowest number again after the DTMF file.
                            DTMFChan = -1
                            DTMFIndex = -1
                            ' An error in one file is logged and makes the result False, but the
                            ' For loop still goes on to the other file.
                            Try
                                InStr2 = IO.File.OpenText(FileName)
                                DTMFSet.Clear() 'reset it for this file

                                ' Peek returns -1 only at end of stream, so every line, including
                                ' the last one, is read.
                                Do While InStr2.Peek <> -1
                                    RecStr = InStr2.ReadLine()
                                    If Not String.IsNullOrWhiteSpace(RecStr) Then
                                        ''Operate on a non-null string
                                        If InStr(RecStr, ChanItemStr) = 1 Then
                                            'we have a channel dtmf
                                            'Get the channum
                                            DTMFChan = -1
                                            DTMFSet.Clear() 'reset it for this channel
                                            ' Worked example: "[Channel 3]" gives " 3]" after the
                                            ' prefix. Trimming gives "3]", dropping the bracket
                                            ' gives "3", and Val yields 3, so TestCtr is 2.
                                            ' "[Channel]" reduces to "" and Val gives 0, so
                                            ' TestCtr is -1 and the header is rejected.
                                            If Len(RecStr) > Len(ChanItemStr) Then
                                                tst = Trim$(Mid$(RecStr, Len(ChanItemStr) + 1))
                                                If Microsoft.VisualBasic.Right(tst, 1) = "]" Then
                                                    If Len(tst) = 1 Then
                                                        tst = ""
                                                    Else
                                                        tst = Mid$(tst, 1, Len(tst) - 1)
                                                    End If
                                                End If
                                                ' Val reads only the leading number and returns 0
                                                ' for text that does not start with a digit. Such a
                                                ' header therefore gives -1 and leaves DTMFChan at
                                                ' -1.
                                                TestCtr = Val(tst) - 1
                                                If TestCtr >= 0 Then
                                                    ' A header is accepted only when its number is from
                                                    ' 1 to BoardChans and above the last accepted
                                                    ' channel. With 4 channels, after [Channel 3] a
                                                    ' later [Channel 2] or [Channel 5] leaves DTMFChan
                                                    ' at -1, so the lines under it are ignored until the
                                                    ' next valid header.
                                                    If (TestCtr > DTMFIndex) Then
                                                        If TestCtr <= BoardChans - 1 Then
                                                            DTMFChan = TestCtr
                                                            DTMFIndex = TestCtr
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ElseIf DTMFChan >= 0 Then
                                            ' Entry lines take the form group=value, and "=" must
                                            ' be after the first character and before the last.
                                            ' "15=*12" gives group "15" and value "*12", while
                                            ' "=5" and "15=" are skipped.
                                            EqualPos = InStr(RecStr, "=")
                                            If EqualPos > 1 And EqualPos < Len(RecStr) Then
                                                NextChan = Mid(RecStr, 1, EqualPos - 1)
                                                ItemDTMF = Mid$(RecStr, EqualPos + 1)
                                                'Search for all the input groups
                                                If Not String.IsNullOrWhiteSpace(NextChan) And Not String.IsNullOrWhiteSpace(ItemDTMF) Then
                                                    ' Keys that IsDigitString rejects are ignored, so
                                                    ' only group entries become records.
                                                    If IsDigitString(NextChan) Then
                                                        'it's probably a group so process the entry

                                                        'Search our group set to see if the group record already exists

                                                        If Not DTMFSet.Contains(NextChan) Then
                                                            'No input with this group ID, create a new one because we have dtmf or sip
                                                            DTMFRec = Nothing
                                                            ' Within one channel section only the first line for
                                                            ' a group ID counts, and later repeats in that
                                                            ' section are ignored. The same group under another
                                                            ' channel header makes its own record.
                                                            DTMFSet.Add(NextChan)
                                                            Key = String.Format("{0};{1}", DTMFChan, NextChan)
                                                            ' Channels only ascend within a file and DTMFSet
                                                            ' blocks repeats inside a section. A hit here
                                                            ' therefore means the DTMF pass already made this
                                                            ' record, and the SIP value is added to it.
                                                            If DTMFDict.TryGetValue(Key, DTMFRec) Then
                                                                'Already added this entry.
                                                                If TestNum = 1 Then
                                                                    DTMFRec.AutoDTMF = ItemDTMF
                                                                Else
                                                                    DTMFRec.AutoSIP = ItemDTMF
                                                                End If
                                                            Else
                                                                ' A new record gets only the value of the current
                                                                ' pass. The other DTMF field keeps whatever
                                                                ' dbGroupDTMF starts with, for example when a group
                                                                ' appears only in the SIP file.
                                                                DTMFRec = New dbGroupDTMF

                                                                DTMFRec.MacNum = BoardNum
                                                                DTMFRec.Channel = DTMFChan
                                                                DTMFRec.GroupID = NextChan
                                                                If TestNum = 1 Then
                                                                    DTMFRec.AutoDTMF = ItemDTMF
                                                                Else
                                                                    DTMFRec.AutoSIP = ItemDTMF
                                                                End If

                                                                ' The same object goes into both the list and the
                                                                ' dictionary, so an AutoSIP set later through the
                                                                ' dictionary also shows in DTMFRecs.
                                                                DTMFRecs.Add(DTMFRec)
                                                                DTMFDict.Add(Key, DTMFRec)
                                                            End If

                                                        End If

                                                    End If
                                                End If
                                            End If


                                        End If

                                    End If
                                Loop

                            Catch ex As Exception
                                ReadMultiGroupDTMF = False
                                Trace.WriteLine(ex.ToString)

                            Finally
                                ' Runs whether the file was read fully or failed, and clears
                                ' InStr2 so the next pass starts without an open reader.
                                If InStr2 IsNot Nothing Then
                                    InStr2.Close()
                                    InStr2.Dispose()
                                    InStr2 = Nothing
                                End If
                            End Try
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            ' Catches errors from outside the per-file block, such as from resolving the file
            ' names.
            ReadMultiGroupDTMF = False
            Trace.WriteLine(ex.ToString)
        End Try
	End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiCodeList
	'**
	'** Purpose		    :   Reads a multi-board CODELIST.CDL file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      CodeRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiCodeList(ByRef ReadVals As clsReadVals, _
		                               ByRef CodeRecs As List(Of dbCodeList)) As Boolean

		Dim InStr2 As StreamReader
		Dim BoardNum As String
		Dim RecStr As String
		Dim ItemMac As String
        Dim ItemCode As String
        Dim FileName As String
        Dim StrArray() As String
		Dim CodeRec As dbCodeList = Nothing
        Try
            ' A missing code list file leaves this True with an empty list.
            ReadMultiCodeList = True
            CodeRecs = New List(Of dbCodeList)

            ' Every record is tagged with the board MAC from ReadVals, and the MAC given in each
            ' line goes to ItemMac.
            BoardNum = ReadVals.MacNum

            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.CodeList)
            FileName = GetFullPath(ReadVals, FileName)

            If IO.File.Exists(FileName) Then

                ' Scan for the line
                InStr2 = IO.File.OpenText(FileName)

                Do While InStr2.Peek <> -1
                    'get each record and split it by commas
                    RecStr = InStr2.ReadLine
                    ' Only zero-length lines are skipped here. A whitespace-only line splits into
                    ' one field and then fails the field count check.
                    If RecStr.Length > 0 Then
                        StrArray = Nothing
                        ' Field order is MAC, index, item type, device type, dial code and
                        ' description. Lines with fewer than six fields are dropped and fields
                        ' past the sixth are ignored, so a description with a comma in it keeps
                        ' only the text before the comma.
                        StrArray = Split(RecStr, ",")

                        ' we have a valid entry
                        If StrArray.Length >= 6 Then
                            ItemMac = Trim$(StrArray(0))
                            ItemCode = Trim$(StrArray(4))
                            ' A line needs both a MAC and a dial code. For example,
                            ' "X,3,1,2,,Lobby" is dropped because field 4 is empty after trimming.
                            If ItemMac.Length > 0 And ItemCode.Length > 0 Then
                                CodeRec = New dbCodeList
                                CodeRec.MacNum = BoardNum
                                CodeRec.ItemMac = FixMacForTool(ItemMac)
                                ' Val turns non-numeric text into 0 instead of raising, so a bad
                                ' index, item type or device type becomes 0 and the line is still
                                ' kept.
                                CodeRec.ItemIndex = Val(StrArray(1))
                                CodeRec.ItemType = Val(StrArray(2))
                                CodeRec.DevType = Val(StrArray(3))
                                CodeRec.DialCode = ItemCode
                                CodeRec.Description = Trim$(StrArray(5))

                                CodeRecs.Add(CodeRec)
                            End If
                        End If
                    End If
                Loop

                InStr2.Close()
                InStr2 = Nothing
            End If

            ' Exit Function still runs the Finally block. InStr2 is already Nothing at this point,
            ' so the block does nothing here.
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ReadMultiCodeList = False
        Finally
            ' Closes the reader when an exception came out of the read loop before the normal
            ' close.
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If

        End Try


	End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiLockdownList
	'**
	'** Purpose		    :   Reads a multi-board LOCKLIST.LDL file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - details on location to read.
	'**                      Recs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiLockdownList(ByRef ReadVals As clsReadVals, _
		                                   ByRef Recs As List(Of dbLockdown)) As Boolean

		Dim InStr2 As StreamReader
		Dim BoardNum As String
		Dim RecStr As String
		Dim ItemMac As String
		Dim Rec As dbLockdown
		Dim StrArray() As String
        Dim FileName As String
        Dim StrCode As String

        Try
            ' A missing lockdown file leaves this True with an empty list.
            ReadMultiLockdownList = True
            Recs = New List(Of dbLockdown)

            BoardNum = ReadVals.MacNum
            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.LockdownList)

            FileName = GetFullPath(ReadVals, FileName)

            If IO.File.Exists(FileName) Then

                ' Scan for the line
                InStr2 = IO.File.OpenText(FileName)

                Do While InStr2.Peek <> -1
                    'get each record and split it by commas
                    RecStr = InStr2.ReadLine
                    ' Whitespace-only lines are skipped here, unlike the code list reader, which
                    ' checks only length.
                    If Not String.IsNullOrWhiteSpace(RecStr) Then
                        StrArray = Nothing
                        StrArray = Split(RecStr, ",")

                        ' Fields are MAC, index and dial code, and any extra fields are ignored.
                        If StrArray.Length >= 3 Then
                            ' we have a valid entry
                            ItemMac = Trim(StrArray(0))
                            ' CInt(Val()) gives 0 for non-numeric text, so such an index passes
                            ' the non-negative test below. Only a negative number, such as "-2",
                            ' rejects the line.
                            Dim ItemIndex As Integer = CInt(Val(StrArray(1)))
                            StrCode = Trim(StrArray(2))

                            If Not String.IsNullOrWhiteSpace(ItemMac) And Not String.IsNullOrWhiteSpace(StrCode) And ItemIndex >= 0 Then
                                Rec = New dbLockdown
                                Rec.MacNum = BoardNum
                                ' ItemMac holds the line's MAC as returned by FixMacForTool, while
                                ' MacNum is the board being read.
                                Rec.ItemMac = FixMacForTool(ItemMac)
                                Rec.ItemIndex = ItemIndex
                                Rec.DialCode = StrCode
                                Recs.Add(Rec)
                            End If
                        End If
                    End If
                Loop

                InStr2.Close()
                InStr2 = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiLockdownList = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If

        End Try

	End Function

    ''' <summary>
    ''' Reads the ExtSuperList file, one comma-separated line per entry in the order MAC, base
    ''' index, input number, channel and syslog message, into dbExtSuperList records tagged with the
    ''' board MAC. A missing file returns True with an empty list.
    ''' </summary>
    Private Function ReadMultiExtSuperList(ByRef ReadVals As clsReadVals, _
                                           ByRef Recs As List(Of dbExtSuperList)) As Boolean

        Dim InStr2 As StreamReader = Nothing
        Dim RecStr As String
        Dim ItemMac As String
        Dim ItemBase As Integer
        Dim ItemInput As Integer
        Dim ItemSyslog As String
        Dim ItemChan As Integer
        Dim FileName As String
        Dim Rec As dbExtSuperList = Nothing
        Dim BoardNum As String
        Dim StrArray() As String
        Try
            ReadMultiExtSuperList = True
            Recs = New List(Of dbExtSuperList)

            BoardNum = ReadVals.MacNum
            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.ExtSuperList)

            FileName = GetFullPath(ReadVals, FileName)

            If System.IO.File.Exists(FileName) Then

                ' Scan for the line
                InStr2 = IO.File.OpenText(FileName)

                Do While InStr2.Peek <> -1
                    'get each record and split it by commas
                    RecStr = InStr2.ReadLine
                    If Not String.IsNullOrWhiteSpace(RecStr) Then
                        StrArray = Nothing
                        StrArray = Split(RecStr, ",")

                        If StrArray.Length >= 5 Then
                            ' we have a valid entry

                            ItemMac = Trim(StrArray(0))
                            ' The three numeric fields go through CInt(Val()), so non-numeric text
                            ' becomes 0 and is accepted. A negative value drops the line, as in
                            ' "X,2,-1,0,Alarm", where the input is -1.
                            ItemBase = CInt(Val(StrArray(1)))
                            ItemInput = CInt(Val(StrArray(2)))
                            ItemChan = CInt(Val(StrArray(3)))
                            ' The syslog message is field 4 only, so a comma inside the message
                            ' cuts it short and the rest is ignored.
                            ItemSyslog = Trim(StrArray(4))


                            ' A line needs a MAC, a non-blank message and non-negative base, input
                            ' and channel values before it becomes a record.
                            If Not String.IsNullOrWhiteSpace(ItemMac) And ItemBase >= 0 And ItemInput >= 0 And ItemChan >= 0 And Not String.IsNullOrWhiteSpace(ItemSyslog) Then
                                Rec = New dbExtSuperList
                                Rec.MacNum = BoardNum
                                Rec.ItemMac = FixMacForTool(ItemMac)
                                Rec.BaseIndex = ItemBase
                                Rec.InputNum = ItemInput
                                Rec.Channel = ItemChan
                                Rec.SyslogMsg = ItemSyslog
                                Recs.Add(Rec)
                            End If
                        End If
                    End If
                Loop

                InStr2.Close()
                InStr2 = Nothing

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiExtSuperList = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If
        End Try

    End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiTimeZones
	'**
	'** Purpose		    :   Reads a multi-board TIMEZONE.DAT flat file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      ZoneRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiTimeZones(ByRef ReadVals As clsReadVals, _
		                                ByRef ZoneRecs As List(Of dbTimeZone)) As Boolean

		Dim InStr2 As StreamReader
		Dim tstr As String
		Dim RecStr As String
		Dim BoardMac As String
		Dim TestOffset As String
		Dim TestName As String
        Dim TestDesc As String
		Dim ZoneIndex As Integer
        Dim StrArray() As String
        Dim ZoneRec As dbTimeZone = Nothing
        Dim TimeZonePresent As HashSet(Of Integer) = Nothing
        Try
            ' A missing time zone file returns False, unlike the code list and lockdown readers.
            ReadMultiTimeZones = True

            ZoneRecs = New List(Of dbTimeZone)

            BoardMac = ReadVals.MacNum

            tstr = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.TimeZones)
            tstr = GetFullPath(ReadVals, tstr)

            If Not IO.File.Exists(tstr) Then
                ReadMultiTimeZones = False
                Exit Function
            End If

            InStr2 = IO.File.OpenText(tstr)
            ' Holds zone indexes already added, so the first valid line for each index wins and
            ' later lines with that index are dropped.
            TimeZonePresent = New HashSet(Of Integer)

            Do While InStr2.Peek <> -1
                'get each record and split it by commas
                RecStr = InStr2.ReadLine
                If RecStr.Length > 0 Then
                    StrArray = Nothing
                    StrArray = Split(RecStr, ",")

                    ' we have a valid entry
                    If StrArray.Length >= 5 Then

                        ' Fields are index, offset, DST flag, name and description. A non-numeric
                        ' index becomes 0 through Val.
                        ZoneIndex = CInt(Val(StrArray(0)))

                        'get the other items
                        TestOffset = Mid(Trim(StrArray(1)), 1, 10)
                        ' Offset and name are cut to 10 and 50 characters before the emptiness
                        ' check, and the description below is cut to 100. For example, a
                        ' 60-character name keeps its first 50.
                        TestName = Mid(Trim(StrArray(3)), 1, 50)

                        ' The index is recorded only for a line that passes. An earlier line with
                        ' an empty name or offset therefore does not block a later valid line with
                        ' the same index.
                        If TimeZonePresent.Contains(ZoneIndex) = False AndAlso Len(TestOffset) > 0 And Len(TestName) > 0 Then

                            TestDesc = Mid(Trim(StrArray(4)), 1, 100)
                            ' The description cannot hold a comma in the file because lines are
                            ' split on commas. Every semicolon in it is turned into a comma here,
                            ' so "A; B" is stored as "A, B".
                            TestDesc = Replace(TestDesc, ";", ",")
                            TimeZonePresent.Add(ZoneIndex)

                            ZoneRec = New dbTimeZone
                            ZoneRec.MacNum = BoardMac
                            ZoneRec.ZoneIndex = ZoneIndex

                            ZoneRec.OffsetStr = TestOffset
                            ' Val gives 0 for a non-numeric DST field, and the Double result is
                            ' converted implicitly under Option Strict Off.
                            ZoneRec.DSTFlag = Val(StrArray(2))
                            ZoneRec.ZoneName = TestName
                            ZoneRec.ZoneDesc = TestDesc
                            ZoneRecs.Add(ZoneRec)

                        End If

                    End If
                End If
            Loop
            InStr2.Close()
            InStr2 = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiTimeZones = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If

        End Try

	End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiGroupMemList
	'**
	'** Purpose		    :   Reads a multi-board LOCGROUP.GRP flat file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      ListRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiGroupMemList(ByRef ReadVals As clsReadVals, _
                                           ByRef ListRecs As List(Of dbGroupMember)) As Boolean

        Dim InStr2 As StreamReader
        Dim tstr As String
        Dim RecStr As String
        ' Holds the MAC from the most recent [MacNum=...] header. While it is empty, member lines
        ' are skipped, including any lines before the first header.
        Dim BoardMac As String = ""
        Dim GroupID As String = ""
        Dim TrimChars(0) As Char
        Dim Ndx As Integer
        Dim ListRec As dbGroupMember = Nothing
        Try
            ReadMultiGroupMemList = True
            ListRecs = New List(Of dbGroupMember)


            tstr = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.GroupMems)
            tstr = GetFullPath(ReadVals, tstr)


            ' A missing group member file returns False with an empty list.
            If Not IO.File.Exists(tstr) Then
                ReadMultiGroupMemList = False
                Exit Function
            End If

            ' TrimChars holds only Chr(0). It is used to strip null characters from group IDs
            ' after whitespace trimming.
            TrimChars(0) = Chr(0)

            ' Scan for the line
            InStr2 = IO.File.OpenText(tstr)

            Do While InStr2.Peek <> -1
                'get each record and split it by commas
                RecStr = InStr2.ReadLine

                If RecStr.Length > 0 Then
                    If RecStr.StartsWith("[") Then
                        'this is our indicator of a new mac
                        BoardMac = ""
                        ' Drops the "[". For example, "[MacNum=X]" becomes "MacNum=X]", and the
                        ' bracket check below then leaves "MacNum=X".
                        RecStr = Mid(RecStr, 2)

                        If RecStr.Length > 0 Then
                            'strip closing bracket if present
                            If InStrRev(RecStr, "]") = Len(RecStr) Then
                                RecStr = Mid(RecStr, 1, Len(RecStr) - 1)
                            End If

                            ' Only a header starting with "MacNum=" sets BoardMac. Any other
                            ' header leaves it empty, so the lines under that section are ignored
                            ' until the next MacNum header.
                            If InStr(RecStr, "MacNum=") = 1 Then
                                BoardMac = Mid(RecStr, InStr(RecStr, "=") + 1)

                                BoardMac = FixMacForTool(BoardMac)
                            End If
                        End If
                    ElseIf Len(BoardMac) > 0 Then
                        'this is our indicator of a value in this mac

                        'Split
                        Dim MemberArray As String()
                        MemberArray = Nothing

                        'split the line
                        MemberArray = Split(RecStr, ",")
                        ' A member line needs at least two fields. Field 0 is the group ID, and
                        ' the whole array is handed to SetMemberValues.
                        If MemberArray.Length >= 2 Then
                            GroupID = Trim(MemberArray(0))


                            'trim the group of any null chars
                            GroupID = GroupID.Trim(TrimChars)

                            ' The group ID must be non-empty and pass IsDigitString after both
                            ' trims. Otherwise the line is dropped without affecting the result.
                            If GroupID.Length > 0 AndAlso IsDigitString(GroupID) Then
                                'we have a valid group record but not necessarily a corresponding group
                                ListRec = New dbGroupMember
                                ' MacNum is a fixed constant here, and the board the line belongs
                                ' to is carried in ItemMac.
                                ListRec.MacNum = "00-00-00-00-00-00"
                                ListRec.ItemMac = BoardMac
                                ListRec.GroupID = GroupID

                                'don't need mac and gid--this routine only
                                'sets the env 1 thru 4
                                If Not ListRec.SetMemberValues(MemberArray, True, 0, 1, Ndx) Then
                                    ' A rejected line makes the whole result False and its record
                                    ' is not added, but reading goes on and later good lines are
                                    ' still kept.
                                    ReadMultiGroupMemList = False
                                Else
                                    ListRecs.Add(ListRec)
                                End If
                            End If
                        End If
                    End If
                End If
            Loop

            InStr2.Close()
            InStr2 = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiGroupMemList = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If
        End Try
    End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiBoxList
	'**
	'** Purpose		    :   Reads a multi-board BOXLIST.DAT flat file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      ListRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiBoxList(ByRef ReadVals As clsReadVals, _
		                              ByRef ListRecs As List(Of dbBoxList)) As Boolean

		Dim InStr2 As StreamReader
		Dim tstr As String
		Dim RecStr As String
		Dim BoardMac As String
		Dim FieldCount As Integer
        Dim StrArray() As String
        Dim StrItem As dbBoxList = Nothing
        Dim StrHashmap As HashSet(Of String) = Nothing
        Try
            ReadMultiBoxList = True
            ListRecs = New List(Of dbBoxList)
            ' Holds box MACs already listed, so the first line for each box wins.
            StrHashmap = New HashSet(Of String)


            ' Minimum number of fields without the IP address
            FieldCount = 6

            ' Scan for the line
            tstr = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.BoxList)
            tstr = GetFullPath(ReadVals, tstr)

            ' A missing box list file returns False with an empty list.
            If Not IO.File.Exists(tstr) Then
                ReadMultiBoxList = False
                Exit Function
            End If

            InStr2 = IO.File.OpenText(tstr)

            Do While InStr2.Peek <> -1
                'get each record and split it by commas
                RecStr = InStr2.ReadLine

                If RecStr.Length > 0 Then
                    ' Bracketed lines never become records. Among them, only a [Version=n] header
                    ' has an effect.
                    If RecStr.StartsWith("[") Then
                        RecStr = Mid(RecStr, 2)

                        'strip closing bracket if present
                        If Len(RecStr) > 0 Then

                            If InStrRev(RecStr, "]") = Len(RecStr) Then
                                RecStr = Mid(RecStr, 1, Len(RecStr) - 1)
                            End If

                            If InStr(RecStr, "Version=") = 1 Then
                                ' Worked example: "[Version=1]" reduces to "Version=1", and Val
                                ' gives 1, so seven fields are then required and the IP address is
                                ' read. The raise lasts for the rest of the file and affects only
                                ' lines after the header, while 0 or non-numeric text keeps the
                                ' current count.
                                If CInt(Val(Mid(RecStr, InStr(RecStr, "=") + 1))) >= 1 Then
                                    FieldCount = 7
                                End If
                            End If
                        End If
                    Else

                        StrArray = Nothing
                        StrArray = Split(RecStr, ",")

                        ' we have a valid entry
                        If StrArray.Length >= FieldCount Then

                            ' Field order is MAC, name, device type, channels, software major,
                            ' software minor and, with the raised count, IP address. The duplicate
                            ' check compares FixMacForTool's output, not the raw text.
                            BoardMac = FixMacForTool(Trim(StrArray(0)))
                            If BoardMac.Length > 0 AndAlso Not StrHashmap.Contains(BoardMac) Then

                                StrItem = New dbBoxList
                                ' MacNum is a fixed constant, and the box's own MAC goes to
                                ' ItemMac.
                                StrItem.MacNum = "00-00-00-00-00-00"
                                StrItem.ItemMac = BoardMac
                                ' BoxName and IPAddr are stored as split, without trimming. The
                                ' numeric fields become 0 when not numeric.
                                StrItem.BoxName = StrArray(1)
                                StrItem.DevType = CInt(Val(StrArray(2)))
                                StrItem.Channels = CInt(Val(StrArray(3)))
                                StrItem.SoftwareMajor = CInt(Val(StrArray(4)))
                                StrItem.SoftwareMinor = CInt(Val(StrArray(5)))

                                ' Without a version header the IP address is stored as an empty
                                ' string even if a seventh field exists.
                                If FieldCount >= 7 Then
                                    StrItem.IPAddr = StrArray(6)
                                Else
                                    StrItem.IPAddr = ""
                                End If
                                ListRecs.Add(StrItem)
                                StrHashmap.Add(BoardMac)
                            End If

                        End If
                    End If
                End If
            Loop

            InStr2.Close()
            InStr2 = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiBoxList = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If
        End Try

    End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiNortel
	'**
	'** Purpose		    :   Reads a multi-board NORTEL.DAT flat file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      PropsRec - Properties record.
	'**                      ListRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiNortel(ByRef ReadVals As clsReadVals, _
		                             ByRef PropsRec As dbNortelProps, _
		                             ByRef ListRecs As List(Of dbNortel)) As Boolean

        Dim InStr2 As StreamReader
        Dim TstN2 As Integer
		Dim tstr As String
        Dim RecStr As String
        Dim NortelMac As String
        Dim BoardType As Integer
        Dim MaskItem As Integer
        Dim GroupMask As Integer
        Dim ItemVal As String
        Dim StrArray() As String
        Dim ListRec As dbNortel
        Dim MissingOnly As Boolean
        Dim ItemHashmap As HashSet(Of String) = Nothing
        Dim RecVal As Integer
        Try
            ReadMultiNortel = True

            NortelMac = ReadVals.MacNum
            BoardType = ReadVals.DevType
            ' With MissingOnly set, only property lines are applied and ListRecs stays empty.
            MissingOnly = ReadVals.MissingOnly
            ItemHashmap = New HashSet(Of String)
            ListRecs = New List(Of dbNortel)
            ' PropsRec is created and defaulted before the file check. Even when the file is
            ' missing and the function returns False, the caller gets a defaulted record carrying
            ' the board MAC.
            PropsRec = New dbNortelProps
            InitDefaults(PropsRec)
            PropsRec.MacNum = NortelMac

            tstr = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Nortel)
            tstr = GetFullPath(ReadVals, tstr)

            If Not IO.File.Exists(tstr) Then
                ReadMultiNortel = False
                Exit Function
            End If


            InStr2 = IO.File.OpenText(tstr)

            Do While InStr2.Peek <> -1
                'get each record and split it by commas
                RecStr = InStr2.ReadLine
                If RecStr.Length > 0 Then

                    'Added in 1.3.12 to accommodate sample file with props in csv instead of dat
                    RecVal = InStr(RecStr, "=")
                    ' Any line with "=" after its first character is a property line and never
                    ' becomes a record, even if it also contains commas. The key is the text
                    ' before "=", compared in lower case.
                    If RecVal > 1 Then

                        ItemVal = ""
                        ' For "pagetimer=", RecVal equals the line length, so ItemVal stays empty
                        ' and the default branch below is taken.
                        If RecVal < Len(RecStr) Then
                            ItemVal = Trim(Mid$(RecStr, RecVal + 1))
                        End If


                        Select Case LCase(Mid$(RecStr, 1, RecVal - 1))
                            Case "pagetimer"
                                'pagetimer=10
                                If Len(ItemVal) > 0 Then
                                    ' "PageTimer=15" stores 15, and a non-numeric value stores 0
                                    ' through Val.
                                    PropsRec.PageTimer = CInt(Val(ItemVal))
                                Else
                                    PropsRec.PageTimer = 20 'default
                                    ' An empty value on a device type whose DEVINFO entry has
                                    ' HasNortelProps also sets ReadVals.NeedsUpdate, which the
                                    ' caller can check after the read.
                                    If DEVINFO(BoardType).HasNortelProps Then
                                        'this can happen if the .zip file has an old version
                                        ReadVals.NeedsUpdate = True
                                    End If
                                End If
                            ' Unknown keys are skipped, and Continue Do below still keeps the line
                            ' out of the record list.
                            Case Else
                                'unknown item--ignore it
                        End Select
                        Continue Do
                    End If


                    ' Property lines were already handled above. In MissingOnly mode every
                    ' remaining line is skipped.
                    If MissingOnly Then
                        Continue Do
                    End If

                    ' we have the possibility of a valid entry
                    StrArray = Nothing
                    StrArray = Split(RecStr, ",")

                    ' Fields are MAC, nine group flags and description. Lines with fewer than 11
                    ' fields are dropped, and fields past the eleventh are ignored.
                    If StrArray.Length >= 11 Then

                        ' we have a valid entry
                        ItemVal = UCase(Trim$(StrArray(0)))
                        ' The MAC is trimmed and uppercased but not passed through FixMacForTool,
                        ' and the first line for each MAC wins.
                        If ItemVal.Length > 0 AndAlso Not ItemHashmap.Contains(ItemVal) Then
                            ListRec = New dbNortel
                            ListRec.MacNum = NortelMac
                            ListRec.ItemMac = ItemVal

                            ListRec.Description = Trim$(StrArray(10))
                            'search up to 9 groups and load a mask with each group number

                            GroupMask = 0

                            ' Field n+1 sets bit n when its Val is nonzero. For example, flags
                            ' "1,0,1,0,0,0,0,0,0" set bits 0 and 2, giving 1 Or 4 = 5. Any nonzero
                            ' number, such as "2", counts as set.
                            For TstN2 = 0 To 8
                                If Val(StrArray(TstN2 + 1)) Then
                                    ' 2 ^ TstN2 yields a Double that is converted to Integer under
                                    ' Option Strict Off. Its largest value here is 256, for the
                                    ' ninth group.
                                    MaskItem = 2 ^ TstN2
                                    GroupMask = GroupMask Or MaskItem
                                End If
                            Next TstN2


                            ListRec.GroupMask = GroupMask
                            ListRecs.Add(ListRec)
                            ItemHashmap.Add(ItemVal)
                        End If

                    End If
                End If

            Loop


            InStr2.Close()
            InStr2 = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiNortel = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If
        End Try
    End Function

	'**************************************************************************************
	'** Function Name	:	ReadMultiNortelMaps
	'**
	'** Purpose		    :   Reads a multi-board NRTLMAPS.DAT flat file into the temporary database.
	'**
	'** Parameters	    :   ReadVals - Info on paths, etc.
	'**                      MapRecs - Records array.
	'**
	'** Returns		    :   False if failure.
	'**
	'**************************************************************************************
	Private Function ReadMultiNortelMaps(ByRef ReadVals As clsReadVals, _
		                                 ByRef MapRecs As List(Of dbNortelMaps)) As Boolean

		Dim InStr2 As StreamReader
		Dim tstr As String
		Dim RecStr As String
        Dim BoardMac As String
        Dim GroupNum As Integer
        Dim GroupID As String
        Dim StrArray() As String
        Dim StrItem As dbNortelMaps
        ' Holds Nortel group numbers already mapped, so the first line for each number wins.
        Dim StrHashmap As HashSet(Of Integer) = Nothing
        Try
            ReadMultiNortelMaps = True
            MapRecs = New List(Of dbNortelMaps)

            BoardMac = ReadVals.MacNum

            tstr = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.NortelMaps)
            tstr = GetFullPath(ReadVals, tstr)

            ' A missing Nortel map file leaves the result True with an empty list.
            If IO.File.Exists(tstr) Then

                StrHashmap = New HashSet(Of Integer)

                InStr2 = IO.File.OpenText(tstr)

                Do While InStr2.Peek <> -1
                    'get each record and split it by commas
                    RecStr = InStr2.ReadLine
                    If RecStr.Length > 0 Then
                        StrArray = Nothing
                        StrArray = Split(RecStr, ",")

                        If StrArray.Length >= 2 Then
                            ' Val gives 0 for non-numeric text, which then fails the 1 to 9 range
                            ' test.
                            GroupNum = CInt(Val(StrArray(0)))
                            GroupID = Trim(StrArray(1))
                            ' For example, "3,120" maps group 3 to group ID "120". "10,5" is out
                            ' of range, "3,abc" fails IsDigitString, and a later "3,44" is ignored
                            ' because group 3 is already mapped.
                            If GroupNum >= 1 And GroupNum <= 9 AndAlso GroupID.Length > 0 AndAlso IsDigitString(GroupID) AndAlso Not StrHashmap.Contains(GroupNum) Then
                                StrItem = New dbNortelMaps
                                StrItem.MacNum = BoardMac
                                StrItem.GroupNum = GroupNum
                                StrItem.GroupID = GroupID
                                MapRecs.Add(StrItem)
                                StrHashmap.Add(GroupNum)
                            End If
                        End If
                    End If
                Loop

                InStr2.Close()
                InStr2 = Nothing

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ReadMultiNortelMaps = False
        Finally
            If InStr2 IsNot Nothing Then
                InStr2.Close()
                InStr2 = Nothing
            End If
        End Try

    End Function

End Class
