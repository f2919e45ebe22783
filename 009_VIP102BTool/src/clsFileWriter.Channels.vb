' Writes a box's stored settings out as plain key=value text files under the given folder path:
' one file per channel, one schedule-info file and one combined input file. Each method reads its
' records through dbAccess. It asks DEVINFO, for the given device type, which optional keys the
' feature set and version allow, and writes lines through a StreamWriter from CreateTextFile.
' Every method also closes its writer in a Finally block, so a failure part-way through a file
' still releases the handle. Exceptions are traced and reported as a False result instead of being
' raised, and the three writers need no particular call order.
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileWriter

    ''' <summary>
    ''' Writes one text file per channel of the box identified by MacNum, and returns True only if
    ''' the box record, the SID map count and every channel's lookups were read. The box record
    ''' gives the channel count, and a count of zero writes nothing and returns True. File names use
    ''' the Channel template formatted with the 1-based count, while database lookups use the
    ''' 0-based index, so the third channel is read as chan 2 and written under the name built from
    ''' 3.
    ''' </summary>
    Private Function WriteChannels(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As System.Version, ByVal UseSecurity As Boolean) As Boolean

        ' One writer is reused for every channel file and set back to Nothing after each close, so
        ' the Finally block only closes a file left open by an exception.
        Dim TextOut As System.IO.StreamWriter = Nothing
        Dim IPBuffer() As UInt64 = Nothing
        Dim boxobj As dbBox = Nothing
        Dim ChanObj As dbChannel = Nothing
        Dim SecPortObj As dbSecurePort = Nothing
        Dim SecChanObj As dbSecureChannel = Nothing
        ' Holds 0-based channel indexes read from the GB_PageOnlyChans feature values; it stays
        ' Nothing when the device lacks that feature, and its one use checks for Nothing first.
        Dim OnlyPageChans As HashSet(Of Integer) = Nothing
        Dim NumChans As Integer
        Dim cnt1 As Integer
        Dim Filename As String
        Dim ChanDesc As String
        Dim SuccessFlag As Boolean
        Dim ChanOK As Boolean
        Dim HasOneWaySetting As Boolean
        Dim HasSpkrSuper As Boolean
        Dim NumSIDMaps As Integer
        Dim HasIdleTimeout As Boolean
        Dim chan As Integer
        Dim SetPageMode As Boolean

        Dim StealthPWD As String
        Try

            SuccessFlag = True

            ' The value is passed as the map count to SecureChannelMaps_GetMaps, and it is only
            ' replaced by the database count when security is requested on a device with secure
            ' destinations.
            NumSIDMaps = 1 ' init to 1 to deal with devices which do not support SIDs
            If SuccessFlag Then
                ' Without the box record there is no channel count, so control falls through to
                ' return False with no files written.
                If Not dbAccess.Boxes_GetItem(boxobj, MacNum) Then
                    SuccessFlag = False
                End If
            End If
            If SuccessFlag Then
                ' Channels from the box record sets the loop bound; each channel index from 0 to
                ' NumChans - 1 is looked up individually.
                NumChans = boxobj.Channels

                If NumChans > 0 Then
                    ' Check secure options
                    HasSpkrSuper = DEVINFO(DevType).SecureDest.HasFeature(FeatSet, VersObj)
                    ' These capability flags depend only on device type, feature set and version,
                    ' so they are computed once before the loop. HasIdleTimeout gates the
                    ' secure-port lookup, and HasSpkrSuper gates the secure-channel and map
                    ' lookups.
                    HasIdleTimeout = DEVINFO(DevType).SecureSource.HasFeature(FeatSet, VersObj)

                    ' SetPageMode stays False unless secure destinations are supported, so the
                    ' SecureChannels lookup is never attempted on devices without them.
                    If HasSpkrSuper Then
                        SetPageMode = DEVINFO(DevType).SecureAcceptInsecure.HasFeature(FeatSet, VersObj)
                    End If

                    ' These default objects are passed to the per-channel secure lookups below;
                    ' when a lookup is skipped, the values set here are what remain.
                    SecPortObj = New dbSecurePort
                    SecPortObj.SecureID = 0
                    SecPortObj.AllowOverride = True
                    SecPortObj.RequireID = False
                    SecPortObj.UserOverPort = False
                    SecChanObj = New dbSecureChannel
                    SecChanObj.AcceptInsecure = False

                    ' If security is on and the database reports zero maps, SuccessFlag goes False
                    ' before the loop, so no channel file is written and the method returns False.
                    If UseSecurity And HasSpkrSuper Then
                        NumSIDMaps = dbAccess.SecureIDS_GetNumMaps
                        If NumSIDMaps = 0 Then
                            SuccessFlag = False
                        End If
                    End If

                    ' FeatSet is tested for Nothing here because GetFeatStringValues is then
                    ' called on it directly.
                    If FeatSet IsNot Nothing AndAlso DEVINFO(DevType).PageOnlyChans.HasFeature(FeatSet, VersObj) Then
                        OnlyPageChans = FeatSet.GetFeatStringValues(FeatureTypes.GB_PageOnlyChans)
                    End If

                    If SuccessFlag Then
                        For cnt1 = 1 To NumChans
                            ' IPBuffer is erased at the start of every iteration so map data
                            ' fetched for one channel cannot carry into the next.
                            Erase IPBuffer
                            ' The password is reset per channel because it is only assigned inside
                            ' the stealth branch, which some channels skip.
                            StealthPWD = ""
                            ChanOK = True
                            chan = cnt1 - 1
                            ' The template is re-read each pass and formatted with the 1-based
                            ' cnt1, then appended to FilePath as is, so FilePath must already end
                            ' with its separator.
                            Filename = DataFiles.GetFileName(VoipFiles.Channel)
                            Filename = FilePath & String.Format(Filename, cnt1)
                            ' ChanObj is reused across iterations and refilled by Channels_GetItem
                            ' for each index; a failed read leaves ChanOK False, and no file is
                            ' created for that channel.
                            If ChanOK AndAlso Not dbAccess.Channels_GetItem(ChanObj, MacNum, chan) Then
                                ChanOK = False
                            End If
                            ' Check for secure settings
                            If ChanOK AndAlso UseSecurity And HasIdleTimeout Then
                                ' The secure-port record is read only when security is requested
                                ' and the device supports secure sources; a failed read fails the
                                ' whole channel.
                                If Not dbAccess.SecurePorts_GetItem(MacNum, chan, SecPortObj) Then
                                    ChanOK = False
                                End If
                            End If
                            ' The secure-channel record is read only when SetPageMode is on, while
                            ' the SID map read runs for every secure-destination device using the
                            ' NumSIDMaps count found before the loop.
                            If ChanOK AndAlso UseSecurity And HasSpkrSuper Then
                                If ChanOK And SetPageMode Then
                                    If Not dbAccess.SecureChannels_GetItem(MacNum, chan, SecChanObj) Then
                                        ChanOK = False
                                    End If
                                End If
                                If ChanOK AndAlso Not dbAccess.SecureChannelMaps_GetMaps(MacNum, chan, NumSIDMaps, IPBuffer) Then
                                    ChanOK = False
                                End If
                            End If
                            ' A failed channel sets SuccessFlag but does not leave the loop, so
                            ' later channels are still attempted and written.
                            If ChanOK = False Then
                                SuccessFlag = False
                            Else

                                ' From here the keys are written in a fixed order; flags written
                                ' inline appear as 1 or 0.
                                TextOut = CreateTextFile(Filename)
                                TextOut.WriteLine("dialcode=" & ChanObj.DialCode)
                                TextOut.WriteLine("autodestination=" & ChanObj.AutoDestination)
                                TextOut.WriteLine("cidname=" & ChanObj.CIDName)
                                TextOut.WriteLine("cidnumber=" & ChanObj.CIDNumber)
                                TextOut.WriteLine("codectype=" & ChanObj.CodecType)
                                TextOut.WriteLine("fwdbusy=" & ChanObj.FwdBusy)
                                TextOut.WriteLine("fwdnoanswer=" & ChanObj.FwdNoAnswer)
                                TextOut.WriteLine("numrings=" & ChanObj.NumRings)
                                If ChanObj.VOX Then
                                    TextOut.WriteLine("vox=1")
                                Else
                                    TextOut.WriteLine("vox=0")
                                End If
                                TextOut.WriteLine("recvol=" & ChanObj.RecVol)
                                TextOut.WriteLine("xmtvol=" & ChanObj.XmtVol)

                                If ChanObj.PrivacyTone Then
                                    TextOut.WriteLine("privacytone=1")
                                Else
                                    TextOut.WriteLine("privacytone=0")
                                End If
                                ' The description goes through DEVINFO.FixChannelDesc for the
                                ' device type before writing, unlike WriteSchedInfo, which writes
                                ' the stored description unchanged.
                                ChanDesc = DEVINFO.FixChannelDesc(ChanObj.Description, DevType)

                                TextOut.WriteLine("description=" & ChanDesc)
                                If ChanObj.PreAnnounce Then
                                    TextOut.WriteLine("preannounce=1")
                                Else
                                    TextOut.WriteLine("preannounce=0")
                                End If
                                ' The dndoverridepriority key exists only for device types whose
                                ' HasChannelDNDOverride is set, and it does not depend on feature
                                ' set or version.
                                If DEVINFO(DevType).HasChannelDNDOverride Then
                                    ' Write DND priority override entry
                                    TextOut.WriteLine("dndoverridepriority=" & ChanObj.DNDOverride)
                                End If
                                ' Write out secure auto dest
                                TextOut.WriteLine("secautodest=" & ChanObj.SecAutoDestination)

                                If ChanObj.RingbackTone Then
                                    TextOut.WriteLine("ringbacktone=1")
                                Else
                                    TextOut.WriteLine("ringbacktone=0")
                                End If

                                If ChanObj.IncompleteMsg Then
                                    TextOut.WriteLine("incompletemsg=1")
                                Else
                                    TextOut.WriteLine("incompletemsg=0")
                                End If

                                If ChanObj.AuxInput Then
                                    TextOut.WriteLine("auxinput=1")
                                Else
                                    TextOut.WriteLine("auxinput=0")
                                End If
                                ' Both timeouts are written on every channel with no feature
                                ' check, under key names that differ from the property names.
                                TextOut.WriteLine("inactivitytimeout=" & ChanObj.IdleTimeout)
                                TextOut.WriteLine("connectiontimeout=" & ChanObj.CallTimer)

                                ' For Dual (selectable) types, no oneway line is written when the version does
                                ' not allow the toggle. OneWayGlobal picks the box-wide flag over
                                ' the channel's own flag.
                                Select Case DEVINFO(DevType).OneWayMode
                                    ' FixedOW and FixedTB write a constant value whatever the
                                    ' stored flags hold, and any mode other than the three listed
                                    ' writes no oneway line.
                                    Case VoipDeviceInfo.DeviceEnums.OneWayModes.FixedOW
                                        TextOut.WriteLine("oneway=1")
                                    Case OneWayModes.FixedTB
                                        TextOut.WriteLine("oneway=0")
                                    Case OneWayModes.Dual
                                        If DEVINFO(DevType).AllowOneWayToggle(VersObj) Then
                                            If DEVINFO(DevType).OneWayGlobal Then
                                                TextOut.WriteLine("oneway=" & BoolToString(boxobj.OneWayFlag))
                                            Else
                                                TextOut.WriteLine("oneway=" & BoolToString(ChanObj.OneWayFlag))
                                            End If
                                        End If
                                End Select

                                ' From here HasOneWaySetting works as a scratch flag that is reset
                                ' before each optional key. Most optional keys follow one rule:
                                ' they are written when the stored value differs from its empty or
                                ' default state, or when the device reports the feature, so a
                                ' value set in the database is not dropped for an older device.
                                HasOneWaySetting = False
                                ' A non-blank AutoDTMF is written even on a version without
                                ' ChannelAutoDTMF, while a blank one is written as an empty value
                                ' only when the version has the feature. This HasFeature overload
                                ' takes only the version.
                                If Not String.IsNullOrWhiteSpace(ChanObj.AutoDTMF) Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).ChannelAutoDTMF.HasFeature(VersObj) Then
                                    HasOneWaySetting = True
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("callautodtmf=" & ChanObj.AutoDTMF)
                                End If

                                ' Auto-answer and disable-speaker are gated on the version alone,
                                ' so a stored True is dropped when the version lacks the feature.
                                If DEVINFO(DevType).ChannelAutoAnswer.HasFeature(VersObj) Then
                                    TextOut.WriteLine("autoanswer=" & BoolToString(ChanObj.AutoAnswer))
                                End If

                                If DEVINFO(DevType).ChannelDisableSpeaker.HasFeature(VersObj) Then
                                    TextOut.WriteLine("disablespeaker=" & BoolToString(ChanObj.DisableSpeaker))
                                End If

                                HasOneWaySetting = False
                                ' A True HalfDuplex forces the key; a False one is written only
                                ' when the HalfDuplex capability is present.
                                If ChanObj.HalfDuplex Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).HalfDuplex.HasFeature(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("ppHalfDuplex=" & BoolToString(ChanObj.HalfDuplex))
                                End If

                                HasOneWaySetting = False
                                ' When the supervision key is written, each of the three report
                                ' keys that follow is written if LineSuper_Main is supported, or
                                ' if that key holds a non-blank text or a positive interval.
                                If ChanObj.Supervised Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).HasSpkrSupervision(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If

                                If HasOneWaySetting Then

                                    TextOut.WriteLine("supervision=" & BoolToString(ChanObj.Supervised))

                                    Dim SupervisionFlag As Boolean = DEVINFO(DevType).LineSuper_Main.HasFeature(FeatSet, VersObj)
                                    Dim HasSelfTest As Boolean = DEVINFO(DevType).LineSuper_Self.HasFeature(FeatSet, VersObj)

                                    If SupervisionFlag Or Not String.IsNullOrWhiteSpace(ChanObj.SupLogMsg) Then
                                        TextOut.WriteLine("supLogMsg=" & ChanObj.SupLogMsg)
                                    End If

                                    If SupervisionFlag Or ChanObj.SupRptInterval > 0 Then
                                        TextOut.WriteLine("supRptInterval=" & ChanObj.SupRptInterval)
                                    End If

                                    If SupervisionFlag Or Not String.IsNullOrWhiteSpace(ChanObj.SupExtDialCode) Then
                                        TextOut.WriteLine("supExtDialCode=" & ChanObj.SupExtDialCode)
                                    End If

                                    HasOneWaySetting = False
                                    ' With self-test supported, a blank test time is replaced by
                                    ' the fixed default string before writing. Without self-test,
                                    ' the key appears only for a non-blank value other than that
                                    ' default, so the default alone is never written for a device
                                    ' that cannot use it. The replacement only changes the loaded
                                    ' ChanObj, and this method never saves it back.
                                    If HasSelfTest Then
                                        HasOneWaySetting = True
                                        If String.IsNullOrWhiteSpace(ChanObj.SupTestTime) Then
                                            ChanObj.SupTestTime = "0333"
                                        End If
                                    ElseIf Not String.IsNullOrWhiteSpace(ChanObj.SupTestTime) AndAlso ChanObj.SupTestTime <> "0333" Then
                                        HasOneWaySetting = True
                                    End If
                                    If HasOneWaySetting Then
                                        TextOut.WriteLine("supTestTime=" & ChanObj.SupTestTime)
                                    End If



                                End If

                                ' analogfailover depends only on the SIPAnalogFailover capability;
                                ' a stored True is dropped when the device lacks it.
                                If DEVINFO(DevType).SIPAnalogFailover.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("analogfailover=" & BoolToString(ChanObj.AnalogFailover))
                                End If

                                HasOneWaySetting = False
                                ' pagevol is written when the device has a page volume or dual
                                ' volume control; unlike the keys around it, a stored value alone
                                ' never forces it.
                                If DEVINFO(DevType).HasVolume(FeatSet, VersObj, VolumeTypes.PageVol) Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).DualVolumeControl.HasFeature(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If

                                If HasOneWaySetting Then
                                    TextOut.WriteLine("pagevol=" & ChanObj.PageVol)
                                End If
                                ' The extended volume keys depend only on whether the feature set
                                ' contains GB_ExtRecVol.
                                If FeatSet IsNot Nothing AndAlso FeatSet.Contains(FeatureTypes.GB_ExtRecVol) Then
                                    TextOut.WriteLine("extrecvol=" & ChanObj.ExtRecVol)
                                    TextOut.WriteLine("extxmtvol=" & ChanObj.ExtXmtVol)
                                End If

                                HasOneWaySetting = False
                                ' A value of 5 is treated as the default here. A stored 10 is
                                ' written even without ChannelNoFwdTimeout, while a stored 5 is
                                ' written only when that feature is present.
                                If ChanObj.NoFwdTimeout <> 5 Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).ChannelNoFwdTimeout.HasFeature(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("timeout_no_fwd=" & ChanObj.NoFwdTimeout)
                                End If

                                HasOneWaySetting = False
                                ' A page-only channel has its LineOutFlag forced True only when
                                ' the stored flag was False and line-out toggling is allowed; the
                                ' change is made on the in-memory object only.
                                If ChanObj.LineOutFlag Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).AllowLineOutToggle(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                    ' Page-only channels have line out always on
                                    If OnlyPageChans IsNot Nothing AndAlso OnlyPageChans.Contains(chan) Then
                                        ChanObj.LineOutFlag = True
                                    End If
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("lineout=" & BoolToString(ChanObj.LineOutFlag))
                                End If

                                HasOneWaySetting = False
                                ' Zero counts as the default ring tone, so a device without
                                ' RingTones gets the key only when a non-zero tone is stored.
                                If ChanObj.RingToneValue <> 0 Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).RingTones.HasFeature(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("ringtone=" & ChanObj.RingToneValue)
                                End If

                                HasOneWaySetting = False
                                If ChanObj.DTMFTone Then
                                    HasOneWaySetting = True
                                ElseIf DEVINFO(DevType).ChannelDTMFTone.HasFeature(FeatSet, VersObj) Then
                                    HasOneWaySetting = True
                                End If
                                If HasOneWaySetting Then
                                    TextOut.WriteLine("dtmftone=" & BoolToString(ChanObj.DTMFTone))
                                End If
                                ' The enabled flag and the bank ID are written as a pair whenever
                                ' either condition holds.
                                If ChanObj.ExtStatusEnabled OrElse DEVINFO(DevType).CallStatus_EndPoint.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("extstatusenabled=" & BoolToString(ChanObj.ExtStatusEnabled))
                                    TextOut.WriteLine("extstatusbankid=" & ChanObj.ExtStatusBankID)
                                End If

                                ' When stealth keys are written, a blank stored password is
                                ' replaced by a fixed default, so the stealthpassword key is never
                                ' empty.
                                If ChanObj.StealthEnable OrElse DEVINFO(DevType).StealthMode.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("stealthenable=" & BoolToString(ChanObj.StealthEnable))

                                    If String.IsNullOrWhiteSpace(ChanObj.StealthPassword) Then
                                        StealthPWD = "lockdown"
                                    Else
                                        StealthPWD = ChanObj.StealthPassword
                                    End If

                                    TextOut.WriteLine("stealthpassword=" & StealthPWD)
                                End If

                                ' Only write out ring volume offset if nonzero or included in feature set
                                If ChanObj.RingToneVolume <> 0 OrElse FeatSet.Supports(FeatureTypes.VolOffset_RingTone) Then
                                    ' Unlike the checks above, the four volume offsets test
                                    ' FeatSet.Supports directly, not a DEVINFO capability for the
                                    ' device type.
                                    TextOut.WriteLine("ringvolumeoffset=" & ChanObj.RingToneVolume)
                                End If

                                ' Only write out ringback volume offset if nonzero or included in feature set
                                If ChanObj.RingbackVolume <> 0 OrElse FeatSet.Supports(FeatureTypes.VolOffset_Ringback) Then
                                    TextOut.WriteLine("ringbackvolumeoffset=" & ChanObj.RingbackVolume)
                                End If

                                ' Only write out privacy tone volume offset if nonzero or included in feature set
                                If ChanObj.PrivacyVolume <> 0 OrElse FeatSet.Supports(FeatureTypes.VolOffset_Privacy) Then
                                    TextOut.WriteLine("privacyvolumeoffset=" & ChanObj.PrivacyVolume)
                                End If

                                ' Only write out pre-announce volume offset if nonzero or included in feature set
                                If ChanObj.PreAnnVolume <> 0 OrElse FeatSet.Supports(FeatureTypes.VolOffset_PreAnn) Then
                                    TextOut.WriteLine("preannvolumeoffset=" & ChanObj.PreAnnVolume)
                                End If

                                ' All four audio status keys are written together once either the
                                ' flag or the AudioStatus capability calls for them.
                                If ChanObj.AudioStatusEnabled OrElse DEVINFO(DevType).AudioStatus.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("audiostatusenabled=" & BoolToString(ChanObj.AudioStatusEnabled))
                                    TextOut.WriteLine("audiostatusaddress=" & ChanObj.AudioStatusAddress)
                                    TextOut.WriteLine("audiostatusport=" & ChanObj.AudioStatusPort)
                                    TextOut.WriteLine("audiostatusextid=" & ChanObj.AudioStatusExtID)
                                End If
                                If ChanObj.DisableCallQueue OrElse DEVINFO(DevType).DisableCallQueue.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("disablecallq=" & BoolToString(ChanObj.DisableCallQueue))
                                End If
                                If ChanObj.SecondarySpeaker OrElse DEVINFO(DevType).SecondarySpeaker.HasFeature(FeatSet, VersObj) Then
                                    TextOut.WriteLine("secondaryspeaker=" & BoolToString(ChanObj.SecondarySpeaker))
                                End If

                                ' Closing here before the next iteration matters because TextOut
                                ' is reused for every channel. Setting it to Nothing keeps the
                                ' Finally block from closing the same writer again.
                                TextOut.Flush()
                                TextOut.Close()
                                TextOut = Nothing
                            End If
                        Next
                    End If
                End If
            End If

            ' SuccessFlag is False if the box read, the SID map count or any channel's lookups
            ' failed; files for channels that succeeded stay on disk either way.
            Return SuccessFlag
        Catch ex As Exception
            ' An exception, including one from a file write, abandons the remaining channels and
            ' returns False; files already written stay, and the open one is closed in Finally.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If TextOut IsNot Nothing Then
                TextOut.Close()
                TextOut = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes the schedule-info file from the box's properties record and its first channel, index
    ''' 0. The file is created only when both lookups succeed and return objects; otherwise nothing
    ''' is written and False is returned.
    ''' </summary>
    Private Function WriteSchedInfo(MacNum As String, FilePath As String) As Boolean

        Dim TextOut As System.IO.StreamWriter = Nothing
        Dim Filename As String
        Dim SuccessFlag As Boolean
        Dim ChanInfo As dbChannel = Nothing
        Dim opts As dbProperties = Nothing

        Try

            SuccessFlag = False
            Filename = FilePath & DataFiles.GetFileName(VoipFiles.SchedInfo)

            ' Both reads must succeed: the properties record supplies the two delays, and channel
            ' 0 supplies the dial code and description.
            If dbAccess.Properties_GetItem(opts, MacNum) _
                AndAlso dbAccess.Channels_GetItem(ChanInfo, MacNum, 0) _
                    AndAlso opts IsNot Nothing And ChanInfo IsNot Nothing Then

                TextOut = CreateTextFile(Filename)

                TextOut.WriteLine("dialcode=" & ChanInfo.DialCode)
                ' The stored description is written as is, without the FixChannelDesc step that
                ' channel files apply.
                TextOut.WriteLine("description=" & ChanInfo.Description)
                TextOut.WriteLine("predelay=" & opts.PreDelay)
                TextOut.WriteLine("postdelay=" & opts.PostDelay)

                TextOut.Flush()
                TextOut.Close()
                TextOut = Nothing
                ' SuccessFlag becomes True only after the writer is closed, so an exception
                ' anywhere before this point yields False.
                SuccessFlag = True
            End If

            Return SuccessFlag
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Any exception is raised before SuccessFlag becomes True, so this path always returns
            ' False.
            Return SuccessFlag
        Finally
            If TextOut IsNot Nothing Then
                TextOut.Close()
                TextOut = Nothing
            End If
        End Try


    End Function


    ''' <summary>
    ''' Writes the combined inputs file: one [n] section per input channel, then one [n-m] section
    ''' for each input of each channel, with defaults filling in for missing records. With
    ''' NumInputChannels = 2 and NumInputs = 3 it writes [0] and [1], then [0-0], [0-1], [0-2],
    ''' [1-0], [1-1] and [1-2]. If either count is zero or less, no file is written and True is
    ''' returned.
    ''' </summary>
    Private Function WriteComboInputs(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As System.Version, ByVal NumChannels As Integer, ByVal NumInputChannels As Integer, ByVal NumInputs As Integer) As Boolean

        Dim SuccessFlag As Boolean
        Dim TextOut As System.IO.StreamWriter = Nothing
        Dim FilePathname As String
        Dim inptcnt As Integer
        Dim chancnt As Integer
        Dim NumChanMaps As Integer
        Dim NumInputMaps As Integer
        Dim InputConfigStyle As InputConfigStyles
        Dim ChanWrkRec As dbInputChannel = Nothing
        Dim InputWrkRec As dbInput = Nothing
        Dim IChanHash As Dictionary(Of Integer, dbInputChannel) = Nothing
        Dim InputsHash As Dictionary(Of Integer, Dictionary(Of Integer, dbInput)) = Nothing
        Dim HasSIPFwdRequest As Boolean
        Dim HasIgnoreBoot As Boolean
        Dim HasValidityDelay As Boolean
        Dim HasSpkrSuper As Boolean
        Dim InputFuncDefault As Integer

        SuccessFlag = True

        Try
            If NumInputs > 0 And NumInputChannels > 0 Then

                If SuccessFlag Then
                    ' IChanHash is keyed by input channel index, and InputsHash is keyed by
                    ' channel index and then input number, as the lookups in the loops expect.
                    If dbAccess.InputChannels_GetAll(MacNum, IChanHash) = False Then
                        SuccessFlag = False
                    End If
                End If

                If SuccessFlag Then
                    If dbAccess.Inputs_GetAll(MacNum, InputsHash) = False Then
                        SuccessFlag = False
                    End If
                End If

                If SuccessFlag Then

                    ' Override data based on device
                    InputConfigStyle = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)
                    ' These capability flags are computed once for the whole file because they
                    ' depend only on device type, feature set and version.
                    HasSIPFwdRequest = DEVINFO(DevType).Inputs_SIPFwdRequest.HasFeature(FeatSet, VersObj)
                    HasIgnoreBoot = DEVINFO(DevType).Inputs_IgnoreBoot.HasFeature(FeatSet, VersObj)
                    HasValidityDelay = DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj)
                    HasSpkrSuper = DEVINFO(DevType).InputSuper_Main.HasFeature(FeatSet, VersObj)
                    '  Set inputfunc for devices which do not support this
                    InputFuncDefault = DEVINFO(DevType).InputFuncDefault

                    ' The counts become inclusive upper bounds for the 0-based loops; for example,
                    ' NumInputs = 3 gives inputs 0 through 2.
                    NumChanMaps = NumInputChannels - 1
                    NumInputMaps = NumInputs - 1

                    FilePathname = FilePath & DataFiles.GetFileName(VoipFiles.ComboInputs)

                    ' The file is created only after both bulk reads succeed, so a failed read
                    ' leaves no file and returns False.
                    TextOut = CreateTextFile(FilePathname)

                    ' Write channel info
                    For chancnt = 0 To NumChanMaps
                        ChanWrkRec = Nothing
                        ' A channel with no stored record gets a default built by InitDefaults
                        ' from its index and the box's total channel count, so every index up to
                        ' NumChanMaps still gets a section.
                        If Not IChanHash.TryGetValue(chancnt, ChanWrkRec) Then
                            ChanWrkRec = New dbInputChannel
                            InitDefaults(ChanWrkRec, chancnt, NumChannels)
                            ChanWrkRec.MacNum = MacNum
                        End If

                        TextOut.WriteLine($"[{chancnt}]")
                        TextOut.WriteLine("channel=" & ChanWrkRec.Channel)
                        TextOut.WriteLine("supervision=" & BoolToString(ChanWrkRec.Supervised))
                        TextOut.WriteLine("inputconfig=" & ChanWrkRec.InputConfig)

                        ' Each supervision report key is written when InputSuper_Main is
                        ' supported, or when that key holds a non-blank text or a positive
                        ' interval.
                        If HasSpkrSuper Or Not String.IsNullOrWhiteSpace(ChanWrkRec.SupLogMsg) Then
                            TextOut.WriteLine("supLogMsg=" & ChanWrkRec.SupLogMsg)
                        End If

                        If HasSpkrSuper Or ChanWrkRec.SupRptInterval > 0 Then
                            TextOut.WriteLine("supRptInterval=" & ChanWrkRec.SupRptInterval)
                        End If

                        If HasSpkrSuper Or Not String.IsNullOrWhiteSpace(ChanWrkRec.SupExtDialCode) Then
                            TextOut.WriteLine("supExtDialCode=" & ChanWrkRec.SupExtDialCode)
                        End If

                    Next

                    ' Write input cfg
                    For chancnt = 0 To NumChanMaps
                        ' Every channel gets a section for every input number, whether or not the
                        ' database holds a record for it.
                        For inptcnt = 0 To NumInputMaps
                            InputWrkRec = Nothing
                            ' Both dictionary levels are checked, so a channel with no stored
                            ' inputs, or a missing input number, falls through to a default
                            ' record.
                            If InputsHash.ContainsKey(chancnt) AndAlso
                                InputsHash.Item(chancnt).ContainsKey(inptcnt) Then
                                InputWrkRec = InputsHash.Item(chancnt)(inptcnt)
                            End If
                            If InputWrkRec Is Nothing Then
                                InputWrkRec = New dbInput
                                ' Default records start from the device's InputFuncDefault, and
                                ' both BaseIndex and Channel are set to the channel index.
                                InitDefaults(InputWrkRec, InputFuncDefault)
                                InputWrkRec.MacNum = MacNum
                                InputWrkRec.BaseIndex = chancnt
                                InputWrkRec.InputNum = inptcnt
                                InputWrkRec.Channel = chancnt
                            End If

                            ' The section header pairs the channel index with the input number,
                            ' matching the loop counters.
                            TextOut.WriteLine($"[{chancnt}-{inptcnt}]")
                            TextOut.WriteLine("type=" & InputWrkRec.InputType)
                            TextOut.WriteLine("function=" & InputWrkRec.InputFunction)
                            ' Only write auto and sec dest if input is configured
                            If InputWrkRec.InputFunction <> &HFF Then
                                TextOut.WriteLine("vauto=" & InputWrkRec.ValAuto)
                                TextOut.WriteLine("vsec=" & InputWrkRec.ValSec)
                                TextOut.WriteLine("sauto=" & InputWrkRec.SIPAuto)
                                TextOut.WriteLine("ssec=" & InputWrkRec.SIPSec)
                                TextOut.WriteLine("led=" & InputWrkRec.Led)
                                TextOut.WriteLine("toolflag=" & InputWrkRec.ToolFlag)
                            End If

                            ' Keys beyond the common ones depend on InputFunction. Function 8 adds
                            ' destcode and syslogmsg, 18 adds strobe duration and allowcancel, and
                            ' 21 and 22 add the DND and stream manager keys.
                            If InputWrkRec.InputFunction = 8 Then
                                TextOut.WriteLine("destcode=" & InputWrkRec.DestCode)
                                TextOut.WriteLine("syslogmsg=" & InputWrkRec.SyslogMsg)
                            End If

                            ' Write lock message
                            If InputWrkRec.InputFunction = 15 Or
                                Not String.IsNullOrWhiteSpace(InputWrkRec.LockMsg) Then
                                ' The key is written for function 15, or for any function when a
                                ' lock message is stored, so stored text is not lost.
                                TextOut.WriteLine("ldMsg=" & InputWrkRec.LockMsg)
                            End If

                            ' strobegroup is decided by the shared DeviceInfo rule on the input
                            ' function alone, with no check of device type or version.
                            If DeviceInfo.InputFuncAllowsStrobeGroup(InputWrkRec.InputFunction) Then
                                TextOut.WriteLine("strobegroup=" & InputWrkRec.StrobeGroup)
                            End If

                            If InputWrkRec.InputFunction = 18 Then
                                TextOut.WriteLine("strobeduration=" & InputWrkRec.StrobeDuration)
                                TextOut.WriteLine("allowcancel=" & BoolToString(InputWrkRec.AllowCancel))
                            End If

                            'DND input
                            If (InputWrkRec.InputFunction = 21) Then
                                ' Write input DND settings
                                TextOut.WriteLine("dndPriorityThreshold=" & InputWrkRec.DNDPriority)
                                TextOut.WriteLine("dndTimedDuration=" & InputWrkRec.DNDDuration)
                                TextOut.WriteLine("dndActiveNotification=" & InputWrkRec.DNDNotify)
                            End If

                            'Stream Manager
                            If (InputWrkRec.InputFunction = 22) Then
                                TextOut.WriteLine("smAddress=" & InputWrkRec.SMAddress)
                                TextOut.WriteLine("smApiToken=" & InputWrkRec.SMToken)
                                TextOut.WriteLine("smPlaylistName=" & InputWrkRec.SMPlaylist)
                                TextOut.WriteLine("smProtocol=" & InputWrkRec.SMProtocol)
                                TextOut.WriteLine("smValidate=" & BoolToString(InputWrkRec.SMValidate))
                            End If

                            ' Each of the last three keys needs both the device capability and a
                            ' function that accepts it; the SIP forward check also takes the input
                            ' config style from GetInputConfigStyle.
                            If HasSIPFwdRequest AndAlso DeviceInfo.InputFuncAllowsSIPFwdRequest(InputConfigStyle, InputWrkRec.InputFunction) Then
                                TextOut.WriteLine("sipfwdrequest=" & InputWrkRec.SIPFwdRequest)
                            End If

                            If HasValidityDelay AndAlso DeviceInfo.InputFuncAllowsValidityDelay(InputWrkRec.InputFunction) Then
                                TextOut.WriteLine("swValidityDelay=" & InputWrkRec.ValidityDelay)
                            End If

                            If HasIgnoreBoot AndAlso DeviceInfo.InputFuncAllowsIgnoreBoot(InputWrkRec.InputFunction) Then
                                TextOut.WriteLine("ignorebootinput=" & BoolToString(InputWrkRec.IgnoreBoot))
                            End If

                        Next
                    Next

                    ' This is the only normal close; on an exception the Finally block closes the
                    ' writer instead, and StreamWriter.Close flushes any lines already written.
                    TextOut.Flush()
                    TextOut.Close()
                    TextOut = Nothing
                End If
            End If
        Catch ex As Exception
            ' An exception from either bulk read, from file creation or from any write ends the
            ' method with False.
            SuccessFlag = False
            Trace.WriteLine(ex.ToString)
        Finally
            If TextOut IsNot Nothing Then
                TextOut.Close()
                TextOut = Nothing
            End If
        End Try

        ' This single return point reports True for success and for the zero-count case, and False
        ' otherwise.
        Return SuccessFlag
    End Function

End Class
