' Reads a device's SIP trunk text file into one channel record, one control record and lists of
' extension, audio-group and backup-server records. It scans the file line by line, and section
' headers decide where each key=value line goes: [SIPTRUNK] lines fill the channel and control
' records, and each [SIPEXT] section builds one extension. When the device version supports it, an
' engineering file is read first for a few timer and message values, and the trunk file can later
' overwrite them. Inside an extension, an npage count switches the reader into collecting the
' following bare lines as audio-group IDs. A missing trunk file or any exception makes the
' function return False.
Option Strict On
Option Explicit On
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class clsFileReader
    ''' <summary>
    ''' All five ByRef outputs are replaced with new objects, so the caller's earlier contents are
    ''' discarded. HasSingleExt selects the old layout: one extension numbered 1, filled from
    ''' [SIPTRUNK] keys and kept across headers. In the new layout, extensions are numbered upward
    ''' from NextExtNum. NextExtNum is ByVal, so the caller never sees it advance.
    ''' </summary>
    Private Function ReadMultiSIPTrunk(ByRef ReadVals As clsReadVals, ByVal HasSingleExt As Boolean,
                                       ByVal NextExtNum As Integer, ByRef SIPRec As dbSIPChannel,
                                       ByRef ExtRecs As List(Of dbSIPExtension), ByRef CtrlRec As dbSIPControl,
                                       ByRef GroupRecs As List(Of dbSIPAudioGroup),
                                       ByRef ServerRecs As List(Of dbSIPServer)) As Boolean
        Dim idx As Integer
        Dim Line As String
        Dim Keyword As String
        Dim Value As String
        Dim Success As Boolean
        Dim ItemFound As Boolean
        Dim SIPRecFound As Boolean
        Dim ExtRecFound As Boolean
        Dim FileName As String
        Dim SIPEngFileName As String
        Dim RecCount As Integer
        Dim GroupID As String
        Dim MacNum As String
        Dim DevType As Integer
        Dim VersObj As Version
        Dim ExtReadDone As Boolean
        ' Uppercased extension IDs already accepted, so a later section repeating an ID in any
        ' letter case is dropped.
        Dim UserExtensions As New HashSet(Of String)
        Dim CurExtRec As dbSIPExtension = Nothing
        Dim CurServerRec As dbSIPServer = Nothing
        Dim CurGroupRec As dbSIPAudioGroup = Nothing
        Dim InactivityTimeout As Integer   'in minutes
        Dim CallTimer As Integer   'in minutes
        ' Holds a backupproxyaddress only until the end of the next loop pass, so the address and
        ' port lines must be adjacent for a server record to be created.
        Dim TmpServerAddress As String = ""
        Dim TmpServerPort As Integer
        Dim PlayCount As Integer
        Dim SIPEngFileData As String = ""
        Dim SIPEngValue As String
        Dim rsFileReader As StreamReader = Nothing
        ' Group IDs already stored for the current extension; it removes duplicates and caps the
        ' list at 50.
        Dim CurExtAudGroups As New HashSet(Of String)
        Dim GroupsRead As Integer
        Dim GroupsExpected As Integer
        ' True only for the loop pass that read the npage line, so that this line is not itself
        ' taken as a group ID.
        Dim NeedGroupCount As Boolean

        Try

            Success = True
            SIPEngFileData = String.Empty
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj
            ' Outputs are created before the file check, so even a False return hands back empty,
            ' non-Nothing lists.
            SIPRec = New dbSIPChannel
            CtrlRec = New dbSIPControl
            ExtRecs = New List(Of dbSIPExtension)
            GroupRecs = New List(Of dbSIPAudioGroup)
            ServerRecs = New List(Of dbSIPServer)

            'SIPTRUNK.txt
            FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.SIPTrunk)
            FileName = GetFullPath(ReadVals, FileName)

            If Not File.Exists(FileName) Then

                'there's no SIPTRUNK file, so skip this record
                Success = False
                GoTo TryExit

            End If

            SIPRecFound = False
            ExtRecFound = False
            ExtReadDone = False
            NeedGroupCount = False
            ' Backup server IDs are numbered 1, 2, ... in the order the pairs are found.
            RecCount = 1
            TmpServerAddress = ""
            CurServerRec = Nothing
            ' Device defaults, replaced by inactivitytimeout and connectiontimeout in [SIPTRUNK].
            ' Only extensions opened by a [SIPEXT] header after those lines inherit the new
            ' values, so section order matters.
            InactivityTimeout = DEVINFO(DevType).DefaultIdleTimeout
            CallTimer = DEVINFO(DevType).DefaultCallTimer

            Call InitDefaults(SIPRec, DevType, SIP_TRUNK_CHANNEL)
            SIPRec.MacNum = MacNum
            SIPRec.Channel = SIP_TRUNK_CHANNEL

            Call InitDefaults(CtrlRec, SIP_TRUNK_CHANNEL)
            CtrlRec.MacNum = MacNum

            ' In this mode ExtRecFound is cleared at the first header, and the extension branch
            ' below is skipped. The record therefore changes only through the preann, fwdbusy and
            ' callpriority keys of [SIPTRUNK].
            If HasSingleExt Then

                'there's no [SIPEXTxxx] section for the first ext (old file format)
                ExtRecFound = True
                CurExtRec = New dbSIPExtension
                Call InitDefaults(CurExtRec, DevType, VersObj)
                CurExtRec.MacNum = MacNum
                CurExtRec.Channel = SIP_TRUNK_CHANNEL
                CurExtRec.ExtensionNum = 1

            End If

            ' These values are set before the trunk file is parsed, so matching trunk keys
            ' override them. Empty numeric values are ignored, but a found busymessage is copied
            ' even when it is empty.
            If DEVINFO(DevType).SIPEngConvert.HasFeature(VersObj) Then

                'SIPEng.txt
                SIPEngFileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.EngineerDebug)
                SIPEngFileName = GetFullPath(ReadVals, SIPEngFileName)

                If Me.ReadCompleteFile(SIPEngFileName, SIPEngFileData) Then

                    SIPEngValue = Me.GetItemValue(SIPEngFileData, "optionstimer", ItemFound)

                    If ItemFound And Len(SIPEngValue) > 0 Then

                        SIPRec.OptionsTimer = CInt(Val(SIPEngValue))

                    End If

                    SIPEngValue = Me.GetItemValue(SIPEngFileData, "keepalivetimer", ItemFound)

                    If ItemFound And Len(SIPEngValue) > 0 Then

                        SIPRec.KeepAliveTimer = CInt(Val(SIPEngValue))

                    End If

                    SIPEngValue = Me.GetItemValue(SIPEngFileData, "busymessage", ItemFound)

                    If ItemFound Then

                        SIPRec.BusyMessage = SIPEngValue

                    End If

                End If

            End If

            ' Opened only after the early exit, and closed in Finally on every path that opened
            ' it.
            rsFileReader = File.OpenText(FileName)

            'Find all the users
            Do While rsFileReader.Peek <> -1

                Keyword = ""
                Value = ""

                Line = rsFileReader.ReadLine

                ' A blank line ends any group-ID list in progress.
                If Line.Length = 0 Then

                    ExtReadDone = False

                ElseIf Line.StartsWith("[") Then

                    ' Closes out the previous extension. In the new layout it is kept only if an
                    ' ext line gave it an ID, and CurExtRec becomes Nothing until the next
                    ' [SIPEXT]. That is why the trunk-section extension keys do nothing in this
                    ' layout.
                    If Not (CurExtRec Is Nothing) And Not HasSingleExt Then

                        If Len(CurExtRec.ExtensionID) > 0 Then

                            ExtRecs.Add(CurExtRec)

                        End If

                        CurExtRec = Nothing

                    End If

                    ' Reset at every header. Any unrecognised header leaves both flags False, so
                    ' its lines are skipped.
                    SIPRecFound = False
                    ExtRecFound = False
                    ExtReadDone = False
                    NeedGroupCount = False
                    GroupsRead = 0
                    GroupsExpected = 0
                    CurExtAudGroups.Clear()

                    If UCase(Line) = "[SIPTRUNK]" Then

                        SIPRecFound = True

                    ElseIf UCase(Line) = "[SIPEXT]" Then

                        If Not HasSingleExt Then

                            ' At most 100 stored extensions. Further [SIPEXT] sections leave
                            ' ExtRecFound False, so their lines are ignored and NextExtNum does
                            ' not advance.
                            If ExtRecs.Count < 100 Then

                                ExtRecFound = True
                                CurExtRec = New dbSIPExtension
                                Call InitDefaults(CurExtRec, DevType, VersObj)
                                CurExtRec.MacNum = MacNum
                                CurExtRec.Channel = SIP_TRUNK_CHANNEL
                                ' The number is taken as the section opens. A section later
                                ' dropped for a missing or duplicate ID still uses up a number, so
                                ' numbers can have gaps.
                                CurExtRec.ExtensionNum = NextExtNum
                                CurExtRec.IdleTimeout = InactivityTimeout
                                CurExtRec.CallTimer = CallTimer
                                NextExtNum += 1

                            End If

                        End If

                    End If

                Else

                    If SIPRecFound Or ExtRecFound Then

                        ' InStr is 1-based and returns 0 when there is no '='.
                        idx = InStr(Line, "=")

                        ' Any key=value line stops group-ID collection. An npage line turns it
                        ' back on further below in this same pass.
                        If idx > 0 Then

                            ExtReadDone = False

                        End If

                        ' idx > 1 requires a non-empty keyword, so a line such as "=5" is ignored.
                        ' The keyword is lowercased but not trimmed. For example, "ProxyPort=5060"
                        ' gives keyword "proxyport" and value "5060", while "ProxyPort = 5060"
                        ' gives "proxyport " and matches no case.
                        If idx > 1 Then

                            Keyword = LCase(Mid(Line, 1, idx - 1))

                            ' When '=' is the last character, Value stays "".
                            If idx < Len(Line) Then

                                Value = Trim(Mid(Line, idx + 1))

                            End If

                            If SIPRecFound Then

                                Select Case Keyword
                                    Case "phonenumber"  'not needed here; but just ignore if present
                                        ' The value is discarded and the field is blanked.
                                        SIPRec.PhoneNumber = ""

                                    Case "username"
                                        SIPRec.UserName = Value

                                    Case "secret"
                                        SIPRec.Secret = Value

                                    Case "proxyaddress"
                                        SIPRec.ProxyAddress = Value

                                    Case "proxyport"
                                        ' Val parses a leading number and gives 0 for text such as
                                        ' "abc". A number too large for CInt throws, and the Catch
                                        ' returns False.
                                        SIPRec.ProxyPort = CInt(Val(Value))

                                    Case "sipport"
                                        SIPRec.SIPPort = CInt(Val(Value))

                                    Case "rtpport"
                                        SIPRec.RTPPort = CInt(Val(Value))

                                    Case "register"
                                        ' Any non-zero number means True.
                                        SIPRec.RegisterProxy = Val(Value) <> 0

                                    Case "realm"
                                        SIPRec.Realm = Value

                                    Case "outboundproxy"
                                        SIPRec.OutboundProxy = Value

                                    Case "outboundport"
                                        SIPRec.OutboundPort = CInt(Val(Value))

                                    Case "inactivitytimeout"
                                        ' Also kept in the local variable, so extensions created
                                        ' later start with this value.
                                        InactivityTimeout = CInt(Val(Value))
                                        SIPRec.IdleTimeout = InactivityTimeout

                                    Case "connectiontimeout"
                                        CallTimer = CInt(Val(Value))
                                        SIPRec.CallTimer = CallTimer

                                    Case "dnssrvrecord"
                                        SIPRec.DNSSrv = Val(Value) <> 0

                                    Case "backupproxyaddress"
                                        ' Remembered only for the next line; the end-of-loop check
                                        ' clears it if the next keyword differs.
                                        TmpServerAddress = Value

                                    ' Creates a server record only when the previous line was
                                    ' backupproxyaddress. A port of 0 or below becomes 5060, and
                                    ' TLS starts at 5061. For example, address "a" then port "0"
                                    ' gives server 1 with port 5060 and TLS 5061.
                                    Case "backupproxyport"
                                        If String.IsNullOrWhiteSpace(TmpServerAddress) Then Exit Select
                                        CurServerRec = New dbSIPServer
                                        CurServerRec.MacNum = MacNum
                                        CurServerRec.Channel = SIP_TRUNK_CHANNEL
                                        CurServerRec.ServerID = RecCount
                                        CurServerRec.ServerAddress = TmpServerAddress
                                        CurServerRec.ServerPort = CInt(Val(Value))
                                        If CurServerRec.ServerPort <= 0 Then CurServerRec.ServerPort = 5060
                                        CurServerRec.ServerPortTLS = 5061
                                        ServerRecs.Add(CurServerRec)
                                        RecCount += 1
                                        TmpServerAddress = ""

                                    ' Applies only directly after backupproxyport, which is the
                                    ' only time CurServerRec survives the end-of-loop reset. A
                                    ' positive value replaces the 5061 default; for example, 5071
                                    ' sets TLS to 5071.
                                    Case "backupproxyporttls"
                                        If CurServerRec Is Nothing Then Exit Select
                                        TmpServerPort = CInt(Val(Value))
                                        If TmpServerPort > 0 Then CurServerRec.ServerPortTLS = TmpServerPort
                                        CurServerRec = Nothing

                                    Case "optionstimer"
                                        SIPRec.OptionsTimer = CInt(Val(Value))

                                    Case "keepalivetimer"
                                        SIPRec.KeepAliveTimer = CInt(Val(Value))

                                    Case "busymessage"
                                        SIPRec.BusyMessage = Value

                                    Case "autodestination"
                                        SIPRec.AutoDestination = Value

                                    Case "autodestination2"
                                        SIPRec.SecAutoDestination = Value

                                    Case "preann"
                                        ' CurExtRec exists during [SIPTRUNK] only in the old
                                        ' single-extension layout, so this key and the next two
                                        ' are ignored otherwise.
                                        If CurExtRec Is Nothing Then Exit Select
                                        CurExtRec.PreAnnounce = Val(Value) <> 0

                                    Case "fwdbusy"
                                        If CurExtRec Is Nothing Then Exit Select
                                        CurExtRec.FwdBusy = Value

                                    Case "callpriority"
                                        If CurExtRec Is Nothing Then Exit Select
                                        ' Values failing IsDigitString are skipped and the default
                                        ' stays.
                                        If Not IsDigitString(Value) Then Exit Select
                                        CurExtRec.CallPriority = CInt(Val(Value))

                                    Case "reqdialcode"
                                        SIPRec.ReqDialCode = StringToBool(Value)

                                    Case "proxyporttls"
                                        SIPRec.ProxyPortTLS = CInt(Val(Value))

                                    Case "sipporttls"
                                        SIPRec.SIPPortTLS = CInt(Val(Value))

                                    Case "outboundporttls"
                                        SIPRec.OutboundPortTLS = CInt(Val(Value))

                                    Case "validatecert"
                                        SIPRec.ValidateCert = StringToBool(Value)

                                    Case "srtp"
                                        SIPRec.SRTP = StringToBool(Value)

                                    Case "encryptmedia"
                                        SIPRec.EncryptMedia = StringToBool(Value)

                                    Case "ring_timeout"
                                        If Not IsDigitString(Value) Then Exit Select
                                        SIPRec.RingTimeout = CInt(Val(Value))

                                    Case "siprecvol"
                                        ' Values failing IsIntString leave the volume at its
                                        ' default.
                                        If Not IsIntString(Value) Then Exit Select
                                        SIPRec.SIPRecVol = CInt(Val(Value))

                                    Case "sipxmtvol"
                                        If Not IsIntString(Value) Then Exit Select
                                        SIPRec.SIPXmtVol = CInt(Val(Value))

                                    Case "logo1"
                                        ' The logo1 key fills the control record's PassCode field.
                                        CtrlRec.PassCode = Value

                                    Case "sipstartkey"
                                        CtrlRec.StartKey = Value

                                    Case "siprelaykey"
                                        ' Blank key values are skipped so that the defaults from
                                        ' InitDefaults remain.
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.RelayKey = Value

                                    Case "siprelayactivatekey"
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.RelayActivate = Value

                                    Case "siprelaydeactivatekey"
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.RelayDeactivate = Value

                                    Case "sipswitchkey"
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.SwitchKey = Value

                                    Case "sipswitchactivatekey"
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.SwitchActivate = Value

                                    Case "sipswitchdeactivatekey"
                                        If String.IsNullOrWhiteSpace(Value) Then Exit Select
                                        CtrlRec.SwitchDeactivate = Value

                                    Case "sipfirstkeytimeout"
                                        If Not IsDigitString(Value) Then Exit Select
                                        ' CInt is applied directly here, after the digit check,
                                        ' instead of going through Val.
                                        CtrlRec.FirstKeyTimeout = CInt(Value)

                                    Case "sipinterkeytimeout"
                                        If IsDigitString(Value) Then CtrlRec.InterKeyTimeout = CInt(Value)

                                End Select

                            ElseIf ExtRecFound And Not HasSingleExt Then

                                ' This branch runs only for an accepted [SIPEXT] section in the
                                ' new layout, so CurExtRec is set here.
                                Select Case Keyword
                                    Case "ext"

                                        ' The first ext line wins. A duplicate ID clears both
                                        ' ExtRecFound and CurExtRec, so the rest of the section is
                                        ' ignored and the record is never added.
                                        If Len(CurExtRec.ExtensionID) > 0 Then Exit Select
                                        If UserExtensions.Contains(UCase(Value)) Then

                                            ExtRecFound = False
                                            CurExtRec = Nothing

                                        Else

                                            CurExtRec.ExtensionID = Value
                                            UserExtensions.Add(UCase(Value))

                                        End If

                                    Case "splay"
                                        CurExtRec.StorePlay = Val(Value) <> 0

                                    Case "pcnt"
                                        ' Missing, zero or negative counts become 1.
                                        PlayCount = CInt(Val(Value))
                                        If PlayCount < 1 Then PlayCount = 1
                                        CurExtRec.PlayCount = PlayCount

                                    Case "aall"
                                        ' The flag is read and then forced False. NeedsUpdate
                                        ' tells the caller that the stored data differs from the
                                        ' file.
                                        CurExtRec.AnnounceAll = Val(Value) <> 0
                                        'Remove previous All-Call info. To be unique, All-Call can only be set on one extension
                                        If CurExtRec.AnnounceAll Then
                                            CurExtRec.AnnounceAll = False
                                            ReadVals.NeedsUpdate = True
                                        End If

                                    Case "oall"
                                        ' Handled like aall: a set OverrideAll is cleared and
                                        ' NeedsUpdate is raised.
                                        CurExtRec.OverrideAll = Val(Value) <> 0
                                        If CurExtRec.OverrideAll Then
                                            CurExtRec.OverrideAll = False
                                            ReadVals.NeedsUpdate = True
                                        End If

                                    Case "nring"
                                        CurExtRec.NightRing = Val(Value) <> 0

                                    Case "preann"
                                        CurExtRec.PreAnnounce = Val(Value) <> 0

                                    Case "extdesc"
                                        CurExtRec.Description = Value

                                    Case "inacto"
                                        ' Overrides the inherited trunk timeout for this extension
                                        ' only.
                                        CurExtRec.IdleTimeout = CInt(Val(Value))

                                    Case "connto"
                                        CurExtRec.CallTimer = CInt(Val(Value))

                                    Case "fwdbusy"
                                        CurExtRec.FwdBusy = Value

                                    Case "askgroup"
                                        CurExtRec.AskGroup = StringToBool(Value)

                                    Case "npage"
                                        ' Starts a fresh group list. It takes effect only if the
                                        ' ext line came first; otherwise the group lines that
                                        ' follow are ignored. For example, npage=2 followed by
                                        ' lines "5" and "7" produces two group records.
                                        CurExtAudGroups.Clear()
                                        GroupsRead = 0
                                        GroupsExpected = 0
                                        If Len(CurExtRec.ExtensionID) = 0 Then
                                            ExtReadDone = False
                                        Else
                                            GroupsExpected = CInt(Val(Value))
                                            ExtReadDone = GroupsExpected > 0
                                        End If
                                        NeedGroupCount = ExtReadDone

                                End Select

                            End If

                        End If

                    End If

                    ' Group-ID collection: each following line without '=' is taken as one group
                    ' ID.
                    If ExtRecFound And ExtReadDone Then

                        ' Skips the npage line itself, because it was read in this same pass.
                        If NeedGroupCount Then
                            NeedGroupCount = False
                        Else
                            ' Stops after GroupsExpected lines or 50 distinct groups. Non-digit
                            ' and duplicate lines still count toward GroupsRead but create no
                            ' record.
                            If GroupsRead >= GroupsExpected Or CurExtAudGroups.Count >= 50 Then

                                ExtReadDone = False

                            Else

                                GroupID = Line
                                GroupsRead += 1
                                If IsDigitString(GroupID) Then

                                    If Not CurExtAudGroups.Contains(GroupID) Then

                                        CurExtAudGroups.Add(GroupID)
                                        CurGroupRec = New dbSIPAudioGroup
                                        CurGroupRec.MacNum = MacNum
                                        CurGroupRec.Channel = SIP_TRUNK_CHANNEL
                                        ' Groups are linked to the extension by ExtensionNum, not
                                        ' by its ID text, and are stored at once.
                                        CurGroupRec.ExtensionNum = CurExtRec.ExtensionNum
                                        CurGroupRec.GroupID = GroupID
                                        GroupRecs.Add(CurGroupRec)

                                    End If

                                End If

                            End If

                        End If
                    End If

                End If

                ' These two checks enforce adjacency: a pending backup address or server survives
                ' only the line that set it.
                If StrComp(Keyword, "backupproxyaddress", CompareMethod.Binary) <> 0 Then TmpServerAddress = ""
                If StrComp(Keyword, "backupproxyport", CompareMethod.Binary) <> 0 Then CurServerRec = Nothing

            Loop

            ' The last extension has no following header to close it. In the old layout it is kept
            ' even without an ID.
            If Not CurExtRec Is Nothing Then

                If HasSingleExt Or Len(CurExtRec.ExtensionID) > 0 Then

                    ExtRecs.Add(CurExtRec)

                End If

            End If

' Target of the missing-file GoTo, which returns False with the empty records.
TryExit:

            ReadMultiSIPTrunk = Success

        Catch ex As Exception

            ' Any failure, including an overflowing CInt, is written to Trace. The outputs may
            ' then be partly filled, and the function returns False.
            Trace.WriteLine(ex.ToString)
            ReadMultiSIPTrunk = False

        Finally
            If rsFileReader IsNot Nothing Then
                rsFileReader.Close()
                rsFileReader = Nothing
            End If

        End Try

    End Function

End Class
