' Writes device configuration files into a folder from database records: threat levels, MQTT, web
' interface, device supervision, relay schedule, VoIP phone, SIP intercom, system access, secure
' users and secure groups. Each writer reads its records through modVIPTool.dbAccess and appends a
' fixed name from DataFiles.GetFileName directly to FilePath, so FilePath needs its own trailing
' separator. Output is key=value or comma-separated lines through CreateTextFile. Exceptions are
' traced and reported as False. Several writers consult DEVINFO for the device type and feature
' set, and the threat-level and secure-group writers share a UsedGroups set that filters which
' group IDs reach the files.
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo

Partial Friend Class clsFileWriter
#Region "File Creators"
    ''' <summary>
    ''' Writes one [TLI] section per threat level the device supports for FeatSet, filling gaps from
    ''' defaults and keeping only group IDs found in UsedGroups.
    ''' </summary>
    Private Function WriteThreatLevels(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                                       ByVal UsedGroups As HashSet(Of String)) As Boolean
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim Success As Boolean
        Dim FileName As String
        Dim obj As dbThreatLevel = Nothing
        Dim objs As Dictionary(Of Integer, dbThreatLevel) = Nothing
        Dim GroupList As Dictionary(Of Integer, List(Of dbThreatGroup)) = Nothing
        Dim ThreatGroups As New List(Of String)
        Dim n As Integer
        Dim i As Integer
        Dim NumGroups As Integer
        Dim index As Integer
        Dim strItem As String
        Dim NumThreatLevels As Integer
        Dim group As String
        Try
            Success = True
            ' A count of zero or less returns True before the file is created, so any existing
            ' threat-level file is left as it was.
            NumThreatLevels = modVIPTool.DEVINFO.Item(DevType).GetThreatLevelCount(FeatSet)
            If (NumThreatLevels <= 0) Then Return True
            ' Get Threat levels
            If Not modVIPTool.dbAccess.ThreatLevels_GetAll(MacNum, objs) Then Return False
            ' If either this lookup or the threat-level lookup above fails, False is returned
            ' before the file is opened, so nothing is written.
            If Not modVIPTool.dbAccess.ThreatGroups_GetAll(MacNum, GroupList) Then Return False
            ' Open File
            FileName = DataFiles.GetFileName(VoipFiles.ThreatLevels)
            FileName = FilePath & FileName
            outFile = CreateTextFile(FileName)
            ' Write ThreatLevels
            For n = 1 To NumThreatLevels
                ' Section indexes are zero-based: n=1 writes index=0 and n=3 writes index=2.
                index = n - 1
                ' ThreatGroups is reused across levels, so it is emptied first or one level's
                ' groups would carry into the next.
                ThreatGroups.Clear()
                ' A level with no stored row is still written from InitDefaults values, so the
                ' file holds one section per level up to NumThreatLevels.
                If objs.ContainsKey(index) Then
                    obj = objs(index)
                Else
                    obj = New dbThreatLevel
                    InitDefaults(obj)
                    obj.MacNum = MacNum
                    obj.ItemIndex = index
                End If

                ' Write entry
                outFile.WriteLine("[TLI]")
                outFile.WriteLine("index=" & index)
                outFile.WriteLine("description=" & obj.Description)
                outFile.WriteLine("minPriority=" & obj.MinPriority)
                outFile.WriteLine("maxPriority=" & obj.MaxPriority)
                outFile.WriteLine("useAudio=" & BoolToString(obj.UseAudio))
                outFile.WriteLine("useText=" & BoolToString(obj.UseText))
                outFile.WriteLine("blink=" & BoolToString(obj.Blink))

                ' clear group
                group = String.Empty
                ' clearGroup stays empty unless the stored group is non-blank and present in
                ' UsedGroups; a Nothing UsedGroups always blanks it.
                If (UsedGroups IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(obj.ClearGroup) AndAlso UsedGroups.Contains(obj.ClearGroup)) Then
                    group = obj.ClearGroup
                End If
                outFile.WriteLine("clearGroup=" & group)

                ' Trigger groups
                If (UsedGroups IsNot Nothing AndAlso UsedGroups.Count > 0 AndAlso GroupList.ContainsKey(index)) Then
                    ' Trigger groups pass the same filter; with an empty or Nothing UsedGroups, or
                    ' no group rows for this level, this loop is skipped and numGroups=0 is
                    ' written.
                    For Each map As dbThreatGroup In GroupList(index)
                        group = map.GroupID
                        If (Not String.IsNullOrWhiteSpace(group) AndAlso UsedGroups.Contains(group)) Then ThreatGroups.Add(group)
                    Next
                End If
                NumGroups = ThreatGroups.Count
                ' numGroups is taken from the filtered list, so it always matches the number of g
                ' lines written below.
                outFile.WriteLine("numGroups=" & NumGroups)
                If (NumGroups > 0) Then
                    For i = 0 To NumGroups - 1
                        ' Group keys are zero-based and follow the filtered order: two kept groups
                        ' become g0=first and g1=second, alongside numGroups=2.
                        strItem = String.Format("g{0}={1}", i, ThreatGroups(i))
                        outFile.WriteLine(strItem)
                    Next
                End If
            Next

            ' Closing here and clearing outFile lets Finally skip a second close; if an exception
            ' interrupts writing, Finally closes the partial file instead.
            outFile.Flush()
            outFile.Close()
            outFile = Nothing

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Success = False
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the MQTT settings as key=value lines; a missing record returns False without creating
    ''' the file.
    ''' </summary>
    Private Function WriteMQTT(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        Dim Success As Boolean
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim FileName As String
        Dim obj As dbMQTT = Nothing
        Dim Passwd As String

        Try
            Success = False
            ' The name is built before the lookup, but the file is only created once a record
            ' exists.
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.MQTT)
            If (modVIPTool.dbAccess.MQTT_GetItem(MacNum, obj)) Then
                outFile = CreateTextFile(FileName)
                outFile.WriteLine("enabled=" & BoolToString(obj.MQTTEnabled))
                outFile.WriteLine("server=" & obj.MQTTServer)
                outFile.WriteLine("port=" & obj.MQTTPort)
                outFile.WriteLine("username=" & obj.UserName)
                ' The stored password goes through DataHelper.DecryptPasswdFromDB and the result
                ' is written as returned.
                Passwd = DataHelper.DecryptPasswdFromDB(obj.Passwd)
                outFile.WriteLine("password=" & Passwd)
                outFile.WriteLine("topic=" & obj.Topic)
                outFile.WriteLine("areaid=" & obj.AreaID)

                outFile.Flush()
                outFile.Close()
                outFile = Nothing

                ' Success is set only after the file is closed, so any exception while writing
                ' leaves it False.
                Success = True
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the web interface file when the device allows it and a record exists; otherwise it
    ''' removes any earlier copy of the file.
    ''' </summary>
    Private Function WriteWebInterface(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim Success As Boolean
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim obj As dbWebInterface = Nothing
        Try
            Success = False
            ' Get “Web Interface” data
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.WebInterface)
            If (modVIPTool.DEVINFO.Item(DevType).AllowWebInterface(FeatSet, VersObj)) Then
                ' A failed lookup also leaves obj as Nothing, so the method takes the removal path
                ' instead of failing outright.
                If (Not modVIPTool.dbAccess.WebInterface_GetItem(MacNum, obj)) Then obj = Nothing
            End If

            ' With no record to write, the result is only whether RemoveFile reports success.
            If (obj Is Nothing) Then
                ' Delete possible old file
                If (Nortavio.Common.FileControl.RemoveFile(FileName)) Then Success = True
            Else
                outFile = CreateTextFile(FileName)
                outFile.WriteLine("webenabled=" & BoolToString(obj.WebEnabled))
                outFile.WriteLine("webusername=" & obj.WebUserName)
                ' Write dummy for backward compatibility
                outFile.WriteLine("webpassword=admin")
                outFile.WriteLine("weblogindur=" & obj.WebLoginDur)
                ' The webpasshash key is left out entirely when no hash is stored.
                If (Not String.IsNullOrWhiteSpace(obj.WebPassHash)) Then
                    outFile.WriteLine("webpasshash=" & obj.WebPassHash)
                End If
                ' HTTPS keys are written when either the record says HTTPS was configured or the
                ' device supports Web_Https for this feature set and version.
                If (obj.HttpsConfigured OrElse modVIPTool.DEVINFO.Item(DevType).Web_Https.HasFeature(FeatSet, VersObj)) Then
                    outFile.WriteLine("https=" & BoolToString(obj.HttpsFlag))
                    outFile.WriteLine("httpsOnly=" & BoolToString(obj.HttpsOnly))
                    outFile.WriteLine("httpscert=" & obj.HttpsCert)
                End If

                outFile.Flush()
                outFile.Close()
                outFile = Nothing

                Success = True
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the device supervision settings and endpoint list; both the property row and the
    ''' entry lookup must succeed, or False is returned with no file written.
    ''' </summary>
    Private Function WriteDevSuper(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        Dim Success As Boolean
        Dim IBIS As String
        Dim Node As String
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim obj As dbDevSuperProps = Nothing
        Dim strParam As String
        Dim n As Integer
        Dim index As Integer
        Dim NumEntries As Integer = 0
        Dim Entry(,) As String = Nothing
        Try
            Success = False
            ' Get “Device Supervision” data
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.DevSuper)
            If (modVIPTool.dbAccess.DevSuperProps_GetItem(MacNum, obj)) Then
                ' Entries are fetched for obj.SuperMode, so the endpoint list matches the mode
                ' written below; each Entry row holds IBIS in column 0 and Node in column 1.
                If (modVIPTool.dbAccess.DevSuperItems_GetWithNames(MacNum, obj.SuperMode, Entry, NumEntries)) Then
                    ' Write file
                    outFile = CreateTextFile(FileName)
                    outFile.WriteLine("enabled=" & BoolToString(obj.SuperEnabled))
                    outFile.WriteLine("mode=" & obj.SuperMode)
                    outFile.WriteLine("failthreshold=" & obj.FailThreshold)
                    outFile.WriteLine("syslogerrors=" & BoolToString(obj.SyslogErrors))
                    outFile.WriteLine("syslogfailmsg=" & obj.SyslogFailMsg)
                    outFile.WriteLine("syslogpassmsg=" & obj.SyslogPassMsg)
                    outFile.WriteLine("syslogsummary=" & BoolToString(obj.SyslogSummary))
                    outFile.WriteLine("syslogsummaryfailmsg=" & obj.SummaryFailMsg)
                    outFile.WriteLine("syslogsummarypassmsg=" & obj.SummaryPassMsg)

                    ' NOTE: This cutoff, while not strictly necessary, is here for historical reasons.
                    ' This may prevent future cross-version file compatibility, so it should not be
                    ' altered unless it impairs meeting a critical need.
                    NumEntries = Math.Min(NumEntries, 1000)
                    ' numep always equals the number of ep lines that follow: with 1500 stored
                    ' entries it is 1000 and only the first 1000 rows are written.
                    outFile.WriteLine("numep=" & NumEntries)
                    If (NumEntries > 0) Then
                        For n = 1 To NumEntries
                            index = n - 1
                            ' Keys are one-based while rows are zero-based: n=1 reads row 0 and
                            ' writes ep1=IBIS,Node.
                            IBIS = Entry(index, 0)
                            Node = Entry(index, 1)
                            ' The IBIS and Node numbers are stored as strings to accomodate
                            ' numbers that could breach the 32-bit signed integer limit
                            strParam = String.Format("ep{0}={1},{2}", n, IBIS, Node)
                            outFile.WriteLine(strParam)
                        Next
                    End If

                    outFile.Flush()
                    outFile.Close()
                    outFile = Nothing

                    Success = True
                End If
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes a fixed-size relay schedule of numLines slots, each as six lineN keys, filling slots
    ''' beyond the stored schedule with empty values.
    ''' </summary>
    Private Function WriteRelaySchedule(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim Success As Boolean
        Dim n As Integer
        Dim numLines As Integer
        Dim strParam As String
        Dim strValue As String
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim obj As dbRelaySchedule
        Dim objList As List(Of dbRelaySchedule) = Nothing
        Dim ValidRelayNums As HashSet(Of Integer) = Nothing
        Dim objDic As Dictionary(Of Integer, dbRelay) = Nothing
        Dim relay As dbRelay = Nothing
        Dim RelayStyle As RelayStyles

        Try
            Success = False
            RelayStyle = DEVINFO.Item(DevType).RelayStyle

            FileName = FilePath & DataFiles.GetFileName(VoipFiles.RelaySchedule)

            ' Gather info
            If (Not dbAccess.RelaySchedule_GetAll(MacNum, objList)) Then Exit Try
            ' If any of the three lookups fails, Exit Try leaves Success False; the file is not
            ' created and Finally has nothing to close.
            If (Not dbAccess.Relays_GetScheduleNums(MacNum, RelayStyle, True, ValidRelayNums)) Then Exit Try
            If (Not dbAccess.Relays_GetAll(objDic, MacNum)) Then Exit Try

            ' Determine Max line count
            If (FeatSet.Supports(FeatureTypes.RelaySched_Events)) Then
                ' The slot count comes from the feature data when supported, otherwise 100; a
                ' count of zero or less still produces an empty file and returns True.
                numLines = FeatSet.Item(FeatureTypes.RelaySched_Events).FeatData
            Else
                numLines = 100
            End If

            outFile = CreateTextFile(FileName)
            If (numLines > 0) Then
                For n = 1 To numLines
                    If ((objList.Count > 0) And (n <= objList.Count)) Then
                        obj = objList.Item(n - 1)
                    Else
                        obj = Nothing
                    End If

                    ' Start Time
                    strParam = String.Format("line{0}StartTime", n)
                    strValue = If(obj Is Nothing, String.Empty, obj.StartTime)
                    outFile.WriteLine(strParam & "=" & strValue)
                    ' Duration
                    strParam = String.Format("line{0}Duration", n)
                    strValue = If(obj Is Nothing, String.Empty, obj.Duration)
                    outFile.WriteLine(strParam & "=" & strValue)
                    ' Enable -
                    ' Only write disabled Relay; enabled is default state
                    strParam = String.Format("line{0}Enable", n)
                    If (obj Is Nothing) Then
                        strValue = String.Empty
                    Else
                        ' An entry whose relay is not in ValidRelayNums is marked DISABLED; a
                        ' valid one leaves the value empty.
                        strValue = If(ValidRelayNums.Contains(obj.RelayNum), String.Empty, "DISABLED")
                    End If
                    outFile.WriteLine(strParam & "=" & strValue)
                    ' Relay
                    strParam = String.Format("line{0}Relay", n)
                    ' Relay numbers are stored zero-based and written one-based: RelayNum 0
                    ' becomes line1Relay=1.
                    strValue = If(obj Is Nothing, String.Empty, obj.RelayNum + 1)
                    outFile.WriteLine(strParam & "=" & strValue)
                    ' Reset so the name is empty unless a description is found below.
                    strValue = String.Empty
                    ' Relay Name -
                    strParam = String.Format("line{0}RelayName", n)
                    If (objDic IsNot Nothing And obj IsNot Nothing) Then
                        ' The relay is looked up by its zero-based RelayNum; a missing relay or a
                        ' blank description writes an empty name.
                        If (objDic.TryGetValue(obj.RelayNum, relay)) Then
                            If (Not String.IsNullOrWhiteSpace(relay.Description)) Then
                                strValue = relay.Description
                            End If
                        End If
                    End If
                    outFile.WriteLine(strParam & "=" & strValue)
                    ' Comment
                    strParam = String.Format("line{0}Comment", n)
                    strValue = If(obj Is Nothing, String.Empty, obj.Comment)
                    outFile.WriteLine(strParam & "=" & strValue)
                Next
            End If

            outFile.Flush()
            outFile.Close()
            outFile = Nothing

            Success = True

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the VoIP phone file from the phone record plus caller ID values from channel index 0;
    ''' if either lookup fails, no file is created and False is returned.
    ''' </summary>
    Private Function WriteVoipPhone(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        Dim Success As Boolean
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim obj As dbVoipPhone = Nothing
        Dim ch As dbChannel = Nothing
        Dim GotStuff As Boolean

        Try
            Success = False
            If (modVIPTool.dbAccess.VoipPhone_GetItem(MacNum, obj)) Then
                ' Get Channel 1 for Caller ID numbers
                If (modVIPTool.dbAccess.Channels_GetItem(ch, MacNum, 0)) Then
                    GotStuff = True
                End If
            End If

            If (GotStuff) Then
                ' Compose file name
                FileName = FilePath & DataFiles.GetFileName(VoipFiles.VPH)

                ' Caller ID name and number come from the channel record; every later key comes
                ' from the phone record.
                outFile = CreateTextFile(FileName)
                ' From Channel 1
                outFile.WriteLine("vphcidname=" & ch.CIDName)
                outFile.WriteLine("vphcidnumber=" & ch.CIDNumber)
                ' From VoipPhone
                outFile.WriteLine("vphinactivitytimeout=" & obj.IdleTimeout)
                outFile.WriteLine("vphconnectiontimeout=" & obj.CallTimer)
                outFile.WriteLine("vphbusymessage=" & obj.BusyMessage)
                outFile.WriteLine("vphfwdbusy=" & obj.FwdBusy)
                outFile.WriteLine("vphxmtvol=" & obj.XmtVol)
                outFile.WriteLine("vphlogo1=" & obj.PassCode)
                outFile.WriteLine("vphStartKey=" & obj.StartKey)
                outFile.WriteLine("vphRelayKey=" & obj.RelayKey)
                outFile.WriteLine("vphRelayActivateKey=" & obj.RelayActivate)
                outFile.WriteLine("vphRelayDeactivateKey=" & obj.RelayDeactivate)
                outFile.WriteLine("vphSwitchKey=" & obj.SwitchKey)
                outFile.WriteLine("vphSwitchActivateKey=" & obj.SwitchActivate)
                outFile.WriteLine("vphSwitchDeactivateKey=" & obj.SwitchDeactivate)
                outFile.WriteLine("vphFirstKeyTimeout=" & obj.FirstKeyTimeout)
                outFile.WriteLine("vphInterKeyTimeout=" & obj.InterKeyTimeout)

                outFile.Flush()
                outFile.Close()
                outFile = Nothing
                Success = True
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes one DialCode,Destination line per SIP intercom entry with no header; an empty list
    ''' yields an empty file and True, and a failed lookup yields False and no file.
    ''' </summary>
    Private Function WriteSIPIntercom(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        Dim Success As Boolean
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim objList As List(Of dbSIPIntercom) = Nothing
        Dim strItem As String

        Try
            Success = False
            ' Compose file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.SIPIntercom)
            If (dbAccess.SIPIntercom_GetByBox(MacNum, objList)) Then
                outFile = CreateTextFile(FileName)

                For Each sip As dbSIPIntercom In objList
                    strItem = sip.DialCode & "," & sip.Destination
                    outFile.WriteLine(strItem)
                Next

                outFile.Flush()
                outFile.Close()
                outFile = Nothing
                Success = True
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the stored system access file as raw bytes. The result reports whether anything
    ''' failed, not whether a file was written: when the device has no such file, no store item
    ''' exists, an update is requested without SendFile, or there is no data, nothing is written,
    ''' any old file is removed, and True is returned if that removal succeeds.
    ''' </summary>
    Private Function WriteSacFile(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal ForUpdate As Boolean) As Boolean
        Dim FilePass As Boolean
        Dim FileSuccess As Boolean
        Dim FileName As String = String.Empty
        Dim obj As dbFileStore = Nothing

        Try
            FilePass = True
            FileSuccess = False
            ' FileName is set before any check so Finally can remove a stale file whichever branch
            ' is taken; if an exception occurs before this line, the empty name makes Finally skip
            ' removal.
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.SystemAccess)
            If (DEVINFO.Item(DevType).HasSacFile) Then
                If (dbAccess.FileStore_GetItem(MacNum, 1, obj)) Then
                    ' For an update the file is written only when SendFile is set; otherwise it is
                    ' written whenever data exists. Example: ForUpdate True with SendFile False
                    ' skips the write, and Finally then removes any existing file.
                    If ((obj.SendFile) Or (Not ForUpdate)) Then
                        If (obj.HasFileData()) Then
                            ' The old file is removed first; if that fails the write is skipped
                            ' and False is returned.
                            If (Nortavio.Common.FileControl.RemoveFile(FileName)) Then
                                ' Processing!
                                Using FSTO As New System.IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                                    ' The stream is opened with FileMode.Create and
                                    ' FileShare.None, takes the whole byte array, and Using closes
                                    ' it even when an exception occurs.
                                    FSTO.Write(obj.FileData, 0, obj.FileData.Length)
                                    FSTO.Flush()
                                    FileSuccess = True
                                End Using
                            Else
                                FilePass = False
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            FilePass = False
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            ' Any path that did not write the file, or that failed, ends with removal so no stale
            ' or partial file remains; a failed removal turns the result False.
            If ((Not FileSuccess) Or (Not FilePass)) Then
                If (Not String.IsNullOrWhiteSpace(FileName)) Then
                    ' Remove existing file, if any
                    If Not Nortavio.Common.FileControl.RemoveFile(FileName) Then FilePass = False
                End If
            End If
        End Try
        Return FilePass
    End Function

    ''' <summary>
    ''' Writes the users file, one comma-separated line per secure user of a handled type. The file
    ''' is created before any check, so with UseSecurity False an empty file is written and True
    ''' returned, and a failed user lookup leaves an empty file and returns False.
    ''' </summary>
    Private Function WriteSecureUsers(ByVal MacNum As String, ByVal FilePath As String, ByVal UseSecurity As Boolean) As Boolean
        Dim n As Integer
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim Success As Boolean
        Dim WriteThis As Boolean
        Dim sb As Text.StringBuilder = Nothing
        Dim UserType As UserTypes
        Dim objs As List(Of dbSecureUser) = Nothing

        Try
            Success = True
            ' Open File
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.Users)
            outFile = CreateTextFile(FileName)

            If (UseSecurity) Then
                If (Not dbAccess.SecureUsers_GetAll(True, objs)) Then
                    Success = False
                Else
                    ' Write Secure Users to file
                    If (objs.Count > 0) Then
                        sb = New Text.StringBuilder(250)
                        For n = 0 To objs.Count - 1
                            WriteThis = False
                            ' The builder is reused, so it is emptied for each user.
                            sb.Remove(0, sb.Length)
                            UserType = CType(objs(n).UserType, UserTypes)
                            ' Every line starts with SecureID, the numeric user type, the
                            ' description and the PIN; the Select below adds type-specific fields.
                            sb.Append(objs(n).SecureID)
                            sb.Append(",")
                            sb.Append(CInt(UserType))
                            sb.Append(",")
                            sb.Append(objs(n).UserDesc)
                            sb.Append(",")
                            sb.Append(objs(n).PinNum)

                            ' PinOnly lines end after the PIN, PinPasswd adds the password, and
                            ' HotpTime adds the token then the key; any other type builds a line
                            ' that is never written.
                            Select Case UserType
                                Case UserTypes.PinOnly
                                    WriteThis = True
                                Case UserTypes.PinPasswd
                                    WriteThis = True
                                    sb.Append(",")
                                    sb.Append(objs(n).Passwd)
                                Case UserTypes.HotpTime
                                    WriteThis = True
                                    sb.Append(",")
                                    sb.Append(objs(n).HotpToken)
                                    sb.Append(",")
                                    sb.Append(objs(n).HotpKey)
                            End Select

                            If (WriteThis) Then
                                outFile.WriteLine(sb.ToString())
                            End If
                        Next
                    End If
                End If
            End If

            outFile.Flush()
            outFile.Close()
            outFile = Nothing

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Success = False
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Writes the secure groups file: one line per used group, holding the group ID followed by one
    ''' UInt64 map value per secure ID map. Rows with the same GroupID must be adjacent, because a
    ''' group's line is emitted as soon as the next row's GroupID differs.
    ''' </summary>
    Private Function WriteSecureGroups(ByVal MacNum As String, ByVal FilePath As String, ByVal UseSecurity As Boolean,
                                       ByVal UsedGroups As HashSet(Of String)) As Boolean
        Dim FileName As String
        Dim outFile As System.IO.StreamWriter = Nothing
        Dim n As Integer
        Dim index As Integer
        Dim GroupID As String
        Dim NextID As String
        Dim SecureMap() As UInt64 = Nothing
        Dim MapNum As Integer
        Dim NumSecIDMaps As Integer
        Dim Success As Boolean
        Dim OK As Boolean
        Dim sBuf As Text.StringBuilder = Nothing
        Dim objs As List(Of dbSecureGroupMap) = Nothing

        Try
            OK = True
            Success = True
            ' Open File
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.SecureGroups)
            ' The file is created before the UseSecurity check, so with security off Exit Try
            ' leaves an empty file, Success stays True from above, and Finally closes the file.
            outFile = CreateTextFile(FileName)

            ' Abort if no security
            If (Not UseSecurity) Then Exit Try

            If (OK) Then
                ' Get number of SecureID Maps
                NumSecIDMaps = dbAccess.SecureIDS_GetNumMaps
                ' With no maps there are no columns to write; the file is closed empty and False
                ' is returned.
                If (NumSecIDMaps = 0) Then OK = False
            End If

            If (OK) Then
                ' Gather info
                If (Not dbAccess.SecureGroupMaps_GetAll(objs)) Then OK = False
                If ((OK) AndAlso (objs.Count > 0)) Then
                    ' One slot per map number, zero-based; ReDim fills every slot with zero.
                    ReDim SecureMap(NumSecIDMaps - 1)

                    sBuf = New Text.StringBuilder(500)
                    For n = 0 To objs.Count - 1
                        GroupID = objs(n).GroupID
                        MapNum = objs(n).MapNum
                        ' A MapNum outside 0 to NumSecIDMaps-1 is ignored, leaving that column at
                        ' 0.
                        If ((MapNum >= LBound(SecureMap)) And (MapNum <= UBound(SecureMap))) Then
                            SecureMap(MapNum) = objs(n).SecureMap
                        End If
                        ' The last row compares against an empty ID so its group is still flushed.
                        If (n = objs.Count - 1) Then
                            NextID = String.Empty
                        Else
                            NextID = objs(n + 1).GroupID
                        End If

                        ' Example with two maps: rows (A,0,5), (A,1,9), (B,1,3) write A,5,9 and
                        ' then B,0,3, provided A and B are in UsedGroups.
                        If (GroupID <> NextID) Then
                            ' Groups absent from UsedGroups, or every group when it is Nothing,
                            ' are gathered but not written; either way the array is zeroed
                            ' afterwards so the next group does not inherit values.
                            If ((UsedGroups IsNot Nothing) AndAlso (UsedGroups.Contains(GroupID))) Then
                                sBuf.Remove(0, sBuf.Length)
                                sBuf.Append(GroupID)
                                For index = 0 To NumSecIDMaps - 1
                                    sBuf.Append(",")
                                    ' CStr writes each UInt64 as its decimal digits.
                                    sBuf.Append(CStr(SecureMap(index)))
                                Next
                                outFile.WriteLine(sBuf.ToString())
                            End If

                            ' Reset
                            ReDim SecureMap(NumSecIDMaps - 1)
                        End If
                    Next
                End If
            End If

            outFile.Flush()
            outFile.Close()
            outFile = Nothing

            ' OK is False after a zero map count or a failed group lookup, so False is returned
            ' even though an empty file was still created.
            Success = OK

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Success = False
        Finally
            If (outFile IsNot Nothing) Then
                outFile.Close()
                outFile = Nothing
            End If
        End Try
        Return Success
    End Function

#End Region

End Class

''' <summary>
''' Five independent Boolean flags; Dim fields in a Structure are Public, and a new value starts
''' with every flag False.
''' </summary>
Friend Structure DEFAULT_ITEMS_SAVED
    Dim BoxName As Boolean
    Dim HostName As Boolean
    Dim SetupValues As Boolean
    Dim DNS As Boolean
    Dim Security As Boolean
End Structure

''' <summary>
''' Members have no explicit values, so StepReplace is 0 through StepReset at 5; reordering them
''' changes those numbers.
''' </summary>
Friend Enum ReplaceSteps
    StepReplace
    StepDistribute
    StepFirmware
    StepVerify
    StepUpdate
    StepReset
End Enum
