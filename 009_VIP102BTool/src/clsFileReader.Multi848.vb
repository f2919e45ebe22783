' Reads relay, syslog, advanced network and broadcast subnet settings for one device from its two
' configuration files, Dev848 and Sys848, into record objects. Each method builds the file path
' with DataFiles.GetFileName and GetFullPath from ReadVals, loads the whole file into one string
' with ReadCompleteFile, and then pulls named values out of that string with GetItemValue. Relay
' and syslog values come from Dev848, while the network options and subnets come from Sys848.
' Every method first replaces its ByRef output with a new record or list and stamps it with
' ReadVals.MacNum. It returns False if the file cannot be read or an exception is traced, and True
' otherwise.
Partial Friend Class clsFileReader

    ''' <summary>
    ''' read multi 848 relay config
    ''' </summary>
    Private Function ReadMulti848Relays(ByRef ReadVals As clsReadVals, ByRef RelayRecs As List(Of VoipDataAccess.DataItems.dbRelay848),
                                        RelayNums As List(Of Integer)) As Boolean
        Dim z As Integer
        Dim NumOfRelays As Integer
        Dim ok As Boolean
        Dim FileName As String

        Dim FileVals As String = ""

        Try
            ok = True

            ' The output list is replaced first, so the caller gets an empty list when RelayNums
            ' is empty or the file read fails. If an exception stops the loop, the list may be
            ' only partly filled.
            RelayRecs = New List(Of VoipDataAccess.DataItems.dbRelay848)
            Dim MacNum As String = ReadVals.MacNum

            NumOfRelays = RelayNums.Count
            ' With no relay numbers the file is never opened and the function returns True with an
            ' empty list.
            If NumOfRelays > 0 Then
                ' Relay settings are read from the Dev848 file, not the Sys848 network file.
                FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Dev848)
                FileName = GetFullPath(ReadVals, FileName)

                ' A failed read adds no records and makes the function return False.
                If Not ReadCompleteFile(FileName, FileVals) Then
                    ok = False
                Else
                    ' One record is built per entry in RelayNums, in list order, and a repeated
                    ' number yields a repeated record. Keys join the relay number with a suffix,
                    ' so relay 3 reads "rel3_name", "rel3_defState" and so on.
                    For z = 0 To NumOfRelays - 1
                        Dim RelayNum As Integer = RelayNums(z)

                        Dim TmpRec As New VoipDataAccess.DataItems.dbRelay848
                        ' Defaults are applied first, so BlinkRate and BlinkOn keep their default
                        ' values when their keys are absent or fail the checks below.
                        modDefaultVIP.InitDefaults(TmpRec)
                        TmpRec.MacNum = MacNum
                        TmpRec.RelayNum = RelayNum

                        TmpRec.Description = GetItemValue(FileVals, "rel" & RelayNum & "_name")
                        TmpRec.DefState = GetItemValue(FileVals, "rel" & RelayNum & "_defState")
                        ' Val gives 0 for a missing or non-numeric interval.
                        TmpRec.MonitorInterval = Val(GetItemValue(FileVals, "rel" & RelayNum & "_monRemRelInterval"))
                        Dim Ctl As String = "rel" & RelayNum & "_followRel"
                        Dim FTmp As String = GetItemValue(FileVals, Ctl)
                        Dim TmpOk As Boolean = False

                        Dim FormatVal As VoipDeviceInfo.DeviceEnums.CodeMapFormats = 0
                        Ctl = "rel" & RelayNum & "_followFormat"
                        ' The format is taken only when the lookup reports success through TmpOk
                        ' and the text is non-empty and all digits. Otherwise FormatVal stays 0.
                        Dim TmpStr As String = GetItemValue(FileVals, Ctl, TmpOk)
                        If TmpOk Then
                            If Len(TmpStr) > 0 AndAlso modUtility.AllDigits(TmpStr) Then
                                FormatVal = CInt(Val(TmpStr))
                            End If
                        End If

                        ' A follow value has the form code-relay. "OFF" or an empty value switches
                        ' following off and clears the relay and format.
                        If FTmp = "OFF" Or Len(FTmp) = 0 Then
                            TmpRec.FollowCode = "OFF"
                            TmpRec.FollowRelay = 0
                            TmpRec.FollowFormat = 0
                        Else
                            Dim Pos As Integer
                            Pos = InStr(FTmp, "-")
                            ' Pos is 0 when there is no dash, so Pos <= 1 catches both a missing
                            ' dash and a leading one. Pos = Len catches a trailing dash. For
                            ' example, "-2" and "ABC-" both fall back to OFF.
                            If Pos <= 1 Or Pos = Len(FTmp) Then
                                TmpRec.FollowCode = "OFF"
                                TmpRec.FollowRelay = 0
                                TmpRec.FollowFormat = 0
                            Else
                                ' For "ABC-2", Pos is 4, so FollowCode becomes "ABC" and
                                ' FollowRelay becomes 2. Val reads only leading digits, so
                                ' "ABC-2x" also gives relay 2.
                                TmpRec.FollowCode = Mid(FTmp, 1, Pos - 1)
                                TmpRec.FollowRelay = Val(Mid(FTmp, Pos + 1))
                                TmpRec.FollowFormat = FormatVal
                            End If
                        End If

                        'Cadence Rate 648
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_blinkRate"
                        Dim BlinkTmp As String = GetItemValue(FileVals, Ctl, TmpOk)
                        ' BlinkRate is set only for a non-blank, all-digit value. Any other value
                        ' leaves the default from InitDefaults in place.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) AndAlso AllDigits(BlinkTmp) Then
                            TmpRec.BlinkRate = CInt(BlinkTmp)
                        End If

                        'Blink On 648
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_blinkOn"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' BlinkOn is stored as the raw text with no numeric check.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.BlinkOn = BlinkTmp
                        End If

                        'SIP activation time
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_SIPactivationTime"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' A missing or blank SIP time defaults to 5. Val turns text such as "7s"
                        ' into 7 and "abc" into 0.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.SIPActiveTime = CInt(Val(BlinkTmp))
                        Else
                            TmpRec.SIPActiveTime = 5
                        End If

                        'VPH activation time
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_VPHactivationTime"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' The VPH activation time uses the same rule as the SIP time, defaulting
                        ' to 5.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.VPHActiveTime = CInt(Val(BlinkTmp))
                        Else
                            TmpRec.VPHActiveTime = 5
                        End If

                        'Base activation time
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_activationTime"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' Unlike the SIP and VPH times, a missing base activation time defaults to
                        ' 0.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.BaseActiveTime = CInt(Val(BlinkTmp))
                        Else
                            TmpRec.BaseActiveTime = 0
                        End If

                        'Control Mode
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_ctlMode"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' A missing or blank control mode becomes 0, and non-numeric text also
                        ' becomes 0 through Val.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.CtlMode = CInt(Val(BlinkTmp))
                        Else
                            TmpRec.CtlMode = 0
                        End If

                        'Deactivation Mode
                        TmpOk = False
                        Ctl = "rel" & RelayNum & "_deactivationMode"
                        BlinkTmp = GetItemValue(FileVals, Ctl, TmpOk)
                        ' A missing or blank deactivation mode also becomes 0.
                        If TmpOk AndAlso Not String.IsNullOrWhiteSpace(BlinkTmp) Then
                            TmpRec.DeactivateMode = CInt(Val(BlinkTmp))
                        Else
                            TmpRec.DeactivateMode = 0
                        End If

                        ' The record is added only after all of its fields are set, so a failure
                        ' partway through a relay never adds a half-built record.
                        RelayRecs.Add(TmpRec)
                    Next z
                End If
            End If

            Return ok
        Catch ex As Exception
            ' Any exception is written to Trace, and the function returns False with whatever
            ' records were already added.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the syslog settings from the Dev848 file into a new record.
    ''' </summary>
    Private Function ReadMulti848Syslog(ByRef ReadVals As clsReadVals, ByRef SysRec As VoipDataAccess.DataItems.dbSyslog) As Boolean
        Dim FileName As String
        Dim FileVals As String = ""
        Dim ok As Boolean

        Try
            ok = True
            ' A new record is assigned before the read, so the caller gets an empty record rather
            ' than Nothing when the file is missing.
            SysRec = New VoipDataAccess.DataItems.dbSyslog
            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Dev848)
            FileName = GetFullPath(ReadVals, FileName)
            If Not ReadCompleteFile(FileName, FileVals) Then
                ok = False
            Else
                SysRec.MacNum = ReadVals.MacNum
                ' Val gives a TTL of 0 when the key is missing or non-numeric.
                SysRec.TTL = Val(GetItemValue(FileVals, "timeToLive"))

                Dim Tmp As String = GetItemValue(FileVals, "sysLogUnicastCtl")
                ' Only the exact text "ENABLED" counts as on. A missing key, lowercase text or any
                ' other value gives False, and the same rule applies to the multicast and terminal
                ' flags.
                SysRec.UnicastCtl = (Tmp = "ENABLED")
                SysRec.UnicastIP = GetItemValue(FileVals, "sysLogUnicastIP")
                Tmp = GetItemValue(FileVals, "sysLogMulticastCtl")
                SysRec.MulticastCtl = (Tmp = "ENABLED")
                SysRec.MulticastIP = GetItemValue(FileVals, "sysLogMulticastIP")
                ' A missing multicast port becomes 0 through Val.
                SysRec.MulticastPort = Val(GetItemValue(FileVals, "sysLogMulticastPort"))
                Tmp = GetItemValue(FileVals, "sysLogTerminalCtl")
                SysRec.TerminalCtl = (Tmp = "ENABLED")
            End If

            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the advanced network options from the Sys848 file into a new record.
    ''' </summary>
    Private Function ReadMultiAdvNetwork(ByRef ReadVals As clsReadVals, ByRef NetRec As VoipDataAccess.DataItems.dbAdvNetwork) As Boolean
        Dim FileName As String
        Dim FileVals As String = ""
        Dim ok As Boolean

        Try
            ok = True
            ' The record is created before the read, so a failed read still leaves a non-null
            ' record with no values set.
            NetRec = New VoipDataAccess.DataItems.dbAdvNetwork
            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Sys848)
            FileName = GetFullPath(ReadVals, FileName)
            If Not ReadCompleteFile(FileName, FileVals) Then
                ok = False
            Else
                NetRec.MacNum = ReadVals.MacNum
                ' The multi-relay control method is kept as raw text with no validation.
                NetRec.MultiCtlMethod = GetItemValue(FileVals, "sendMultiRelayCtlMethod")
                Dim Tmp As String = GetItemValue(FileVals, "sendMulticastArps")
                ' As with the syslog flags, the ARP options are True only for the exact text
                ' "ENABLED".
                NetRec.MulticastArps = (Tmp = "ENABLED")
                Tmp = GetItemValue(FileVals, "sendSubnetArps")
                NetRec.SubnetArps = (Tmp = "ENABLED")
            End If

            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects up to twenty distinct broadcast subnet addresses from the keys "subnet0" through
    ''' "subnet19" of the Sys848 file.
    ''' </summary>
    Private Function ReadMultiBroadSubnets(ByRef ReadVals As clsReadVals, ByRef BroadRecs As List(Of VoipDataAccess.DataItems.dbBroadSubnet)) _
                                            As Boolean
        Dim z As Integer
        Dim ok As Boolean
        Dim FileName As String
        Dim FileVals As String = ""
        Dim TmpSubnet As String
        Dim BroadRec As VoipDataAccess.DataItems.dbBroadSubnet = Nothing
        Dim SubnetList As HashSet(Of String) = Nothing

        Try
            ok = True
            BroadRecs = New List(Of VoipDataAccess.DataItems.dbBroadSubnet)
            FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Sys848)
            FileName = GetFullPath(ReadVals, FileName)
            If Not ReadCompleteFile(FileName, FileVals) Then
                ok = False
            Else
                ' The set records addresses already taken, so duplicates can be caught across all
                ' twenty keys.
                SubnetList = New HashSet(Of String)
                'read sub netting entries
                For z = 0 To 19
                    TmpSubnet = ""
                    TmpSubnet = GetItemValue(FileVals, "subnet" & z)
                    ' Empty entries are skipped without ending the scan, so a gap such as an empty
                    ' "subnet2" still lets "subnet3" be read.
                    If Len(TmpSubnet) > 0 Then
                        'exclude duplicates
                        If Not SubnetList.Contains(TmpSubnet) Then
                            BroadRec = New VoipDataAccess.DataItems.dbBroadSubnet
                            BroadRec.MacNum = ReadVals.MacNum
                            BroadRec.BroadAddr = TmpSubnet
                            ' SeqNum is computed from the address text by BuildIPSeq.
                            BroadRec.SeqNum = VoipDeviceInfo.DeviceSupport.BuildIPSeq(TmpSubnet)
                            BroadRecs.Add(BroadRec)
                            ' Recording the address here makes any later identical entry get
                            ' skipped.
                            SubnetList.Add(TmpSubnet)
                        End If
                    End If
                Next z
            End If

            Return ok
        Catch ex As Exception
            ' On an exception the error is traced, and BroadRecs keeps any records added before
            ' it.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
