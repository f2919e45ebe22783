' Reads a device's comma-separated configuration files into database record objects, each stamped
' with the device MAC taken from ReadVals. Every reader gets its file name from
' DataFiles.GetFileName and resolves it with GetFullPath. It then parses the file line by line,
' trims spaces and NUL characters, skips blank or short lines, and usually keeps only the first
' line for each key. Each reader replaces its output collections, returns False after logging any
' exception to Trace, and some set ReadVals.NeedsUpdate when stored values are dropped or missing.
' ReadMultiGroups chains three files: the groups file creates the records, and the names and scope
' files only update groups already created. ReadMulti848Inputs instead looks up key/value settings
' for caller-supplied input numbers in one whole-file buffer.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports ICSharpCode.SharpZipLib.Zip
Imports VoipDataAccess.DataItems
Imports Nortavio.LogWriters
Imports VoipDeviceInfo
Imports System.Linq

Partial Friend Class clsFileReader

#Region " Multicast sections"

    ''' <summary>
    ''' Builds group records keyed by group ID and, when HasGroupMembers is set, member records
    ''' keyed by the same ID. Both dictionaries are recreated, so anything the caller passed in is
    ''' discarded. A missing groups file gives empty dictionaries and True. A member parse failure
    ''' makes the result False, but reading carries on and the records collected so far are still
    ''' returned.
    ''' </summary>
    Private Function ReadMultiGroups(ByRef ReadVals As clsReadVals, _
                                     ByVal HasGroupMembers As Boolean, _
                                     ByVal HasGroupMulticast As Boolean, _
                                     ByVal HasScope As Boolean, _
                                     ByRef GroupRecs As Dictionary(Of String, dbGroup), _
                                     ByRef MemRecs As Dictionary(Of String, dbGroupMember)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String
        Dim Temp As String
        Dim mac As String
        Dim Group As String
        Dim GroupName As String
        Dim Scope As Integer
        Dim MulticastAddr As String
        Dim MulticastPort As Integer
        Dim SplitVals() As String
        ' Single NUL character used with String.Trim, because VB's Trim strips only spaces and
        ' would leave NUL padding on the group ID.
        Dim Separator() As Char = New Char(0) {}
        Dim MultiCastOffset As Integer
        Dim Chan As Integer
        Dim TextRd As StreamReader = Nothing
        Dim GroupRec As dbGroup = Nothing
        Dim MemRec As dbGroupMember = Nothing
        Dim blnRet As Boolean

        Try
            blnRet = True
            GroupRecs = New Dictionary(Of String, dbGroup)
            MemRecs = New Dictionary(Of String, dbGroupMember)
            mac = ReadVals.MacNum
            Chan = ReadVals.Channels

            Separator(0) = ControlChars.NullChar

            If blnRet Then
                ' The groups file must be read first, because the names and scope passes below
                ' only update groups it creates.
                sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Groups)

                ' Create a new file name from the old name and the template path.
                sFileName = GetFullPath(ReadVals, sFileName)

                If File.Exists(sFileName) Then
                    TextRd = File.OpenText(sFileName)

                    ' Peek returns -1 only at end of stream, so the loop reads every line,
                    ' including empty ones, which are skipped.
                    Do While TextRd.Peek <> -1
                        sReadBuf = TextRd.ReadLine
                        If sReadBuf.Length > 0 Then
                            SplitVals = Nothing

                            SplitVals = Split(sReadBuf, ",")

                            ' A group line needs at least an ID, a priority and one more field;
                            ' anything shorter is ignored without affecting the result.
                            If SplitVals.Length >= 3 Then
                                Group = Trim(SplitVals(0))
                                Group = Group.Trim(Separator)
                                ' Only non-empty IDs that pass IsDigitString become groups; lines
                                ' with other IDs are skipped entirely, including their members.
                                If Group.Length > 0 AndAlso IsDigitString(Group) Then

                                    ' If we already have this group, don't try to add it again
                                    If Not GroupRecs.ContainsKey(Group) Then
                                        ' Reset for every new group, so a group read without
                                        ' multicast support, or whose line has no multicast
                                        ' fields, ends with an empty address and port 0.
                                        MultiCastOffset = -1
                                        MulticastAddr = ""
                                        MulticastPort = 0

                                        If HasGroupMembers Or HasGroupMulticast Then
                                            MemRec = New dbGroupMember

                                            ' Member fields are parsed from index 2 onward using
                                            ' the channel count. The code below treats
                                            ' MultiCastOffset as the index just before the
                                            ' multicast fields. Because it starts at -1, which is
                                            ' below 5, no multicast values are read unless
                                            ' SetMemberValues changes it.
                                            If Not MemRec.SetMemberValues(SplitVals, False, Chan, 2, MultiCastOffset) Then
                                                ' The failure is only recorded here; the group
                                                ' record is still built and added below.
                                                blnRet = False
                                            Else
                                                ' A member record is stored only when the group
                                                ' actually has members. MacNum receives the fixed
                                                ' all-zero MAC text and the device's own MAC goes
                                                ' into ItemMac.
                                                If HasGroupMembers AndAlso MemRec.AnyMembers Then
                                                    MemRec.MacNum = "00-00-00-00-00-00"
                                                    MemRec.ItemMac = mac
                                                    MemRec.GroupID = Group
                                                    MemRecs.Add(Group, MemRec)
                                                End If
                                            End If

                                            If HasGroupMulticast Then
                                                ' We need to do this even if error reading from file so we can identify upgrades
                                                If MultiCastOffset >= 5 Then
                                                    ' multicast address was included
                                                    If MultiCastOffset + 2 <= UBound(SplitVals) Then
                                                        MulticastAddr = Trim(SplitVals(MultiCastOffset + 1))
                                                        ' Val yields 0 for non-numeric text, which the check
                                                        ' below treats as no port.
                                                        MulticastPort = Val(SplitVals(MultiCastOffset + 2))
                                                    End If
                                                End If

                                                ' An incomplete pair is cleared quietly. A complete
                                                ' pair whose address or port fails validation is
                                                ' also cleared, but it sets NeedsUpdate so the
                                                ' stored file is rewritten. The non-short-circuit Or
                                                ' evaluates both sides.
                                                If Len(MulticastAddr) = 0 Or MulticastPort <= 0 Then
                                                    MulticastAddr = ""
                                                    MulticastPort = 0
                                                ElseIf Not ValidMulticast(MulticastAddr, True) Then
                                                    MulticastAddr = ""
                                                    MulticastPort = 0
                                                    ReadVals.NeedsUpdate = True
                                                ElseIf Not ValidPort(CStr(MulticastPort)) Then
                                                    MulticastAddr = ""
                                                    MulticastPort = 0
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                            End If
                                        End If

                                        ' Every accepted group gets a record even when member
                                        ' parsing failed. The name and scope stay empty or 0 until
                                        ' the later passes fill them in.
                                        GroupRec = New dbGroup
                                        GroupRec.MacNum = mac
                                        GroupRec.GroupID = Group
                                        GroupRec.GroupName = ""
                                        ' Val makes a non-numeric priority 0.
                                        GroupRec.Priority = Val(SplitVals(1))

                                        GroupRec.MulticastAddr = MulticastAddr
                                        GroupRec.MulticastPort = MulticastPort
                                        GroupRec.ScopeID = 0

                                        ' ContainsKey was checked above, so Add cannot throw on a
                                        ' duplicate ID; later lines for an existing ID are
                                        ' ignored.
                                        GroupRecs.Add(Group, GroupRec)
                                    End If
                                End If
                            End If
                        End If
                    Loop

                    ' The reader is closed and cleared here so that the Finally block does not
                    ' close it twice, and so the variable can be reused for the next file.
                    TextRd.Close()
                    TextRd = Nothing

                    ' Names and scopes only attach to existing groups, so both files are skipped
                    ' when no groups were read.
                    If GroupRecs.Count > 0 Then
                        sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.GroupNames)

                        ' Create a new file name from the old name and the template path.
                        sFileName = GetFullPath(ReadVals, sFileName)

                        If File.Exists(sFileName) Then
                            TextRd = File.OpenText(sFileName)

                            Do While TextRd.Peek <> -1
                                sReadBuf = TextRd.ReadLine
                                If sReadBuf.Length > 0 Then
                                    SplitVals = Nothing

                                    SplitVals = Split(sReadBuf, ",")

                                    If SplitVals.Length >= 2 Then
                                        Group = Trim(SplitVals(0))
                                        Group = Group.Trim(Separator)
                                        Temp = Trim(SplitVals(1))
                                        ' Names for unknown group IDs, or empty names, are
                                        ' ignored. A later name line for the same group overwrites
                                        ' an earlier one, unlike the first-wins rule of the groups
                                        ' file.
                                        If Len(Group) > 0 And Len(Temp) > 0 _
                                        AndAlso GroupRecs.ContainsKey(Group) Then
                                            GroupRecs(Group).GroupName = Temp
                                        End If
                                    End If
                                End If
                            Loop

                            TextRd.Close()
                            TextRd = Nothing
                        End If

                        ' Scope data is read only when the device supports it; otherwise every
                        ' ScopeID stays 0.
                        If HasScope Then
                            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.GroupScope)

                            ' Create a new file name from the old name and the template path.
                            sFileName = GetFullPath(ReadVals, sFileName)

                            If File.Exists(sFileName) Then
                                TextRd = File.OpenText(sFileName)

                                Do While TextRd.Peek <> -1
                                    sReadBuf = TextRd.ReadLine
                                    If sReadBuf.Length > 0 Then
                                        SplitVals = Nothing

                                        SplitVals = Split(sReadBuf, ",")

                                        If SplitVals.Length >= 2 Then
                                            Group = Trim(SplitVals(0))
                                            Group = Group.Trim(Separator)
                                            ' Val turns a missing or non-numeric scope into 0,
                                            ' which the next check rejects.
                                            Scope = Val(Trim(SplitVals(1)))
                                            ' A positive scope takes precedence over multicast.
                                            ' For example, a group read with port 5000 followed by
                                            ' the scope line "12,3" ends with ScopeID 3, an empty
                                            ' address and port 0, and NeedsUpdate is set. A group
                                            ' therefore never keeps both a scope and multicast
                                            ' settings.
                                            If Len(Group) > 0 And Scope > 0 _
                                            AndAlso GroupRecs.ContainsKey(Group) Then
                                                GroupRecs(Group).ScopeID = Scope
                                                If Len(GroupRecs(Group).MulticastAddr) > 0 Or _
                                                 GroupRecs(Group).MulticastPort > 0 Then
                                                    GroupRecs(Group).MulticastAddr = ""
                                                    GroupRecs(Group).MulticastPort = 0
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Loop

                                TextRd.Close()
                                TextRd = Nothing
                            End If
                        End If

                    End If
                End If
            End If

            ' True unless a member line failed to parse.
            Return blnRet

        Catch ex As Exception
            ' The output dictionaries keep whatever was added before the exception, but the False
            ' result tells the caller not to rely on them.
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            ' Only reached with an open reader when an exception stopped a read loop; on the
            ' normal path each reader was already closed and set to Nothing.
            If TextRd IsNot Nothing Then
                TextRd.Close()
                TextRd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Collects the distinct digit-only codes found in the first field of each non-blank line of
    ''' the used-codes file. The result is assigned through the function name: it is set to True
    ''' first, and only an exception changes it to False. A missing file gives an empty set and
    ''' True.
    ''' </summary>
    Private Function ReadMultiUsedCodes(ByRef ReadVals As clsReadVals, ByRef Codes As HashSet(Of String)) As Boolean
        Try
            ReadMultiUsedCodes = True
            Codes = New HashSet(Of String)()

            Dim sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.UsedCodes)
            sFileName = GetFullPath(ReadVals, sFileName)

            If File.Exists(sFileName) Then
                ' Using disposes the reader on every path, so no Finally block is needed here.
                Using TextRd As StreamReader = File.OpenText(sFileName)
                    Dim sReadBuf As String
                    Dim Code As String
                    Do While TextRd.Peek <> -1
                        sReadBuf = TextRd.ReadLine()
                        If Not String.IsNullOrWhiteSpace(sReadBuf) Then
                            Dim SplitVals() As String = Nothing
                            SplitVals = Split(sReadBuf, ",")

                            If SplitVals.Length >= 1 Then
                                Code = Trim(SplitVals(0))
                                ' Surrounding fields are ignored; only the trimmed first field
                                ' counts, and HashSet.Add ignores codes already present.
                                If Not String.IsNullOrWhiteSpace(Code) AndAlso IsDigitString(Code) Then
                                    Codes.Add(Code)
                                End If
                            End If
                        End If
                    Loop
                End Using
            End If
        Catch ex As Exception
            ReadMultiUsedCodes = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Builds one static-cache record per distinct dial code, in file order. The first line for a
    ''' code wins and later lines with the same code are dropped. A missing file gives an empty list
    ''' and True.
    ''' </summary>
    Private Function ReadMultiStaticCache(ByRef ReadVals As clsReadVals, ByRef Recs As List(Of dbStaticCache)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String
        Dim mac As String
        Dim DialCode As String
        Dim IPAddr As String
        Dim Separator() As Char = New Char(0) {}
        Dim TextRd As StreamReader = Nothing
        Dim SplitVals() As String
        Dim Rec As dbStaticCache = Nothing
        Dim blnRet As Boolean
        Dim Codes As HashSet(Of String)

        Try
            blnRet = True
            Recs = New List(Of dbStaticCache)
            ' Local set of dial codes already added, used only for duplicate detection within this
            ' file.
            Codes = New HashSet(Of String)
            ' NUL trim character, as in ReadMultiGroups, applied to the dial code only.
            Separator(0) = ControlChars.NullChar

            mac = ReadVals.MacNum

            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Cache)

            ' Create a new file name from the old name and the template path.
            sFileName = GetFullPath(ReadVals, sFileName)

            If File.Exists(sFileName) Then
                TextRd = File.OpenText(sFileName)

                Do While TextRd.Peek <> -1
                    sReadBuf = TextRd.ReadLine
                    If sReadBuf.Length > 0 Then

                        SplitVals = Nothing

                        SplitVals = Split(sReadBuf, ",")

                        ' Each line needs the dial code, IP address, channel and device type;
                        ' extra fields are ignored and shorter lines are skipped.
                        If SplitVals.Length >= 4 Then
                            DialCode = Trim(SplitVals(0))
                            DialCode = DialCode.Trim(Separator)
                            IPAddr = Trim(SplitVals(1))
                            ' The dial code must be digits and not yet seen; the IP field only has
                            ' to be non-empty. The non-short-circuit And evaluates both length
                            ' checks before the AndAlso conditions.
                            If DialCode.Length > 0 And IPAddr.Length > 0 _
                            AndAlso IsDigitString(DialCode) _
                            AndAlso Not Codes.Contains(DialCode) Then
                                Rec = New dbStaticCache
                                Rec.MacNum = mac
                                Rec.DialCode = DialCode
                                Rec.IPAddr = IPAddr

                                ' Val converts the channel and type, so non-numeric text becomes 0
                                ' rather than rejecting the line.
                                Rec.Channel = Val(SplitVals(2))
                                Rec.DevType = Val(SplitVals(3))

                                Recs.Add(Rec)
                                ' Recorded after the Add so that any later line with this code
                                ' fails the Contains check above.
                                Codes.Add(DialCode)
                            End If
                        End If
                    End If
                Loop

                TextRd.Close()
                TextRd = Nothing
            End If

            Return blnRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            If TextRd IsNot Nothing Then
                TextRd.Close()
                TextRd = Nothing
            End If
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Reads caller-ID ringing ranges as FromMin, FromMax and destination strings. Unlike the other
    ''' readers, a missing file returns False, with an empty list. The first line for each exact
    ''' FromMin/FromMax pair wins. Values stay text and are never compared numerically, so "0100"
    ''' and "100" count as different ranges.
    ''' </summary>
    Private Function ReadMultiCIDRinging(ByRef ReadVals As clsReadVals, ByRef CIDRecs As List(Of dbCIDRinging)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String
        Dim mac As String
        Dim FromMin As String
        Dim FromMax As String
        Dim DestCode As String
        Dim Key As String
        Dim TextRd As StreamReader = Nothing
        Dim SplitVals() As String
        Dim Rec As dbCIDRinging = Nothing
        Dim blnRet As Boolean
        Dim Keys As HashSet(Of String) = Nothing

        Try
            blnRet = True
            CIDRecs = New List(Of dbCIDRinging)

            mac = ReadVals.MacNum

            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.CIDRinging)
            ' Create a new file name from the old name and the template path.
            sFileName = GetFullPath(ReadVals, sFileName)

            If Not File.Exists(sFileName) Then
                blnRet = False
            Else
                TextRd = File.OpenText(sFileName)
                ' Tracks the ranges already added, so that a second line with the same bounds but
                ' another destination is dropped.
                Keys = New HashSet(Of String)

                Do While TextRd.Peek <> -1
                    sReadBuf = TextRd.ReadLine
                    If sReadBuf.Length > 0 Then

                        SplitVals = Nothing

                        SplitVals = Split(sReadBuf, ",")

                        If SplitVals.Length >= 3 Then
                            FromMin = Trim(SplitVals(0))
                            FromMax = Trim(SplitVals(1))
                            DestCode = Trim(SplitVals(2))
                            ' All three fields must be non-empty; none is checked for digits.
                            If FromMin.Length > 0 And FromMax.Length > 0 And DestCode.Length > 0 Then
                                ' The separator keeps different pairs apart: "1","23" gives "1;23"
                                ' and "12","3" gives "12;3", whereas plain concatenation would
                                ' give "123" for both.
                                Key = String.Concat(FromMin, ";", FromMax)
                                If Not Keys.Contains(Key) Then
                                    Keys.Add(Key)
                                    Rec = New dbCIDRinging
                                    Rec.MacNum = mac
                                    Rec.FromMin = FromMin
                                    Rec.FromMax = FromMax
                                    Rec.Destination = DestCode

                                    CIDRecs.Add(Rec)
                                End If
                            End If
                        End If
                    End If
                Loop

                TextRd.Close()
                TextRd = Nothing
            End If

            Return blnRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            If TextRd IsNot Nothing Then
                TextRd.Close()
                TextRd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads dial-code translations, mapping a source code to a destination code. Only the first
    ''' line for each source code is kept. A missing file gives an empty list and True. Neither code
    ''' is checked for digits, so any non-empty text is accepted.
    ''' </summary>
    Private Function ReadMultiCodeTrans(ByRef ReadVals As clsReadVals, ByRef TransRecs As List(Of dbCodeTrans)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String
        Dim mac As String
        Dim SourceCode As String
        Dim DestCode As String
        Dim TextRd As StreamReader = Nothing
        Dim SplitVals() As String
        Dim Rec As dbCodeTrans = Nothing
        Dim blnRet As Boolean
        Dim Codes As HashSet(Of String) = Nothing

        Try
            blnRet = True
            TransRecs = New List(Of dbCodeTrans)

            mac = ReadVals.MacNum

            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.CodeTrans)
            ' Create a new file name from the old name and the template path.
            sFileName = GetFullPath(ReadVals, sFileName)

            If File.Exists(sFileName) Then
                TextRd = File.OpenText(sFileName)

                ' We only want to add the first instance of a code, so track all added codes
                Codes = New HashSet(Of String)

                Do While TextRd.Peek <> -1
                    sReadBuf = TextRd.ReadLine
                    If sReadBuf.Length > 0 Then

                        SplitVals = Nothing

                        SplitVals = Split(sReadBuf, ",")

                        ' Both fields are needed; anything after the second field is ignored.
                        If SplitVals.Length >= 2 Then
                            SourceCode = Trim(SplitVals(0))
                            DestCode = Trim(SplitVals(1))
                            ' Duplicate detection uses the trimmed source code only, so "200,300"
                            ' followed by "200,400" keeps only the mapping to 300.
                            If SourceCode.Length > 0 And DestCode.Length > 0 _
                            AndAlso Not Codes.Contains(SourceCode) Then
                                Codes.Add(SourceCode)
                                Rec = New dbCodeTrans
                                Rec.MacNum = mac
                                Rec.DialCode = SourceCode
                                Rec.Destination = DestCode

                                TransRecs.Add(Rec)
                            End If
                        End If
                    End If
                Loop

                TextRd.Close()
                TextRd = Nothing
            End If

            Return blnRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            If TextRd IsNot Nothing Then
                TextRd.Close()
                TextRd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole comments file as free text, capped at 1000 characters. A missing file gives
    ''' empty comments and True; if ReadCompleteFile fails, the result is False and Comments stays
    ''' empty.
    ''' </summary>
    Private Function ReadMultiComments(ByRef ReadVals As clsReadVals, ByRef Comments As String) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String = ""
        Dim blnRet As Boolean

        Try
            blnRet = True
            Comments = ""

            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Comments)

            ' Create a new file name from the old name and the template path.
            sFileName = GetFullPath(ReadVals, sFileName)

            If File.Exists(sFileName) Then
                ' ReadCompleteFile reports success through its return value and fills sReadBuf
                ' through its second argument.
                If Not ReadCompleteFile(sFileName, sReadBuf) Then
                    blnRet = False
                ElseIf Len(sReadBuf) > 1000 Then
                    ' Mid is 1-based, so this keeps characters 1 to 1000; for example, a
                    ' 1500-character file yields its first 1000 characters.
                    Comments = Mid(sReadBuf, 1, 1000)
                Else
                    Comments = sReadBuf
                End If
            End If

            Return blnRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        End Try

    End Function

#Region " VIP-18 sections"
    ''' <summary>
    ''' Reads control groups, one line per group. The first field is a digit-only dial code, the
    ''' optional second field is a group name, and any further fields are members written as
    ''' "code-relay". Each distinct dial code gives one group record, and each accepted member gives
    ''' a member record linked back to it by DialCode. A missing file gives empty lists and True.
    ''' </summary>
    Private Function ReadMultiControlGroups(ByRef ReadVals As clsReadVals, _
                                        ByRef EntryRecs As List(Of dbControlGroup), _
                                        ByRef MemRecs As List(Of dbControlGroupMems)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String
        Dim mac As String
        Dim DialCode As String
        Dim GroupName As String
        Dim Member As String
        Dim Temp As String
        Dim SplitVals() As String
        Dim Offset As Integer
        Dim I As Integer
        Dim Separator() As Char = New Char(0) {}
        Dim TextRd As StreamReader = Nothing
        Dim EntryRec As dbControlGroup = Nothing
        Dim MemRec As dbControlGroupMems = Nothing
        Dim blnRet As Boolean
        Dim Dialcodes As HashSet(Of String)
        Dim Members As HashSet(Of String)

        Try
            blnRet = True
            EntryRecs = New List(Of dbControlGroup)
            MemRecs = New List(Of dbControlGroupMems)

            Members = New HashSet(Of String)
            ' Dial codes of groups already added; a repeated dial code drops the whole line,
            ' members included.
            Dialcodes = New HashSet(Of String)
            Separator(0) = ControlChars.NullChar

            mac = ReadVals.MacNum

            sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Group848)

            ' Create a new file name from the old name and the template path.
            sFileName = GetFullPath(ReadVals, sFileName)

            If File.Exists(sFileName) Then
                TextRd = File.OpenText(sFileName)

                Do While TextRd.Peek <> -1
                    sReadBuf = TextRd.ReadLine
                    ' Cleared on every line, so member duplicate checks and the member count apply
                    ' per group. The same member can therefore appear in several groups.
                    Members.Clear()

                    If sReadBuf.Length > 0 Then
                        SplitVals = Nothing

                        SplitVals = Split(sReadBuf, ",")

                        If SplitVals.Length >= 1 Then
                            DialCode = Trim(SplitVals(0))
                            DialCode = DialCode.Trim(Separator)
                            ' Skip duplicate dial codes
                            If DialCode.Length > 0 AndAlso IsDigitString(DialCode) AndAlso Not Dialcodes.Contains(DialCode) Then
                                GroupName = ""
                                ' A line with only a dial code still creates a group, with an
                                ' empty name and no members.
                                If SplitVals.Length >= 2 Then
                                    GroupName = Trim(SplitVals(1))
                                End If

                                EntryRec = New dbControlGroup
                                EntryRec.DialCode = DialCode
                                EntryRec.GroupName = GroupName

                                If SplitVals.Length >= 3 Then
                                    For I = 2 To UBound(SplitVals)
                                        Member = Trim(SplitVals(I))
                                        If Len(Member) > 0 Then
                                            ' InStr is 1-based and returns the position of the
                                            ' first hyphen, or 0 if there is none. For "205-3" it
                                            ' returns 4, giving DestCode "205" and relay 3. "-3",
                                            ' "205-" and "2053" are rejected by the check below.
                                            Offset = InStr(Member, "-")
                                            ' Make sure we don't have a bad format or a duplicate member or a duplicate dial code
                                            If Offset > 1 And Offset < Len(Member) AndAlso Not Members.Contains(Member) Then
                                                MemRec = New dbControlGroupMems
                                                MemRec.DialCode = DialCode
                                                MemRec.DestCode = Mid(Member, 1, Offset - 1)
                                                ' Val reads leading digits only, so "205-3a" gives
                                                ' relay 3, and "205-x" gives 0.
                                                MemRec.DestRelay = Val(Mid(Member, Offset + 1))
                                                ' Always assume member is a stereo input until told otherwise
                                                MemRec.DestFormat = DeviceEnums.CodeMapFormats.Relay

                                                MemRecs.Add(MemRec)
                                                Members.Add(Member)
                                            End If
                                        End If
                                    Next I
                                End If

                                ' Equals the number of member records added for this line, because
                                ' Members was cleared at the top of the loop.
                                EntryRec.NumMembers = Members.Count

                                EntryRecs.Add(EntryRec)
                                ' Recorded after the group is added so that later lines with the
                                ' same code are skipped.
                                Dialcodes.Add(DialCode)
                            End If
                        End If
                    End If
                Loop

                TextRd.Close()
                TextRd = Nothing
            End If

            Return blnRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            If TextRd IsNot Nothing Then
                TextRd.Close()
                TextRd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds one input record per number in InputNums, in list order, by looking up "sw&lt;N&gt;_"
    ''' and "ctlGrp&lt;N&gt;_" keys in the whole text of one settings file. Repeated numbers give
    ''' repeated records. An empty list returns an empty list and True without touching the file. A
    ''' failed ReadCompleteFile returns False, also with an empty list.
    ''' </summary>
    Private Function ReadMulti848Inputs(ByRef ReadVals As clsReadVals, ByRef InputRecs As List(Of dbInput848), ByVal InputNums As List(Of Integer)) As Boolean

        Dim sFileName As String
        Dim sReadBuf As String = ""
        Dim mac As String
        Dim Key As String
        Dim Value As String
        Dim Num As Integer
        Dim I As Integer
        Dim InputCount As Integer
        Dim DestDial As String
        Dim PosGroupNode As Boolean
        Dim InputRec As dbInput848
        Dim sTemp As String
        Dim Offset As Integer
        Dim iFormat As Integer
        Dim blnFound As Boolean
        Dim blnRet As Boolean

        Try
            blnRet = True
            InputRecs = New List(Of dbInput848)

            mac = ReadVals.MacNum

            InputCount = InputNums.Count

            If InputCount > 0 Then
                sFileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Dev848)

                ' Create a new file name from the old name and the template path.
                sFileName = GetFullPath(ReadVals, sFileName)

                If Not ReadCompleteFile(sFileName, sReadBuf) Then
                    blnRet = False
                Else
                    For I = 0 To InputCount - 1

                        Num = InputNums(I)

                        InputRec = New dbInput848
                        ' Runs before any assignment, so fields the lookups below leave unset keep
                        ' whatever InitDefaults gives them, including the destination fields when
                        ' DestDial is blank or malformed.
                        Call InitDefaults(InputRec)

                        InputRec.MacNum = mac
                        InputRec.InputNum = Num

                        InputRec.Description = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_name")
                        InputRec.Priority = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_priority")
                        InputRec.SendState = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_sendGoNonDefState")

                        sTemp = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_groupHandshake")
                        ' Only the exact text "ENABLED" gives True; any other value, or a missing
                        ' key, gives False.
                        InputRec.GroupHandshake = (sTemp = "ENABLED")

                        ' Dial code write was removed, so read value if one is present (will be blank except if belongs to a group)
                        DestDial = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_destDial")

                        ' Relay is the fallback format when destFormat is missing, empty or not
                        ' all digits.
                        blnFound = False
                        iFormat = DeviceEnums.CodeMapFormats.Relay
                        ' The overload taking blnFound reports whether the key exists, separately
                        ' from whether its value is empty.
                        Value = GetItemValue(sReadBuf, "sw" & CStr(Num) & "_destFormat", blnFound)

                        ' The stored format is used only when the key exists and holds only
                        ' digits. Otherwise a routed input stays Relay.
                        If blnFound AndAlso Len(Value) > 0 AndAlso AllDigits(Value) Then iFormat = CInt(Val(Value))

                        ' A blank DestDial leaves the destination at its defaults. A hyphen in the
                        ' first or last position matches neither branch below, so those defaults
                        ' are kept too.
                        If Not String.IsNullOrWhiteSpace(DestDial) Then
                            ' Parse out the relay so we can decided if this input belongs to a group
                            Offset = InStr(DestDial, "-")

                            ' Offset 0 means there is no hyphen, so the destination is a group.
                            ' The relay is 0 and the format is forced to CtrlGroup, whatever
                            ' destFormat held.
                            If Offset = 0 Then
                                ' No relay, this is a group
                                InputRec.DestCode = DestDial
                                InputRec.DestRelay = 0
                                InputRec.DestGroup = True
                                InputRec.DestFormat = DeviceEnums.CodeMapFormats.CtrlGroup
                            ElseIf Offset > 1 And Offset < Len(DestDial) Then
                                InputRec.DestCode = Mid(DestDial, 1, Offset - 1)
                                InputRec.DestRelay = Val(Mid(DestDial, Offset + 1))
                                InputRec.DestGroup = False
                                InputRec.DestFormat = iFormat
                            End If
                        End If

                        Key = "sw" & CStr(Num) & "_resendInterval"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        ' An empty or missing interval becomes 30. NeedsUpdate is set only when
                        ' the key is absent altogether, so a key that is present but blank gets
                        ' the default without forcing a rewrite.
                        If Len(Value) > 0 Then
                            InputRec.ResendInterval = Val(Value)
                        Else
                            ' missing so add default, set to rewrite values
                            InputRec.ResendInterval = 30
                            If Not blnFound Then ReadVals.NeedsUpdate = True
                        End If

                        Key = "sw" & CStr(Num) & "_resendChkInterval"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        ' Same rule as the resend interval, but the fallback is 0.
                        If Len(Value) > 0 Then
                            InputRec.ResendCheck = Val(Value)
                        Else
                            InputRec.ResendCheck = 0
                            If Not blnFound Then ReadVals.NeedsUpdate = True
                        End If

                        Key = "sw" & CStr(Num) & "_bootDelayDuration"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        ' From here on, a missing or blank setting falls back to a fixed default
                        ' (60 for boot delay, 5 for both activation times, 0 otherwise). Unlike
                        ' the two resend settings above, these fallbacks never set NeedsUpdate.
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the boot delay
                            InputRec.BootDelay = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.BootDelay = 60
                        End If

                        Key = "sw" & CStr(Num) & "_validityDelay"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the validity delay
                            InputRec.ValidityDelay = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.ValidityDelay = 0
                        End If

                        ' The activation times use the "ctlGrp" prefix with the same input number
                        ' as the "sw" keys.
                        Key = "ctlGrp" & CStr(Num) & "_SIPactivationTime"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the SIP active time
                            InputRec.SIPActiveTime = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.SIPActiveTime = 5
                        End If

                        Key = "ctlGrp" & CStr(Num) & "_VPHactivationTime"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the VPHmin active time
                            InputRec.VPHActiveTime = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.VPHActiveTime = 5
                        End If

                        Key = "sw" & CStr(Num) & "_activationTime"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            InputRec.BaseActiveTime = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.BaseActiveTime = 0
                        End If

                        Key = "sw" & CStr(Num) & "_ctlMode"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the control mode
                            InputRec.CtlMode = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.CtlMode = 0
                        End If

                        Key = "sw" & CStr(Num) & "_deactivationMode"
                        Value = GetItemValue(sReadBuf, Key, blnFound)
                        If blnFound AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                            ' Found the deactivation mode
                            InputRec.DeactivateMode = Val(Value)
                        Else
                            ' Need to add this back in
                            InputRec.DeactivateMode = 0
                        End If

                        ' The record is added whatever was found, so every requested input number
                        ' produces exactly one record.
                        InputRecs.Add(InputRec)
                    Next
                End If
            End If

            Return blnRet

        Catch ex As Exception
            ' Records built before the exception stay in InputRecs, but the False result tells the
            ' caller not to rely on them.
            Trace.WriteLine(ex.ToString)

            Return False
        End Try

    End Function
#End Region

End Class
