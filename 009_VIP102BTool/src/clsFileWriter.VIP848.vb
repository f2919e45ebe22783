Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileWriter

    ''' <summary>
    ''' Writes one "FromMin,FromMax,Destination" line per caller-ringing record for the unit. A
    ''' failed lookup returns False and creates no file. An empty list still creates an empty file
    ''' and returns True.
    ''' </summary>
    Private Function WriteCIDRinging(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        'Note: This writes a file that is only used with the V model.

        Dim FuncRetVal As Boolean
        Dim FileName As String
        Dim TextLine As String
        Dim FileWriter As StreamWriter = Nothing
        Dim CIDItem As dbCIDRinging
        Dim CIDList As List(Of dbCIDRinging) = Nothing

        Try
            FuncRetVal = False

            'Get the file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.CIDRinging)

            If dbAccess.CIDRinging_GetByBox(CIDList, MacNum) Then
                'Open a file for output
                FileWriter = CreateTextFile(FileName)

                For Each CIDItem In CIDList
                    TextLine = CIDItem.FromMin & ","
                    TextLine &= CIDItem.FromMax & ","
                    TextLine &= CIDItem.Destination

                    FileWriter.WriteLine(TextLine)
                Next

                'Done writing the file
                FileWriter.Flush()
                FileWriter.Close()
                FileWriter = Nothing

                ' This is set only after Close, so an exception while writing or closing returns
                ' False.
                FuncRetVal = True
            End If

            Return FuncRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FuncRetVal
        Finally
            ' This closes a writer left open by an exception. The normal path has already set it
            ' to Nothing, so it is not closed twice.
            If FileWriter IsNot Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes one "DialCode,Destination" line per code translation, so dial code 100 to destination
    ''' 250 gives "100,250". A failed lookup returns False and creates no file. An empty list gives
    ''' an empty file and True.
    ''' </summary>
    Private Function WriteCodeTrans(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        'Note: This writes a file that is only used with the V model.

        Dim FuncRetVal As Boolean
        Dim FileName As String
        Dim TextLine As String
        Dim FileWriter As StreamWriter = Nothing
        Dim CodeTransItem As dbCodeTrans
        Dim CodeTransList As List(Of dbCodeTrans) = Nothing

        Try
            FuncRetVal = False

            'Get the file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.CodeTrans)

            If dbAccess.CodeTrans_GetByBox(CodeTransList, MacNum) Then
                'Open a file for output
                FileWriter = CreateTextFile(FileName)

                For Each CodeTransItem In CodeTransList
                    TextLine = CodeTransItem.DialCode & "," & CodeTransItem.Destination

                    FileWriter.WriteLine(TextLine)
                Next

                'Done writing the file
                FileWriter.Flush()
                FileWriter.Close()
                FileWriter = Nothing

                ' This is set only after Close, so an exception during writing returns False.
                FuncRetVal = True
            End If

            Return FuncRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FuncRetVal
        Finally
            If FileWriter IsNot Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the unit's comment text with Write, not WriteLine, so no line break is added after
    ''' it. A failed lookup returns False and creates no file.
    ''' </summary>
    Private Function WriteComments(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        'Note: This writes a file that is used in all models.

        Dim FuncRetVal As Boolean
        Dim FileName As String
        Dim FileWriter As StreamWriter = Nothing
        Dim Cmnts As dbComments = Nothing

        Try
            FuncRetVal = False

            'Get the file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.Comments)

            If dbAccess.Comments_GetItem(Cmnts, MacNum) Then
                FileWriter = CreateTextFile(FileName)
                ' The text is written exactly as stored, including any line breaks it already
                ' contains.
                FileWriter.Write(Cmnts.Comments)
                FileWriter.Flush()
                FileWriter.Close()
                FileWriter = Nothing

                FuncRetVal = True
            End If

            Return FuncRetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return FuncRetVal
        Finally
            If FileWriter IsNot Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes one line per control group as "DialCode[,GroupName][,Member...]". The file is opened
    ''' before any lookup, so a failed lookup leaves an empty or partial file while False is
    ''' returned.
    ''' </summary>
    Private Function WriteControlGroups(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer) As Boolean
        Dim FuncRetVal As Boolean
        Dim IDX As Integer
        Dim IDX2 As Integer
        Dim FileName As String
        Dim DialCode As String
        Dim GroupName As String
        Dim MemberCount As Integer
        Dim MemberLine As String
        Dim LimitCG As Boolean
        Dim FileWriter As StreamWriter = Nothing
        Dim CtrlGroupList As List(Of dbControlGroup) = Nothing
        Dim RelayMemList As List(Of dbControlGroupMems) = Nothing

        Try
            ' This starts at success. Only a failed lookup clears it, and the catch returns False
            ' on its own.
            FuncRetVal = True               'Set to success

            ' When LimitCG is set, groups with no nonempty members are left out of the file. When
            ' it is clear, every group gets a line.
            LimitCG = DEVINFO(DevType).LimitCtrlGroups

            'Get the file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.Group848)

            'Open the file for output
            FileWriter = CreateTextFile(FileName)

            'Build an intial string builder object so we won't have to reallocate memory for it later
            '- Start off with a 1,500 character capacity
            Dim TextLine As New System.Text.StringBuilder(1500)

            'Get all the Local database Control Group records from the DataAccess database
            If Not dbAccess.RelayGroup_GetAll(CtrlGroupList) Then
                ' The group list is fetched without MacNum, so every stored control group is
                ' written, not only groups tied to this unit.
                FuncRetVal = False
            Else
                'See if we have any records to write to the file
                If CtrlGroupList.Count > 0 Then
                    'For each record found...
                    For IDX = 0 To (CtrlGroupList.Count - 1)
                        MemberCount = 0
                        ' These are reset for every group so that one group's members never carry
                        ' into the next. A group with NumMembers 0 then gets an empty list, not
                        ' the previous group's list.
                        RelayMemList = Nothing

                        'Clear out the text buffer
                        TextLine.Clear()

                        'Get the dial code and group name for this record
                        DialCode = CtrlGroupList(IDX).DialCode
                        GroupName = CtrlGroupList(IDX).GroupName

                        'Only retrieve the member list from the DataAccess database if we have members to retrieve
                        If CtrlGroupList(IDX).NumMembers > 0 Then
                            'Get all the members from the current Control Group record
                            If Not dbAccess.RelayGroupMems_GetMembers(RelayMemList, DialCode) Then
                                'Database error
                                FuncRetVal = False
                                ' Lines already written stay in the file. The file is still
                                ' flushed and closed below, and False is returned.
                                Exit For        'Exit the loop
                            End If
                        End If

                        'Use a blank member list if none was returned to us
                        If RelayMemList Is Nothing Then RelayMemList = New List(Of dbControlGroupMems)

                        'Add the dial code to the text line
                        TextLine.Append(DialCode)

                        'Add the group name to the text line
                        If GroupName.Length > 0 Then
                            TextLine.Append(",")
                            TextLine.Append(GroupName)
                        Else
                            ' With no group name but with members, an empty name field is kept so
                            ' members always start at the third field. For example, dial code 500
                            ' with no name and members A and B gives "500,,A,B". With no name and
                            ' no members the line is just "500". If every member string is empty,
                            ' the line ends in a lone comma, as in "500,".
                            If RelayMemList.Count > 0 Then
                                TextLine.Append(",")
                            End If
                        End If

                        'Are there any members that belong to this group?
                        If RelayMemList.Count > 0 Then
                            'Yes, loop through and add the members found
                            For IDX2 = 0 To (RelayMemList.Count - 1)
                                'Limit the number of members allowed in this group
                                If MemberCount >= 80 Then Exit For          'Should NEVER happen, but just in case

                                'Get the current member's string for this current group
                                MemberLine = RelayMemList(IDX2).CodeString

                                'Does the current member string have data in it?
                                If (Len(MemberLine) > 0) Then
                                    'Yes, add it to the group.
                                    TextLine.Append(",")
                                    TextLine.Append(MemberLine)
                                    ' Only nonempty member strings count, both toward the
                                    ' 80-member cap above and toward the LimitCG test below.
                                    ' Members past the 80th are dropped from the line.
                                    MemberCount += 1
                                End If
                            Next
                        End If

                        'Does this current group have any members in it?
                        If (Not LimitCG) Or (MemberCount > 0) Then   'If LimitCG=FALSE then this is a DX model...always record
                            'Write the current line of text to the control groups file
                            FileWriter.WriteLine(TextLine.ToString)
                        End If
                    Next

                End If
            End If

            'Flush and close the file writer
            FileWriter.Flush()
            ' The file is closed here even when a lookup failed, so the caller must rely on the
            ' return value, not on the file's existence.
            FileWriter.Close()
            FileWriter = Nothing

            'Return the function's success/failure condition to the caller
            Return FuncRetVal
        Catch ex As Exception
            'Assume FAILURE
            Trace.WriteLine(ex.ToString)
            ' Any exception returns False, whatever FuncRetVal held.
            Return False
        Finally
            'Always clean up file i/o objects
            If FileWriter IsNot Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes key=value lines for eight inputs (sw0 to sw7) and eight relays (rel0 to rel7), plus
    ''' the TTL, syslog settings, and the unit's dial code and description. The file is opened
    ''' first. If any of the four lookups fails, the file holds at most the localDialCode line and
    ''' False is returned.
    ''' </summary>
    Private Function Write848File(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version) As Boolean
        Dim IDX As Integer
        Dim FileName As String
        Dim FileCreated As Boolean
        Dim IsFrontier As Boolean
        Dim Line As System.Text.StringBuilder
        Dim fw As StreamWriter = Nothing
        Dim SysLogData As dbSyslog = Nothing
        Dim InputData As dbInput848 = Nothing
        Dim InputDefault As dbInput848 = Nothing
        Dim RelayData As dbRelay848 = Nothing
        Dim RelayDefault As dbRelay848 = Nothing
        Dim GetBox As dbChannel = Nothing
        Dim InputDict As Dictionary(Of Integer, dbInput848) = Nothing
        Dim RelayDict As Dictionary(Of Integer, dbRelay848) = Nothing

        Try
            'Initialize to success
            FileCreated = True

            FileName = FilePath & DataFiles.GetFileName(VoipFiles.Dev848)

            fw = CreateTextFile(FileName)           'Open a file for output

            ' 50 is only the initial capacity. The builder grows for longer control code strings.
            Line = New System.Text.StringBuilder(50)
            ' Channels with no stored record are written with these defaults, so each per-channel
            ' key always gets exactly eight lines.
            InputDefault = New dbInput848
            InitDefaults(InputDefault)

            RelayDefault = New dbRelay848
            InitDefaults(RelayDefault)

            'Is this a F/V model?
            IsFrontier = DEVINFO(DevType).AllowVPH(FeatSet, VersObj)

            'Get the local box dial code and write it to file
            If Not dbAccess.Channels_GetItem(GetBox, MacNum, 0) Then
                ' Every later step is skipped when this lookup fails. GetBox is also needed later
                ' for localDescription.
                FileCreated = False
            Else
                fw.WriteLine("localDialCode=" & GetBox.DialCode)        'Write the local dial code to file
            End If

            ' The lookups run in this order, and each one runs only if every earlier one
            ' succeeded.
            If FileCreated Then
                'Get all io records for this mac address
                If Not dbAccess.Inputs848_GetAll(InputDict, MacNum) Then FileCreated = False
            End If

            If FileCreated Then
                If Not dbAccess.Relays848_GetAll(RelayDict, MacNum) Then FileCreated = False
            End If

            If FileCreated Then
                If Not dbAccess.Syslog_GetItem(SysLogData, MacNum) Then FileCreated = False
            End If

            If FileCreated Then
                '-------------------------------------------------------
                '- Write the destination dial code records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        ' Only keys 0 to 7 are read. Records stored under any other key are never
                        ' written.
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    ' The builder is cleared on each pass so that one channel's text never carries
                    ' into the next line.
                    Line.Remove(0, Line.Length)         'Clear out the text string builder
                    Line.Append("sw")
                    Line.Append(IDX)
                    Line.Append("_destDial=")
                    Line.Append(InputData.ControlCodeString)

                    fw.WriteLine(Line.ToString)
                Next

                '-------------------------------------------------------
                '- Write the priority records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_priority=" & InputData.Priority)
                Next

                '-------------------------------------------------------
                '- Write the send state records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_sendGoNonDefState=" & InputData.SendState)
                Next

                '-------------------------------------------------------
                '- Write the group handshake records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    'Text representation for each input's group handshake selection
                    If InputData.GroupHandshake Then
                        fw.WriteLine("sw" & IDX & "_groupHandshake=ENABLED")
                    Else
                        fw.WriteLine("sw" & IDX & "_groupHandshake=DISABLED")
                    End If
                Next

                '-------------------------------------------------------
                '- Write the default state records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If RelayDict.ContainsKey(IDX) Then
                        RelayData = RelayDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        RelayData = RelayDefault        'No, use defaults
                    End If

                    fw.WriteLine("rel" & IDX & "_defState=" & RelayData.DefState)
                Next

                '-------------------------------------------------------
                '- Write the follow relay records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If RelayDict.ContainsKey(IDX) Then
                        RelayData = RelayDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        RelayData = RelayDefault        'No, use defaults
                    End If

                    ' FollowCode "OFF" is written alone. Any other code is joined to the relay
                    ' number with a hyphen, so code 300 and relay 2 give "rel0_followRel=300-2".
                    If RelayData.FollowCode = "OFF" Then
                        fw.WriteLine("rel" & IDX & "_followRel=" & RelayData.FollowCode)
                    Else
                        fw.WriteLine("rel" & IDX & "_followRel=" & RelayData.FollowCode & "-" & RelayData.FollowRelay)
                    End If
                Next

                '-------------------------------------------------------
                '- Write the monitor remote interval records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If RelayDict.ContainsKey(IDX) Then
                        RelayData = RelayDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        RelayData = RelayDefault        'No, use defaults
                    End If

                    fw.WriteLine("rel" & IDX & "_monRemRelInterval=" & RelayData.MonitorInterval)
                Next

                '-------------------------------------------------------
                '- Write the TTL to file
                fw.WriteLine("timeToLive=" & SysLogData.TTL)             'Value is stored in the VIP-102B in milliseconds


                '-------------------------------------------------------
                '- Write the syslog status (Unicast CTL) to file
                If SysLogData.UnicastCtl Then
                    'ENABLED
                    fw.WriteLine("sysLogUnicastCtl=ENABLED")
                Else
                    'DISABLED
                    fw.WriteLine("sysLogUnicastCtl=DISABLED")
                End If

                '-------------------------------------------------------
                '- Write the unicast destination IP address to file
                fw.WriteLine("sysLogUnicastIP=" & SysLogData.UnicastIP)


                '-------------------------------------------------------
                '- Write the syslog status (Multicast CTL) to file
                If SysLogData.MulticastCtl Then
                    'ENABLED
                    fw.WriteLine("sysLogMulticastCtl=ENABLED")
                Else
                    'DISABLED
                    fw.WriteLine("sysLogMulticastCtl=DISABLED")
                End If

                '-------------------------------------------------------
                '- Write the multicast destination IP address to file
                fw.WriteLine("sysLogMulticastIP=" & SysLogData.MulticastIP)


                '-------------------------------------------------------
                '- Write the multicast destination Port Number to file
                fw.WriteLine("sysLogMulticastPort=" & SysLogData.MulticastPort)


                '-------------------------------------------------------
                '- Write the syslog terminal status to file
                If SysLogData.TerminalCtl Then
                    'ENABLED
                    fw.WriteLine("sysLogTerminalCtl=ENABLED")
                Else
                    'DISABLED
                    fw.WriteLine("sysLogTerminalCtl=DISABLED")
                End If


                '-------------------------------------------------------
                '- Write the input station descriptions to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_name=" & InputData.Description)
                Next


                '-------------------------------------------------------
                '- Write the relay station descriptions to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If RelayDict.ContainsKey(IDX) Then
                        RelayData = RelayDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        RelayData = RelayDefault        'No, use defaults
                    End If

                    fw.WriteLine("rel" & IDX & "_name=" & RelayData.Description)
                Next


                '-------------------------------------------------------
                '- Write the box description to file
                fw.WriteLine("localDescription=" & GetBox.Description)


                '-------------------------------------------------------
                '- Write the input Re-bark interval records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_resendInterval=" & InputData.ResendInterval)
                Next


                '-------------------------------------------------------
                '- Write the input Re-bark check (resend check) interval records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_resendChkInterval=" & InputData.ResendCheck)
                Next


                '-------------------------------------------------------
                '- Write the input destination format records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If InputDict.ContainsKey(IDX) Then
                        InputData = InputDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        InputData = InputDefault        'No, use defaults
                    End If

                    fw.WriteLine("sw" & IDX & "_destFormat=" & InputData.DestFormat)
                Next


                '-------------------------------------------------------
                '- Write the relay control indication records to file
                For IDX = 0 To 7
                    'Does the input manager offer this current channel?
                    If RelayDict.ContainsKey(IDX) Then
                        RelayData = RelayDict(IDX)      'Yes, use current channel's data
                    Else
                        'No, use defaults
                        RelayData = RelayDefault        'No, use defaults
                    End If

                    fw.WriteLine("rel" & IDX & "_followFormat=" & RelayData.FollowFormat)
                Next


                ' These keys are written only when the device type supports them for this version.
                ' When unsupported, the keys are left out entirely rather than written with
                ' defaults. Ext848Values and SIPControl test the version only; the boot and
                ' validity delay checks also test the feature set.
                If DEVINFO(DevType).Ext848Values.HasFeature(VersObj) Then
                    '-------------------------------------------------------
                    '- Write the relay blink rate records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_blinkRate=" & RelayData.BlinkRate)
                    Next


                    '-------------------------------------------------------
                    '- Write the relay NC flash records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_blinkOn=" & RelayData.BlinkOn)
                    Next
                End If


                ' IsFrontier is tested in three places so that each section keeps its place in the
                ' file. Merging these blocks would change the order of the keys.
                If IsFrontier Then
                    '-------------------------------------------------------
                    '- Write the relay Control Mode records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_ctlMode=" & RelayData.CtlMode)
                    Next

                    '-------------------------------------------------------
                    '- Write the input Control Mode records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        fw.WriteLine("sw" & IDX & "_ctlMode=" & InputData.CtlMode)
                    Next


                    '-------------------------------------------------------
                    '- Write the relay deactivation mode records
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_deactivationMode=" & RelayData.DeactivateMode)
                    Next


                    '-------------------------------------------------------
                    '- Write the input deactivation mode records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        fw.WriteLine("sw" & IDX & "_deactivationMode=" & InputData.DeactivateMode)
                    Next
                End If

                If DEVINFO(DevType).Inputs_BootDelay.HasFeature(FeatSet, VersObj) Then
                    '-------------------------------------------------------
                    '- Write the input Boot Delay records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        fw.WriteLine("sw" & IDX & "_bootDelayDuration=" & InputData.BootDelay)
                    Next
                End If

                If DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj) Then
                    '-------------------------------------------------------
                    '- Write the input Validity Delay records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        fw.WriteLine("sw" & IDX & "_validityDelay=" & InputData.ValidityDelay)
                    Next
                End If

                If IsFrontier Then
                    '-------------------------------------------------------
                    '- Write the relay Activation Time records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_activationTime=" & RelayData.BaseActiveTime)
                    Next

                    '-------------------------------------------------------
                    '- Write the input Activation Time records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        fw.WriteLine("sw" & IDX & "_activationTime=" & InputData.BaseActiveTime)
                    Next
                End If

                If DEVINFO(DevType).SIPControl.HasFeature(VersObj) Then
                    '-------------------------------------------------------
                    '- Write the input/ctlGrp SIP Activation Time records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        ' The rel SIP times come from the relay records with the same number.
                        fw.WriteLine("rel" & IDX & "_SIPactivationTime=" & RelayData.SIPActiveTime)
                    Next

                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        ' The ctlGrp keys numbered 0 to 7 take their values from the input record
                        ' with the same number, not from control group data.
                        fw.WriteLine("ctlGrp" & IDX & "_SIPactivationTime=" & InputData.SIPActiveTime)
                    Next
                End If

                If IsFrontier Then
                    '-------------------------------------------------------
                    '- Write the input/ctlGrp VPH Activation Time records to file
                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If RelayDict.ContainsKey(IDX) Then
                            RelayData = RelayDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            RelayData = RelayDefault        'No, use defaults
                        End If

                        fw.WriteLine("rel" & IDX & "_VPHactivationTime=" & RelayData.VPHActiveTime)
                    Next

                    For IDX = 0 To 7
                        'Does the input manager offer this current channel?
                        If InputDict.ContainsKey(IDX) Then
                            InputData = InputDict(IDX)      'Yes, use current channel's data
                        Else
                            'No, use defaults
                            InputData = InputDefault        'No, use defaults
                        End If

                        ' As with the SIP times, the ctlGrp VPH times come from the input records
                        ' with the same number.
                        fw.WriteLine("ctlGrp" & IDX & "_VPHactivationTime=" & InputData.VPHActiveTime)
                    Next
                End If

            End If

            'Flush all data and close the file
            fw.Flush()
            ' The file is closed here even after a failed lookup, so its existence alone does not
            ' mean the settings were written.
            fw.Close()
            fw = Nothing

            'Return the success/failure status to the caller
            Return FileCreated
        Catch ex As Exception
            'Assume FAILURE
            Trace.WriteLine(ex.ToString)
            ' Any exception returns False. Whatever was already written is not removed here.
            Return False
        Finally
            'Always clean up file i/o objects
            If fw IsNot Nothing Then
                fw.Close()
                fw = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the advanced network options and exactly twenty broadcast subnet lines. Both lookups
    ''' run before the file is opened, so a failed lookup creates no file and returns False.
    ''' </summary>
    Private Function WriteAdvNetwork(ByVal MacNum As String, ByVal FilePath As String) As Boolean
        Dim IDX As Integer
        Dim IDX2 As Integer
        Dim FileName As String
        Dim TextLine As String
        Dim FileCreated As Boolean
        Dim fw As StreamWriter = Nothing
        Dim AdvNetData As dbAdvNetwork = Nothing
        Dim SubnetList As List(Of dbBroadSubnet) = Nothing

        Try
            'Initialize to success
            FileCreated = True

            'Get the file name
            FileName = FilePath & DataFiles.GetFileName(VoipFiles.Sys848)

            'Get all local Advanced Network data records. There should only be one record for this mac address
            If FileCreated Then
                If Not dbAccess.AdvNetwork_GetItem(AdvNetData, MacNum) Then FileCreated = False
            End If

            'Get all local Broadcast Subnet data records for this mac address
            If FileCreated Then
                If Not dbAccess.BroadSubnets_GetRecs(SubnetList, MacNum) Then FileCreated = False
            End If

            'Are we still on the up and up?
            If FileCreated Then
                ' The file is opened only after both lookups succeed, unlike the control group and
                ' 848 files.
                fw = CreateTextFile(FileName)           'Open a file for output

                '-------------------------------------------------------
                '- Write the send method to file
                fw.WriteLine("sendMultiRelayCtlMethod=" & AdvNetData.MultiCtlMethod)

                '-------------------------------------------------------
                '- Write the send multicast arps to file
                If AdvNetData.MulticastArps Then
                    'ENABLED
                    fw.WriteLine("sendMulticastArps=ENABLED")
                Else
                    'DISABLED
                    fw.WriteLine("sendMulticastArps=DISABLED")
                End If


                '-------------------------------------------------------
                '- Write the send subnet arps to file
                If AdvNetData.SubnetArps Then
                    'ENABLED
                    fw.WriteLine("sendSubnetArps=ENABLED")
                Else
                    'DISABLED
                    fw.WriteLine("sendSubnetArps=DISABLED")
                End If


                '-------------------------------------------------------
                '- Write the broadcast subnet addresses to file.
                '- There are 20 allowed broadcast subnet addresses.
                '- Values will be zeroed if not programmed by user
                '- Format: subnet0=<12 characters>
                '- REF: TX Packet 5.5.5.1.20.1
                IDX2 = 0
                ' There are always 20 lines, subnet0 to subnet19, filled from the records in list
                ' order. Records past the twentieth are not written. An index with no record gets
                ' nothing after "=". For example, three records fill subnet0 to subnet2, and
                ' subnet3= through subnet19= are written empty.
                For IDX = 0 To 19
                    TextLine = "subnet" & IDX & "="
                    ' A Nothing list is handled like an empty one, so all twenty lines are still
                    ' written.
                    If SubnetList IsNot Nothing Then
                        If (SubnetList.Count > 0) AndAlso (IDX2 <= (SubnetList.Count - 1)) Then
                            TextLine &= SubnetList(IDX2).BroadAddr
                            ' IDX2 advances only when a record is written, so it matches IDX until
                            ' the records run out.
                            IDX2 += 1
                        End If
                    End If

                    'Write the current line to file
                    fw.WriteLine(TextLine)
                Next


                'Close the file
                fw.Flush()
                fw.Close()
                fw = Nothing
            End If

            'Return success/failure to the caller
            Return FileCreated
        Catch ex As Exception
            'Assume FAILURE
            Trace.WriteLine(ex.ToString)
            ' Any exception returns False, even if the file was already partly written.
            Return False
        Finally
            'Always clean up file i/o objects
            If fw IsNot Nothing Then
                fw.Close()
                fw = Nothing
            End If
        End Try
    End Function

End Class
