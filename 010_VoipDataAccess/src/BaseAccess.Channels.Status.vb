' Reads and updates the CHANNELS table, keyed by box MAC (MacNum) and channel number, and joins
' BOXES where box data or box conditions are needed. Most queries are SQL strings with string
' values passed through FixString; the audio and external status setters use parameterized
' commands instead. Readers fill a ByRef collection that is created fresh at the start of each
' call. The other methods trap exceptions, write them to Trace and report failure through their
' Boolean result. Setters use PerformCommand's row count to report success or to set a
' RecsChanged/AnyChanged flag, and several read the current value first so an unchanged value
' causes no write.
Imports System.Data.Common
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Collects the MAC of every box that has at least one channel whose dialcode is an empty
    ''' string. Returns True even when nothing matches, leaving an empty set. A NULL dialcode does
    ''' not satisfy ='' in SQL, so such channels are not counted.
    ''' </summary>
    Public Function Channels_GetNeedsCodeMacs(ByRef NeedMacs As HashSet(Of String)) As Boolean
        Try
            Dim mBoxMac As String
            Dim mBoxRecs As DataTable
            Dim tmpCmd As String
            Dim mRetVal As Boolean = True

            ' The caller's set is replaced before the query runs, so on an exception the caller
            ' gets a new, possibly partly filled set rather than its old one.
            NeedMacs = New HashSet(Of String)
            tmpCmd = "SELECT DISTINCT MacNum FROM CHANNELS WHERE (dialcode='') ORDER BY MacNum"
            mBoxRecs = FillDataTable("CHANNELS", tmpCmd)

            Using mBoxRecs
                For Each tmpRow As DataRow In mBoxRecs.Rows
                    mBoxMac = tmpRow.Item("MacNum")
                    ' DISTINCT in the query already keeps duplicates out, and HashSet.Add would
                    ' ignore one anyway.
                    NeedMacs.Add(mBoxMac)
                Next
            End Using
            Return mRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads one box's channels whose numbers lie in the inclusive range MinChannel..MaxChannel,
    ''' keyed by channel number; for example 0 and 3 select any stored channels 0, 1, 2 and 3. If
    ''' MinChannel exceeds MaxChannel no rows match and the result is True with an empty dictionary.
    ''' A row that Channels_GetRowValues rejects is left out and makes the result False, but later
    ''' rows are still loaded.
    ''' </summary>
    Public Function Channels_GetRange(MacNum As String,
                                      MinChannel As Integer,
                                      MaxChannel As Integer,
                                      ByRef ChannelRecs As Dictionary(Of Integer, dbChannel)) As Boolean
        Try
            Dim tmpCmd As String
            Dim tmpRow As DataRow
            Dim cRecName As Integer
            Dim cRec As dbChannel
            Dim dTable As DataTable
            Dim MyRetVal As Boolean = True
            ChannelRecs = New Dictionary(Of Integer, dbChannel)
            tmpCmd = "SELECT * FROM CHANNELS WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(Channel >= " & MinChannel & ") AND " &
                    "(Channel <= " & MaxChannel & ") " &
                    "ORDER BY Channel"
            dTable = FillDataTable("CHANNELS", tmpCmd)
            Using dTable
                For Each tmpRow In dTable.Rows
                    cRec = New dbChannel
                    cRecName = tmpRow.Item("Channel")
                    If Channels_GetRowValues(tmpRow, cRec) Then
                        ' A repeated channel number would make Add throw, and the Catch then turns
                        ' the whole call into False.
                        ChannelRecs.Add(cRecName, cRec)
                    Else
                        MyRetVal = False
                    End If
                Next
            End Using
            Return MyRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Passes an empty MAC, which the other overload treats as no MAC filter, so channels of all
    ''' matching boxes are returned.
    ''' </summary>
    Public Function Channels_GetVolumes(ByRef ChanRecs As List(Of dbChannelVolume)) As Boolean
        Return Channels_GetVolumes(String.Empty, ChanRecs)
    End Function
    ''' <summary>
    ''' Joins each channel to its box and keeps only channels numbered below the box's Channels
    ''' count. For example, a box reporting 4 channels contributes no stored rows with Channel 4 or
    ''' higher. Rows are also limited by the volume-adjust state and device conditions. The result
    ''' is True once the query has run, even with zero rows. It is False if either condition string
    ''' is empty, so no query was made, or if an exception occurs; in that case ChanRecs may already
    ''' hold some rows.
    ''' </summary>
    Public Function Channels_GetVolumes(SingleMac As String, ByRef ChanRecs As List(Of dbChannelVolume)) As Boolean
        Dim mHasData As Boolean = False
        Try
            Dim cRec As dbChannelVolume
            Dim tmpDevType As Integer
            Dim tmpCmd As String
            Dim tDevConds As String
            Dim tStateConds As String

            Dim tmpRow As DataRow
            Dim tmpTable As DataTable

            ChanRecs = New List(Of dbChannelVolume)

            ' The "B" alias makes the built conditions refer to the BOXES alias used in the join
            ' below.
            tDevConds = DevConds_Build(New DevConditionParams("B", DeviceEnums.DevConditionTypes.ChannelVolumes))

            tStateConds = StateConds_Build("B", DeviceEnums.StateConditionTypes.StateForVolumeAdjust)

            ' Both condition strings are appended with AND, so an empty one would leave a dangling
            ' AND; without both, no query runs and the empty list is returned with False.
            If tDevConds.Length > 0 And tStateConds.Length > 0 Then

                'Here we build the SQL command to get the required records:
                tmpCmd = "SELECT C.MacNum, C.Channel, C.dialcode, C.Description, C.recvol, C.xmtvol, " &
                    "C.PageVol, C.ExtRecVol, C.ExtXmtVol, C.LineOutFlag, C.OneWayFlag AS ChannelFlag," &
                    "B.BoxName, B.DevType, B.IPAddress, B.Channels, " &
                    "B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, B.WasVerified, B.OneWayFlag AS BoxFlag " &
                    "FROM CHANNELS AS C " &
                    "INNER JOIN BOXES AS B ON C.MacNum=B.MacNum " &
                    "WHERE (C.Channel < B.Channels) AND " &
                    tStateConds & " AND " &
                    tDevConds     'Only select detected tones

                ' A blank or whitespace-only MAC adds no filter at all.
                If Not String.IsNullOrWhiteSpace(SingleMac) Then
                    tmpCmd &= " AND (C.MacNum='" & FixString(SingleMac) & "')"
                End If

                tmpCmd &= " ORDER BY B.BoxName, C.MacNum, C.Channel"
                tmpTable = FillDataTable("CHANNELS", tmpCmd)
                Using tmpTable
                    If tmpTable.Rows.Count > 0 Then
                        For Each tmpRow In tmpTable.Rows
                            ' The device type is kept separately because the DEVINFO lookup below
                            ' needs it as an integer key.
                            tmpDevType = CInt(tmpRow.Item("DevType"))
                            cRec = New dbChannelVolume
                            cRec.MacNum = tmpRow.Item("MacNum")
                            cRec.Channel = tmpRow.Item("Channel")
                            ' ToString turns a DBNull text column into an empty string, whereas
                            ' the CInt and CBool conversions below throw on DBNull and end the
                            ' call through the Catch.
                            cRec.DialCode = tmpRow.Item("dialcode").ToString()
                            cRec.Description = tmpRow.Item("Description").ToString()
                            cRec.RecVol = CInt(tmpRow.Item("recvol"))
                            cRec.XmtVol = CInt(tmpRow.Item("xmtvol"))
                            cRec.PageVol = CInt(tmpRow.Item("PageVol"))
                            cRec.ExtRecVol = CInt(tmpRow.Item("ExtRecVol"))
                            cRec.ExtXmtVol = CInt(tmpRow.Item("ExtXmtVol"))
                            cRec.LineOutFlag = CBool(tmpRow.Item("LineOutFlag"))

                            cRec.BoxName = tmpRow.Item("BoxName")
                            cRec.DevType = CInt(tmpRow.Item("DevType"))
                            cRec.IPAddr = tmpRow.Item("IPAddress")
                            cRec.NumChannels = CInt(tmpRow.Item("Channels"))
                            cRec.SoftwareMajor = CInt(tmpRow.Item("SoftwareMajor"))
                            cRec.SoftwareMinor = CInt(tmpRow.Item("SoftwareMinor"))
                            cRec.SoftwareBuild = CInt(tmpRow.Item("SoftwareBuild"))
                            cRec.WasVerified = CBool(tmpRow.Item("WasVerified"))

                            ' Both tables have a OneWayFlag column, so the SELECT aliases them as
                            ' BoxFlag and ChannelFlag. If the device type marks one-way as global,
                            ' the box's flag applies to each of its channels; otherwise each
                            ' channel's own flag is used. If the device type is not valid,
                            ' OneWayFlag keeps the default value of dbChannelVolume.
                            If DEVINFO.IsValidDevice(tmpDevType) Then
                                If DEVINFO(tmpDevType).OneWayGlobal Then
                                    cRec.OneWayFlag = CBool(tmpRow("BoxFlag"))
                                Else
                                    cRec.OneWayFlag = CBool(tmpRow("ChannelFlag"))
                                End If
                            End If

                            With ChanRecs
                                .Add(cRec)
                            End With
                        Next
                    End If
                    ' Set after the table has been read, whatever the row count, so True means the
                    ' query succeeded rather than that rows were found.
                    mHasData = True
                End Using
            End If
            Return mHasData
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return mHasData
        End Try
    End Function
    ''' <summary>
    ''' True when the box has at least one channel with an empty dialcode. An error also yields
    ''' False, so a failed query looks the same as "no codes needed".
    ''' </summary>
    Public Function Channels_NeedsCodes(MacNum As String) As Boolean
        Try
            Dim tmpCmd As String
            Dim tmpCount As Integer
            Dim mRetVal As Boolean = False

            tmpCmd = "SELECT COUNT(*) FROM CHANNELS WHERE " &
                        "(dialcode='') AND " &
                        "(MacNum='" & FixString(MacNum) & "')"

            tmpCount = ExecuteIntQuery(tmpCmd)

            If tmpCount > 0 Then
                mRetVal = True
            End If
            Return mRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets CodecType to G711 on the box's channels. If a codec list is given, a condition that
    ''' Build_FieldMatchCond builds from it on CodecType further limits the update; with a null or
    ''' empty list, every channel of the box is set. True means the command ran; RecsChanged tells
    ''' whether any row was actually written.
    ''' </summary>
    Public Function Channels_ResetBadCodec(MacNum As String, ValidCodecs As List(Of DeviceEnums.Codecs), ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim tmpCmd As String
            Dim tmpCond As String

            RecsChanged = False

            tmpCmd = "UPDATE CHANNELS SET CodecType=" & DeviceEnums.Codecs.G711 & " " &
                        "WHERE (MacNum='" & FixString(MacNum) & "')"

            If (ValidCodecs IsNot Nothing) AndAlso (ValidCodecs.Count > 0) Then
                ' ConvertAll casts the enum values to Integer so they can be placed in the SQL
                ' condition.
                tmpCond = Build_FieldMatchCond("CodecType", ValidCodecs.ConvertAll(Function(x) CType(x, Integer)), False)
                tmpCmd &= " AND " & tmpCond
            End If

            If PerformCommand(tmpCmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds channels whose dialcode or Description contains the search text (LIKE '%text%'),
    ''' skipping boxes whose ScanState is StateIgnored. A blank search returns False with an empty
    ''' list. An unsupported category returns True with an empty list.
    ''' </summary>
    Public Function Channels_SearchByCategory(SearchString As String, catID As DeviceEnums.SearchCategories, ByRef Recs As List(Of dbSearchItem)) As Boolean
        Dim mRetVal As Boolean = True
        Try
            Dim tmpField As String
            Dim tmpCmd As String
            Dim tmpRow As DataRow
            Dim tmpRec As dbSearchItem

            Recs = New List(Of dbSearchItem)
            ' Trim makes a search of only spaces count as blank.
            SearchString = Trim(SearchString)
            If Len(SearchString) = 0 Then
                Return False
            End If

            ' The field name is concatenated into the SQL unquoted, so it comes only from this
            ' fixed set of column names, never from the caller.
            Select Case catID
                Case DeviceEnums.SearchCategories.DialCode
                    tmpField = "dialcode"
                Case DeviceEnums.SearchCategories.ChannelDesc
                    tmpField = "Description"
                Case Else
                    tmpField = ""
            End Select

            If tmpField.Length > 0 Then

                ' B.* supplies the box columns read below (MacNum, IPAddress, BoxName, DevType,
                ' ScanState, OneWayFlag, Channels), and C.<field> supplies the matched value.
                ' Results are ordered by that value, then by box and channel.
                tmpCmd = "SELECT B.*, C.Channel, C." & tmpField &
                    " FROM CHANNELS AS C" &
                    " INNER JOIN BOXES AS B ON C.MacNum=B.MacNum" &
                    " WHERE (B.ScanState <> " & DeviceEnums.ScanStates.StateIgnored & ") AND " &
                          "(C." & tmpField & " LIKE '%" & FixString(SearchString) & "%')" &
                    " ORDER BY C." & tmpField & ", C.MacNum, C.Channel"

                Using tmpTable As DataTable = FillDataTable("CHANNELS", tmpCmd)
                    For Each tmpRow In tmpTable.Rows
                        tmpRec = New dbSearchItem
                        tmpRec.MacNum = tmpRow("MacNum")
                        tmpRec.IPAddr = tmpRow("IPAddress")
                        tmpRec.BoxName = tmpRow("BoxName")
                        tmpRec.DevType = tmpRow("DevType")
                        tmpRec.ScanState = tmpRow("ScanState")
                        tmpRec.OneWayFlag = CBool(tmpRow("OneWayFlag"))
                        tmpRec.IndexValue = tmpRow("Channel")
                        tmpRec.IndexCount = tmpRow("Channels")
                        ' The matched column is read back by its bare name, which works because
                        ' only C contributes a column of that name to the result.
                        tmpRec.MatchValue = tmpRow(tmpField)
                        Recs.Add(tmpRec)
                    Next
                End Using
            End If

            Return mRetVal
        Catch ex As Exception
            mRetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' On an exception, any rows added before the failure are cleared, so the caller never
            ' gets a partial list. The early blank-search return leaves mRetVal True, but the list
            ' is already empty then.
            If (mRetVal = False) AndAlso (Recs IsNot Nothing) Then
                Recs.Clear()
            End If

        End Try
    End Function
    ''' <summary>
    ''' Writes both caller ID name and number for one channel. The result is True only if at least
    ''' one row was updated, so a missing MAC/channel pair and an exception both give False.
    ''' </summary>
    Public Function Channels_SetCIDFields(Rec As dbChannelCID) As Boolean
        Dim tmpCmd As String
        Dim mReturn As Boolean = False

        Try
            tmpCmd = "UPDATE CHANNELS" &
                        " SET" &
                            " cidname='" & FixString(Rec.CIDName) & "'," &
                            " cidnumber='" & FixString(Rec.CIDNumber) & "'" &
                        " WHERE" &
                            " (MacNum ='" & FixString(Rec.MacNum) & "')" &
                            " AND (Channel=" & Rec.Channel & ")"
            If PerformCommand(tmpCmd) > 0 Then
                mReturn = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return mReturn
    End Function
    ''' <summary>
    ''' Same as Channels_SetCIDFields but changes only the caller ID number.
    ''' </summary>
    Public Function Channels_SetCIDNumber(MacNum As String, Channel As Integer, CIDNumber As String) As Boolean
        Try
            Dim tmpCmd As String
            Dim mReturn As Boolean = False

            tmpCmd = "UPDATE CHANNELS SET cidnumber='" & FixString(CIDNumber) & "'" &
                        " WHERE (MacNum='" & FixString(MacNum) & "')" &
                        " AND (Channel=" & Channel & ")"

            If PerformCommand(tmpCmd) > 0 Then
                mReturn = True
            End If
            Return mReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The ? placeholders are positional, so the Add calls below must stay in the same order as the
    ''' ? marks in the SQL. The result is True only when exactly one row is updated; zero rows, or
    ''' more than one for the same MAC and channel, give False.
    ''' </summary>
    Public Function Channels_SetAudioStatus(Rec As dbChannel) As Boolean
        Try
            Dim tmpCmd As String

            Dim mReturn As Boolean = True

            If Rec Is Nothing Then
                Return False
            End If

            tmpCmd = "UPDATE CHANNELS" &
                    " SET AudioStatusEnabled=?," &
                        " AudioStatusAddress=?," &
                        " AudioStatusPort=?," &
                        " AudioStatusExtID=?" &
                    " WHERE" &
                        " (MacNum=?)" &
                        " AND (Channel=?)"

            Using tCMD As DbCommand = GetDbCommand(tmpCmd)
                ' Clearing first ensures only the six parameters added here are bound to the
                ' command.
                tCMD.Parameters.Clear()
                tCMD.Parameters.Add(GetDbParameter("@AudioStatusEnabled", Rec.AudioStatusEnabled))
                tCMD.Parameters.Add(GetDbParameter("@AudioStatusAddress", Rec.AudioStatusAddress))
                tCMD.Parameters.Add(GetDbParameter("@AudioStatusPort", Rec.AudioStatusPort))
                tCMD.Parameters.Add(GetDbParameter("@AudioStatusExtID", Rec.AudioStatusExtID))
                tCMD.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                tCMD.Parameters.Add(GetDbParameter("@Channel", Rec.Channel))
                If PerformCommand(tCMD) <> 1 Then
                    mReturn = False
                End If
            End Using
            Return mReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as Channels_SetAudioStatus for the two external-status columns. It binds four
    ''' positional parameters in SQL order and needs exactly one updated row for True.
    ''' </summary>
    Public Function Channels_SetExtStatus(Rec As dbChannel) As Boolean
        Try
            Dim tmpCmd As String

            Dim mReturn As Boolean = True

            If Rec Is Nothing Then
                Return False
            End If

            tmpCmd = "UPDATE CHANNELS" &
                    " SET ExtStatusEnabled=?," &
                        " ExtStatusBankID=?" &
                    " WHERE" &
                        " (MacNum=?)" &
                        " AND (Channel=?)"

            Using tCMD As DbCommand = GetDbCommand(tmpCmd)
                tCMD.Parameters.Clear()
                tCMD.Parameters.Add(GetDbParameter("@ExtStatusEnabled", Rec.ExtStatusEnabled))
                tCMD.Parameters.Add(GetDbParameter("@ExtStatusBankID", Rec.ExtStatusBankID))
                tCMD.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                tCMD.Parameters.Add(GetDbParameter("@Channel", Rec.Channel))
                If PerformCommand(tCMD) <> 1 Then
                    mReturn = False
                End If
            End Using
            Return mReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the channel's current LineOutFlag first. If it already equals the requested value, the
    ''' result is True with no write and RecsChanged False. Otherwise it updates the flag, and True
    ''' and RecsChanged are both set only if a row was changed.
    ''' </summary>
    Public Function Channels_SetLineOutFlag(MacNum As String, ChannelNum As Integer, LineOutFlag As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim tmpCmd As String
            Dim mReturn As Boolean = False

            RecsChanged = False

            tmpCmd = "SELECT LineOutFlag FROM CHANNELS WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                        "(Channel=" & ChannelNum & ")"
            Dim tmpFlag As Boolean = ExecuteBoolQuery(tmpCmd)

            If tmpFlag = LineOutFlag Then
                mReturn = True
            Else
                tmpCmd = "UPDATE CHANNELS SET LineOutFlag=" & FixBool(LineOutFlag) & " WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                        "(Channel=" & ChannelNum & ")"
                If PerformCommand(tmpCmd) > 0 Then
                    RecsChanged = True
                    mReturn = True
                End If
            End If

            Return mReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the flag on every channel of one box, touching only channels whose flag differs, so
    ''' RecsChanged reflects real changes. It then reports whether the box ended up consistent.
    ''' Setting True succeeds if at least one channel is now flagged, so a box with no channel rows
    ''' gives False. Setting False succeeds only if no flagged channel remains.
    ''' </summary>
    Public Function Channels_SetOneWayFlag(MacNum As String, OneWayFlag As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim mReturn As Boolean = False
            RecsChanged = False
            Dim tmpCmd As String = "UPDATE CHANNELS SET OneWayFlag=" & FixBool(OneWayFlag) & " WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                     BoolCond("OneWayFlag", Not OneWayFlag)

            If PerformCommand(tmpCmd) > 0 Then
                RecsChanged = True
            End If

            ' Checked after the update rather than taken from the row count, because a zero count
            ' can mean either "already set" or "no channels".
            Dim tmpFlag As Boolean = Channels_AnyOneWayFlags(MacNum)

            ' Taken together, these branches give mReturn = (tmpFlag = OneWayFlag).
            If OneWayFlag Then
                If tmpFlag Then
                    mReturn = True
                Else
                    mReturn = False
                End If
            Else
                If tmpFlag Then
                    mReturn = False
                Else
                    mReturn = True
                End If
            End If

            Return mReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Per-channel overload using the read-then-write pattern of Channels_SetLineOutFlag, so an
    ''' unchanged flag returns True without writing.
    ''' </summary>
    Public Function Channels_SetOneWayFlag(MacNum As String, ChannelNum As Integer, OneWayFlag As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim tmpCmd As String
            Dim mRetVal As Boolean = False
            RecsChanged = False

            tmpCmd = "SELECT OneWayFlag FROM CHANNELS WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & ChannelNum & ")"
            Dim tmpFlag As Boolean = ExecuteBoolQuery(tmpCmd)

            If tmpFlag = OneWayFlag Then
                mRetVal = True
            Else
                tmpCmd = "UPDATE CHANNELS SET OneWayFlag=" & FixBool(OneWayFlag) & " WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & ChannelNum & ")"
                If PerformCommand(tmpCmd) > 0 Then
                    RecsChanged = True
                    mRetVal = True
                End If
            End If
            Return mRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets one tone column, chosen by CondType, on the channels of loaded boxes that match the
    ''' device conditions for that type. ToneDetected, ToneMissing and any unlisted type leave the
    ''' name empty, so nothing runs and the result is False. AnyChanged is True if either the box
    ''' update or the channel update changed rows.
    ''' </summary>
    Public Function Channels_SetTone(CondType As DeviceEnums.DevConditionTypes, NewState As Boolean, ByRef AnyChanged As Boolean) As Boolean
        Try
            Dim mToneName As String
            Dim tmpCmd As String
            Dim tmpDevConds As String
            Dim mRetVal As Boolean = False
            AnyChanged = False

            mToneName = ""
            Select Case CondType
                Case DeviceEnums.DevConditionTypes.ChannelIncompleteMsg
                    mToneName = "IncompleteMsg"
                Case DeviceEnums.DevConditionTypes.ChannelPreAnnounce
                    mToneName = "preannounce"
                Case DeviceEnums.DevConditionTypes.ChannelRingbackTone
                    mToneName = "RingbackTone"
                Case DeviceEnums.DevConditionTypes.PrivacyTone
                    mToneName = "privacytone"
                Case DeviceEnums.DevConditionTypes.ChannelAuxInput
                    mToneName = "AuxInput"
                Case DeviceEnums.DevConditionTypes.ToneDetected
                Case DeviceEnums.DevConditionTypes.ToneMissing
            End Select
            If mToneName.Length > 0 Then
                ' No alias is passed, so the conditions apply directly to BOXES columns in both
                ' statements below.
                tmpDevConds = DevConds_Build(New DevConditionParams(CondType))
                If tmpDevConds.Length > 0 Then
                    ' This must run before the channel update. Its subquery finds boxes that still
                    ' have channels holding the old value, and once the channel update runs no
                    ' such channels remain, so no box would ever be marked. Boxes already marked
                    ' UpdateRequired are excluded, so the count reflects only newly marked boxes.
                    tmpCmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) &
                        " WHERE " & BoolCond("UpdateRequired", False) &
                        " AND (ScanState=" & DeviceEnums.ScanStates.StateLoaded & ")" &
                        " AND " & tmpDevConds &
                        " AND (MacNum IN (SELECT DISTINCT MacNum FROM CHANNELS WHERE " & BoolCond(mToneName, Not NewState) & "))"

                    If PerformCommand(tmpCmd) > 0 Then
                        AnyChanged = True
                    End If

                    ' Only channels still holding the opposite value are written, so a repeat call
                    ' changes nothing and leaves AnyChanged False.
                    tmpCmd = "UPDATE CHANNELS SET " & mToneName & "=" & FixBool(NewState) &
                        " WHERE " & BoolCond(mToneName, Not NewState) &
                        " AND (MacNum IN (SELECT MacNum FROM BOXES WHERE (ScanState=" & DeviceEnums.ScanStates.StateLoaded & ") AND " & tmpDevConds & "))"

                    If PerformCommand(tmpCmd) > 0 Then
                        AnyChanged = True
                    End If
                    ' True means both commands ran, whether or not any rows changed.
                    mRetVal = True
                End If
            End If

            Return mRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds one UPDATE that sets a volume column for each recognised volume-offset feature in
    ''' Items; other feature keys are ignored. For example, {VolOffset_RingTone: 3,
    ''' VolOffset_Privacy: -2} yields "UPDATE CHANNELS SET RingToneVolume=3, PrivacyVolume=-2 WHERE
    ''' ..." in dictionary order. If no key is recognised, no command runs and the result is False.
    ''' A null Items throws and is caught as False.
    ''' </summary>
    Public Function Channels_SetToneOffsets(MacNum As String,
                                            Channel As Integer,
                                            Items As Dictionary(Of DeviceEnums.FeatureTypes, Integer)) As Boolean
        Try
            Dim tmpCmd As String
            Dim RetVal As Boolean = False
            Dim Separate As Boolean = False

            If Items.Count > 0 Then
                tmpCmd = "UPDATE CHANNELS SET "
                Dim mToneName As String
                Dim feature As DeviceEnums.FeatureTypes
                Dim val As Integer

                With Items
                    For Each de As KeyValuePair(Of DeviceEnums.FeatureTypes, Integer) In Items
                        'Get the name of the DB field, based on the multical value

                        mToneName = String.Empty

                        feature = de.Key
                        val = de.Value

                        Select Case feature
                            Case DeviceEnums.FeatureTypes.VolOffset_RingTone
                                mToneName = "RingToneVolume"
                            Case DeviceEnums.FeatureTypes.VolOffset_Ringback
                                mToneName = "RingbackVolume"
                            Case DeviceEnums.FeatureTypes.VolOffset_Privacy
                                mToneName = "PrivacyVolume"
                            Case DeviceEnums.FeatureTypes.VolOffset_PreAnn
                                mToneName = "PreAnnVolume"
                        End Select

                        If String.IsNullOrWhiteSpace(mToneName) = False Then
                            ' Separate puts a comma before every column except the first, and it
                            ' also records whether any column was added.
                            If Separate Then tmpCmd &= ", "

                            tmpCmd &= mToneName & "=" & val
                            Separate = True
                        End If
                    Next
                End With

                tmpCmd &= " WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"

                ' Without a recognised column, the text would be "UPDATE CHANNELS SET  WHERE ...",
                ' so it is never executed.
                If Separate Then
                    If (PerformCommand(tmpCmd) > 0) Then
                        RetVal = True
                    End If
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
End Class
