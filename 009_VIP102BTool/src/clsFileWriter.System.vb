' Generates per-device configuration text files from database records, with one function per file:
' UPI paging settings, serial channel rows, serial input rows and the system settings. Each
' function joins FilePath and a name from DataFiles.GetFileName with no separator added, so
' FilePath must already end with one. It then loads the records for the given MAC through
' dbAccess, creates the file with CreateTextFile only after that load succeeds, writes key=value
' lines or comma-separated rows, and flushes and closes the file. Optional keys are gated by
' DEVINFO(DevType) feature checks against the feature set and version, combined with a test on the
' stored value, so a changed setting is still written. Errors go to Trace and make the function
' return False.
Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Partial Friend Class clsFileWriter
#Region "Output Methods"


    ' Writes the UPI settings file to text file
    Private Function WriteUPIProps(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version) As Boolean
        ' Returns True only when the UPI record loads and every line is written. It returns False
        ' when the record cannot be loaded, in which case no file is created, and on any
        ' exception. The base keys are written whenever the record loads. The four guarded groups
        ' below appear when the device type reports the feature for FeatSet and VersObj, or when
        ' the stored value differs from its default, so a device without the feature still gets a
        ' setting that was changed.
        Dim FullPath As String
        ' Declared outside the Try so the Finally block can close a file left open when a write
        ' throws.
        Dim FileOut As System.IO.StreamWriter = Nothing ' Used to write text file
        Dim UPIProps As dbUPIProps = Nothing

        Try
            ' The function-name variable is the result; it stays False until the last line has
            ' been written and the file closed.
            WriteUPIProps = False

            ' Declarations
            FullPath = FilePath + DataFiles.GetFileName(DeviceEnums.VoipFiles.UPIProps)

            ' Get data
            If (dbAccess.UPIProps_GetItem(MacNum, UPIProps) = True) Then
                ' Create text file
                FileOut = CreateTextFile(FullPath)

                ' Write data
                FileOut.WriteLine("absolutetimeout=" & UPIProps.AbsoluteTimeout)
                FileOut.WriteLine("silencetimeout=" & UPIProps.SilenceTimeout)
                FileOut.WriteLine("pageseccode=" & UPIProps.PageSecCode)
                FileOut.WriteLine("passcode=" & UPIProps.PassCode)
                FileOut.WriteLine("reversefxsleads=" & BoolToString(UPIProps.ReverseFXSLeads))
                FileOut.WriteLine("pagevolume=" & UPIProps.PageVolume)
                FileOut.WriteLine("custompagesound=" & BoolToString(UPIProps.CustomPageSound))
                FileOut.WriteLine("storeforward=" & UPIProps.StoreForward)
                FileOut.WriteLine("forwardrepeat=" & UPIProps.ForwardRepeat)
                FileOut.WriteLine("prepagealerttone=" & BoolToString(UPIProps.PrePageAlertTone))
                FileOut.WriteLine("interpagedelay=" & UPIProps.InterPageDelay)
                FileOut.WriteLine("dtmfsignaling=" & BoolToString(UPIProps.DTMFSignaling))
                FileOut.WriteLine("dtmfdigits=" & UPIProps.DTMFDigits)
                FileOut.WriteLine("delayafterdtmf=" & UPIProps.DelayAfterDTMF)
                FileOut.WriteLine("potspriority=" & UPIProps.PotsPriority)
                FileOut.WriteLine("ifmode=" & UPIProps.IFMode)

                ' The six FXO lines form one group: all of them appear or none do, depending on
                ' the feature check or on HasDefaultFXOOutOrig returning False.
                If (DEVINFO(DevType).FXOOutOrig.HasFeature(FeatSet, VersObj) = True) OrElse
               (HasDefaultFXOOutOrig(UPIProps) = False) Then
                    FileOut.WriteLine("fxooutcidwait=" & BoolToString(UPIProps.FXOOutCIDWait))
                    FileOut.WriteLine("fxorpdest=" & UPIProps.FXORPDest)
                    FileOut.WriteLine("fxsrpdest=" & UPIProps.FXSRPDest)
                    FileOut.WriteLine("fxoautodestination=" & UPIProps.FXOAutoDest)
                    FileOut.WriteLine("fxsringtimeout=" & UPIProps.FXSRingTimeout)
                    FileOut.WriteLine("fxoouthookdelay=" & UPIProps.FXOOutHookDelay)
                End If

                ' On a device without the feature, a DialToneType of 0 omits the key, and any
                ' other value is written anyway. For example, DialToneType 2 still produces
                ' "dialtonetype=2".
                If (DEVINFO(DevType).DialToneType.HasFeature(FeatSet, VersObj) = True) OrElse
               (UPIProps.DialToneType <> 0) Then
                    FileOut.WriteLine("dialtonetype=" & UPIProps.DialToneType)
                End If

                ' The receive and transmit volumes are gated together through
                ' HasDefaultFXOOutVolumes, so both lines appear or neither does.
                If (DEVINFO(DevType).FXOOutVolume.HasFeature(FeatSet, VersObj) = True) OrElse
               (HasDefaultFXOOutVolumes(UPIProps) = False) Then
                    ' Added 03/20/2020 for Paging Adapter project
                    FileOut.WriteLine("fxooutrecvol=" & UPIProps.FXOOutRecVol)
                    FileOut.WriteLine("fxooutxmtvol=" & UPIProps.FXOOutXmtVol)
                End If

                ' An empty AutoDTMF string counts as the default here; a non-empty one is written
                ' even when the device lacks the feature.
                If (DEVINFO(DevType).AutoDTMFDes.HasFeature(FeatSet, VersObj) = True) OrElse
                    (UPIProps.AutoDTMF <> "") Then
                    ' Added 04/30/2020 for Paging Adapter project
                    FileOut.WriteLine("autodtmf=" & UPIProps.AutoDTMF)
                End If

                ' Close file
                FileOut.Flush()
                ' Closing before the result is set to True means a failure while flushing or
                ' closing is caught and reported as False.
                FileOut.Close()
                ' Clearing the reference keeps the Finally block from closing the writer a second
                ' time.
                FileOut = Nothing

                ' Success!
                WriteUPIProps = True
            End If

            ' Done
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' WriteUPIProps is still False at this point because it is set True only after the
            ' close, so this returns False.
            Return WriteUPIProps
        Finally
            ' Cleanup
            If (FileOut IsNot Nothing) Then
                ' Reached only when an exception interrupted writing. The partially written file
                ' is closed and stays on disk.
                FileOut.Close()
                FileOut = Nothing
            End If
        End Try


    End Function

    ' Writes the SerialChannels file
    Private Function WriteSerialChannels(MacNum As String, FilePath As String) As Boolean
        ' Writes one comma-separated line per channel record, in the order Channels_GetAll returns
        ' them. Each line holds the channel, dial code, description, caller ID name and caller ID
        ' number, then the supervised, pre-announce and privacy-tone flags through BoolToString.
        ' Values are appended as they are, with no quoting. An empty channel list still creates
        ' the file, leaves it empty and returns True.
        Dim FullPath As String
        Dim FileOut As System.IO.StreamWriter = Nothing ' Used to write text file
        Dim Writer As System.Text.StringBuilder
        Dim Channels As List(Of dbChannel) = Nothing

        Try
            WriteSerialChannels = False

            ' Declarations
            FullPath = FilePath + DataFiles.GetFileName(DeviceEnums.VoipFiles.SPIChannels)

            ' Get data
            If (dbAccess.Channels_GetAll(MacNum, Channels) = True) Then
                ' Create text file 
                FileOut = CreateTextFile(FullPath)

                ' Setup writer
                Writer = New System.Text.StringBuilder(100)

                ' Write data
                For Each ch As dbChannel In Channels
                    ' One builder is reused for every record; clearing it at the start of each
                    ' pass keeps the previous line out of this one.
                    Writer.Clear()
                    ' For example, channel 3 with dial code 103 gives a line starting "3,103,"
                    ' followed by the remaining fields.
                    Writer.Append(ch.Channel)
                    Writer.Append("," & ch.DialCode)
                    Writer.Append("," & ch.Description)
                    Writer.Append("," & ch.CIDName)
                    Writer.Append("," & ch.CIDNumber)
                    Writer.Append("," & BoolToString(ch.Supervised))
                    Writer.Append("," & BoolToString(ch.PreAnnounce))
                    Writer.Append("," & BoolToString(ch.PrivacyTone))
                    FileOut.WriteLine(Writer.ToString)
                Next

                ' Close file
                FileOut.Flush()
                FileOut.Close()
                FileOut = Nothing

                ' Success!
                WriteSerialChannels = True
            End If

            ' Done
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' As in WriteUPIProps, the result is still False here, so the exception is reported as
            ' failure.
            Return WriteSerialChannels
        Finally
            ' Cleanup
            If (FileOut IsNot Nothing) Then
                ' Closes a file that an exception left open, using the same steps as the normal
                ' path.
                FileOut.Flush()
                FileOut.Close()
                FileOut = Nothing
            End If
        End Try
    End Function

    ' Writes the SerialInputs file
    Private Function WriteSerialInputs(MacNum As String, FilePath As String, DevType As Integer, VersObj As Version) As Boolean
        ' Writes one line per input: input number, auto-link flag, channel, supervised flag, input
        ' function, day and night access levels, two bracketed lists of hunt-group dial codes,
        ' then the auto-answer and voice-announce flags. Commas separate fields and semicolons
        ' separate entries inside a bracketed list. Unlike the other writers, the result starts
        ' True and is cleared on failure, so the Catch returns False explicitly.
        Const ItmSep As Char = ";"
        Const GrpBeg As Char = "["
        Const GrpEnd As Char = "]"
        Const FldSep As Char = ","

        Dim FullPath As String
        Dim FileOut As System.IO.StreamWriter = Nothing 'Used to write the text file
        Dim Writer As System.Text.StringBuilder
        Dim RelWriter As System.Text.StringBuilder
        Dim NOCWriter As System.Text.StringBuilder
        Dim Inputs As List(Of dbInput) = Nothing
        Dim HGList As List(Of dbHuntGroup) = Nothing
        Dim UseHG As Boolean
        Dim DefFunc As Integer
        Dim CanDetachInputs As Boolean

        Try
            ' Set default return value
            WriteSerialInputs = True

            ' Declarations
            FullPath = FilePath + DataFiles.GetFileName(DeviceEnums.VoipFiles.SPIInputs)
            ' Device-type facts are read once before the loop because they do not change between
            ' inputs. UseHG decides whether hunt groups are queried for each input, and DefFunc is
            ' passed to RestoreAutoLink.
            UseHG = DEVINFO(DevType).UseHuntGroups
            DefFunc = DEVINFO(DevType).InputFuncDefault
            ' This check passes only VersObj, with no feature set, unlike most checks in this
            ' file.
            CanDetachInputs = DEVINFO(DevType).CanDetachInputs.HasFeature(VersObj)

            ' Get data
            If (dbAccess.Inputs_GetAll(MacNum, Inputs) = False) Then
                ' A failed load returns False without creating the file.
                WriteSerialInputs = False
            Else
                ' Create text file
                FileOut = CreateTextFile(FullPath)

                ' Setup writers
                Writer = New System.Text.StringBuilder(200)
                ' RelWriter collects day-mode dial codes and NOCWriter collects night-mode ones,
                ' both rebuilt for every input.
                RelWriter = New System.Text.StringBuilder(100)
                NOCWriter = New System.Text.StringBuilder(100)

                ' Write data
                For Each inp As dbInput In Inputs
                    ' Clear writers
                    Writer.Clear()
                    ' Clearing both group builders for each input means an input with no hunt
                    ' groups writes "[]" rather than the previous input's codes.
                    RelWriter.Clear()
                    NOCWriter.Clear()

                    ' Handle detached input
                    If (CanDetachInputs = False) Then
                        ' When the device version cannot detach inputs, RestoreAutoLink is called
                        ' with the device's default function before any field is read, so whatever
                        ' it sets on the input is what gets written.
                        inp.RestoreAutoLink(DefFunc)
                    End If

                    ' Hunt Groups
                    If (UseHG = True) Then
                        ' A failed hunt-group lookup stops the loop. Rows written so far stay in
                        ' the file, the file is closed normally, and the function returns False.
                        If (dbAccess.HuntGroups_GetItems(MacNum, inp.InputNum, HGList) = False) Then
                            WriteSerialInputs = False
                            Exit For
                        End If

                        ' A Nothing or empty list leaves both group lists empty.
                        If (HGList IsNot Nothing) AndAlso (HGList.Count > 0) Then
                            For Each hg As dbHuntGroup In HGList
                                ' Added 04/27/2020 for Paging Adapter project
                                If (String.IsNullOrWhiteSpace(hg.DialCode) = False) Then
                                    ' Empty or whitespace dial codes are skipped before this
                                    ' point, so no empty entry appears between separators.
                                    Select Case hg.ItemMode
                                        Case DeviceEnums.DayNightModes.DayMode
                                            ' The separator is added only once the builder already
                                            ' holds a code. For example, day-mode codes "100" then
                                            ' "200" give "100;200", written out as "[100;200]".
                                            If (RelWriter.Length > 0) Then RelWriter.Append(ItmSep)
                                            RelWriter.Append(hg.DialCode)

                                        Case DeviceEnums.DayNightModes.NightMode
                                            If (NOCWriter.Length > 0) Then NOCWriter.Append(ItmSep)
                                            NOCWriter.Append(hg.DialCode)

                                        ' Hunt groups in any other mode are left out of both
                                        ' lists.
                                        Case Else
                                            ' Do nothing

                                    End Select
                                End If
                            Next
                        End If
                    End If

                    ' Create data string
                    Writer.Clear()
                    Writer.Append(inp.InputNum)
                    Writer.Append(FldSep & BoolToString(inp.AutoLink))
                    Writer.Append(FldSep & inp.Channel)
                    Writer.Append(FldSep & BoolToString(inp.Supervised))
                    Writer.Append(FldSep & inp.InputFunction)
                    Writer.Append(FldSep & inp.AccessLevel)
                    Writer.Append(FldSep & inp.AccessNight)
                    ' The brackets are always written, so every line has the same number of fields
                    ' even when a list is empty; an input without hunt groups gives ",[],[]".
                    Writer.Append(FldSep & GrpBeg & RelWriter.ToString & GrpEnd)
                    Writer.Append(FldSep & GrpBeg & NOCWriter.ToString & GrpEnd)
                    Writer.Append(FldSep & BoolToString(inp.AutoAnswer))
                    Writer.Append(FldSep & BoolToString(inp.VoiceAnnounce))

                    ' Write data
                    FileOut.WriteLine(Writer.ToString())
                Next

                ' Close file
                FileOut.Flush()
                ' Closed here on the normal path, including after an early Exit For from a failed
                ' hunt-group lookup.
                FileOut.Close()
                FileOut = Nothing
            End If

            ' Done
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Any exception makes the result False, whatever its starting value.
            Return False
        Finally
            ' Cleanup
            If (FileOut IsNot Nothing) Then
                FileOut.Flush()
                FileOut.Close()
                FileOut = Nothing
            End If
        End Try


    End Function

    ' Writes the SystemData file
    Private Function WriteSystemData(MacNum As String, FilePath As String, DevType As Integer, FeatSet As VoipDeviceInfo.FeatureSet, VersObj As Version, UseSecurity As Boolean) As Boolean
        ' Declarations
        Dim FullPath As String
        ' Writes the system settings file only after the box and properties records load. Three
        ' more loads must succeed when they apply: input channels when the alternate layout is
        ' used, volume offsets when the device type uses them, and the secure-system data when
        ' UseSecurity is set. If any of these fails, Success is False and no file is created.
        ' Per-channel keys use a suffix that is empty for the first channel and is the 1-based
        ' channel number after that.
        Dim FileOut As System.IO.StreamWriter = Nothing ' Used to write text file
        Dim BoxData As dbBox = Nothing
        Dim InpChan As dbInputChannel
        Dim Props As dbProperties = Nothing
        Dim VolOff As dbVolumeOffsets = Nothing
        Dim Sec As dbSecureSystem = Nothing
        Dim InpConfig As Integer
        Dim InpCfgStyle As VoipDeviceInfo.DeviceEnums.InputConfigStyles
        Dim Counter As Integer
        Dim MinPW As Integer
        Dim MaxPW As Integer
        Dim AltIDs As Integer
        Dim Success As Boolean
        Dim SignCD As Boolean
        Dim UseAlt As Boolean
        Dim UseInpCfg As Boolean
        Dim UseInpSuper As Boolean
        Dim ChanCnt As Integer
        Dim InpCfgCnt As Integer
        ' Keyed by zero-based input channel index; a missing key is filled later with defaults or
        ' a fixed value.
        Dim InpChanList As Dictionary(Of Integer, dbInputChannel) = Nothing
        Dim Suffix As String
        Dim Text As String
        Dim Setting As String
        Dim BoolValue As Boolean

        Try
            ' Set initial values
            WriteSystemData = False
            ' Success records whether each required load worked; the file is written only if it is
            ' still True after all of them.
            Success = True
            MinPW = 4
            MaxPW = 4
            AltIDs = 1

            ' Load data
            If (dbAccess.Boxes_GetItem(BoxData, MacNum) = True) AndAlso
           (dbAccess.Properties_GetItem(Props, MacNum) = True) Then
                ' Declarations
                ChanCnt = BoxData.Channels
                ' The configuration style chooses between writing one inputconfiguration line from
                ' Props and writing one line per channel from InpChanList.
                InpCfgStyle = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)

                ' Prepare for special handling if necessary
                If DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, VersObj) Then
                    ' Math.Max guarantees at least one pass of the per-channel loops:
                    ' InputChannels 0 gives 1, and 4 gives 4. Without the alternate-config
                    ' feature, only the first channel is written.
                    InpCfgCnt = Math.Max(BoxData.InputChannels, 1)
                Else
                    InpCfgCnt = 1
                End If

                ' Added 05/13/2020 for Paging Adapter project
                If (DeviceInfo.GetInputConfigTypes(CType(DevType, DeviceEnums.DeviceTypes)).Contains(DeviceEnums.InputConfigs.CountdownTimer) = True) AndAlso
                    (DEVINFO(DevType).SignCD_Main.HasFeature(FeatSet, VersObj) = True) Then
                    ' SignCD matters only when filling in a channel that is missing from
                    ' InpChanList.
                    SignCD = True
                End If

                ' Determine if we need to use the Alt configuration
                If (DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, VersObj) = False) AndAlso
               (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) AndAlso
               (DEVINFO(DevType).InputState <> DeviceEnums.InputStates.InputsHide) Then
                    ' Need to check for feature
                    ' Added 01/31/2020 for Paging Adapter project
                    If (DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, VersObj) = True) AndAlso
                  ((InpCfgStyle = DeviceEnums.InputConfigStyles.MultiConfig) AndAlso (BoxData.InputConfig = 254)) Then
                        ' Need to use a variable list
                        UseInpCfg = True
                        ' UseAlt means InpChanList must be loaded. Here it is set only when the
                        ' MultiConfig style is used and BoxData.InputConfig is 254. That can
                        ' happen only when combo config is unavailable, the input style is
                        ' Standard and inputs are not hidden.
                        UseAlt = True
                    End If

                    ' Added for 3.0.2
                    ' Added 02/03/2020 for Paging Adapter project
                    If (DEVINFO(DevType).HasInputChannelSupervision(FeatSet, VersObj) = True) Then
                        ' Supervision sets UseAlt independently of UseInpCfg, so the channel list
                        ' is loaded for supervision alone when needed.
                        UseInpSuper = True
                        UseAlt = True
                    End If
                End If

                ' Load additional data if necessary
                If (UseAlt = True) AndAlso
               (dbAccess.InputChannels_GetAll(MacNum, InpChanList) = False) Then
                    ' Cannot continue
                    Success = False
                End If

                ' Load Volume Offsets if necessary
                If Success Then
                    ' Load volume offsets information
                    If DEVINFO(DevType).UseVolumeOffsets Then
                        ' When the device type uses volume offsets, a missing record blocks the
                        ' file. Otherwise modDefaultVIP.InitDefaults supplies the values for the
                        ' five voloff keys.
                        If Not dbAccess.VolumeOffsets_GetItem(VolOff, MacNum) Then
                            Success = False
                        End If
                    Else
                        VolOff = New dbVolumeOffsets
                        modDefaultVIP.InitDefaults(VolOff)
                    End If
                End If

                If Success Then
                    ' With UseSecurity set, the secure-system record must load and
                    ' SecureIDS_GetNumMaps must return a nonzero count. If either fails, Success
                    ' is False and nothing is written.
                    If UseSecurity Then
                        If (dbAccess.SecureSystem_GetItem(Sec) = False) Then
                            ' Cannot continue
                            Success = False
                        Else
                            MinPW = Sec.PinLength
                            MaxPW = Sec.PasswdLength
                            AltIDs = dbAccess.SecureIDS_GetNumMaps()
                            If (AltIDs = 0) Then
                                ' Cannot continue
                                Success = False
                            End If
                        End If
                    End If
                End If

                ' Create text file
                If (Success = True) AndAlso
                    ((BoxData IsNot Nothing) And
               (Props IsNot Nothing) And
                    (VolOff IsNot Nothing)) Then
                    ' Declarations
                    FullPath = FilePath + DataFiles.GetFileName(DeviceEnums.VoipFiles.System)

                    ' Create text file
                    FileOut = CreateTextFile(FullPath)

                    ' Write data
                    FileOut.WriteLine("boxname=" & BoxData.BoxName)
                    FileOut.WriteLine("loglevel=" & Props.LogLevel)
                    FileOut.WriteLine("dialcodelength=" & BoxData.DialCodeLength)
                    FileOut.WriteLine("timezone=" & Props.BoxTimeZone)
                    FileOut.WriteLine("domainname=" & BoxData.DomainName)
                    FileOut.WriteLine("volofflow=" & VolOff.VolOffLow)
                    FileOut.WriteLine("voloffmed=" & VolOff.VolOffMed)
                    FileOut.WriteLine("voloffhigh=" & VolOff.VolOffHigh)
                    FileOut.WriteLine("voloffemerg=" & VolOff.VolOffEmerg)
                    FileOut.WriteLine("voloffabs=" & VolOff.VolOffAbs)
                    FileOut.WriteLine("timeoffset=" & Props.TimeOffset)

                    ' Booleans in this block are written directly as 1 or 0, while most later keys
                    ' go through BoolToString.
                    If (Props.UseDST = True) Then
                        FileOut.WriteLine("usedst=1")
                    Else
                        FileOut.WriteLine("usedst=0")
                    End If

                    FileOut.WriteLine("doortime=" & Props.DoorTime)
                    FileOut.WriteLine("holdtime=" & Props.HoldTime)
                    FileOut.WriteLine("threshold=" & Props.Threshold)
                    FileOut.WriteLine("xmtdelay=" & Props.XmtDelay)

                    If (Props.SIPTrunk = True) Then
                        FileOut.WriteLine("siptrunk=1")
                    Else
                        FileOut.WriteLine("siptrunk=0")
                    End If

                    FileOut.WriteLine("hostname=" & BoxData.HostName)

                    If (Props.Fmt24Hour = True) Then
                        FileOut.WriteLine("fmt24hour=1")
                    Else
                        FileOut.WriteLine("fmt24hour=0")
                    End If

                    ' The relayctl check uses only the version, not the feature set.
                    If (DEVINFO(DevType).RelayCtl.HasFeature(VersObj)) Then
                        FileOut.WriteLine("relayctl=" & Props.RelayCtl)
                    End If

                    If (Props.SIPActive = True) Then
                        FileOut.WriteLine("sipactive=1")
                    Else
                        FileOut.WriteLine("sipactive=0")
                    End If

                    ' Added for 2.7.1
                    If (Props.GMCastActive = True) Then
                        FileOut.WriteLine("gmcastactive=1")
                    Else
                        FileOut.WriteLine("gmcastactive=0")
                    End If

                    ' Added 02/03/2020 for Paging Adapter project
                    If (DEVINFO(DevType).TimeLevel = DeviceEnums.TimeLevels.ServerOnly) AndAlso
               (Props.TimeOffset <> 0) Then
                        ' The inner Try keeps a failure in the hour and minute check from ending
                        ' the whole write; the two keys are simply left out.
                        Try
                            ' Test to be sure there aren't conflicting values
                            If (((Props.HoursOffset * 60) + Props.MinsOffset) = Props.TimeOffset) Then
                                ' Written only when hours times 60 plus minutes equals TimeOffset.
                                ' For example, HoursOffset 5 and MinsOffset 30 give 330, so
                                ' TimeOffset must be 330; with 300, neither line appears.
                                FileOut.WriteLine("hoursoffset=" & Props.HoursOffset)
                                FileOut.WriteLine("minsoffset=" & Props.MinsOffset)
                            End If
                        Catch ex As Exception
                            ' Eat error
                        End Try
                    End If

                    ' A stored POSIX string is always written. When it is empty, an empty "posix="
                    ' line is written only if the device type can use one.
                    If (String.IsNullOrWhiteSpace(Props.PosixString) = False) Then
                        FileOut.WriteLine("posix=" & Props.PosixString)
                    ElseIf (DEVINFO(DevType).TimePosixPossible(FeatSet) = True) Then
                        FileOut.WriteLine("posix=")
                    End If

                    ' Input Source - Hutton Only
                    ' Added 01/31/2020 for Paging Adapter project
                    If (BoxData.InputConfig = 254) Then
                        ' Handle different input configuration styles
                        If (InpCfgStyle = DeviceEnums.InputConfigStyles.SingleConfig) Then
                            ' SingleConfig style writes the single stored property value instead of one
                            ' line per channel.
                            FileOut.WriteLine("inputconfiguration" & "=" & Props.InputConfig)
                        ElseIf (UseInpCfg = True) Then
                            ' Save input configuration settings to file
                            For Count = 1 To InpCfgCnt
                                ' Count runs from 1 to InpCfgCnt to build the key suffix, while
                                ' Counter is the zero-based key into InpChanList.
                                Counter = Count - 1
                                InpConfig = 255     ' Do not generate a new file
                                ' Count 1 gives "inputconfiguration", and Count 3 gives
                                ' "inputconfiguration3" for Counter 2.
                                Suffix = CStr(If(Count = 1, String.Empty, CStr(Count)))
                                Text = String.Format("inputconfiguration{0}", Suffix)

                                ' A stored channel entry takes priority. Otherwise, when SignCD is
                                ' set and DeviceInfo.InputChannelAllowsCountdown is true for the
                                ' index, 6 is written; if neither applies, 255 stays.
                                If (InpChanList.ContainsKey(Counter) = True) Then
                                    InpConfig = InpChanList(Counter).InputConfig
                                ElseIf (SignCD = True) AndAlso
                               (DeviceInfo.InputChannelAllowsCountdown(Counter) = True) Then
                                    InpConfig = 6
                                End If

                                FileOut.WriteLine(Text & "=" & InpConfig)
                            Next
                        End If
                    End If

                    ' Added for 3.0.2
                    If (Props.SIPTransport <> 0) Then
                        ' A nonzero transport is always written. Zero is written only when the
                        ' device type supports SIP transport; both branches emit the same line.
                        FileOut.WriteLine("siptransport=" & Props.SIPTransport)
                    ElseIf (DEVINFO(DevType).SIPTransportSupported(FeatSet, VersObj) = True) Then
                        FileOut.WriteLine("siptransport=" & Props.SIPTransport)
                    End If

                    ' Added 01/30/2020 for Paging Adapter project
                    BoolValue = DEVINFO(DevType).GroundSuper_Main.HasFeature(FeatSet, VersObj)
                    ' The gfSupervision line opens the group. The other three appear when the
                    ' feature holds, or when their value is non-empty or, for the interval,
                    ' positive.
                    If (BoolValue = True) Or (Props.GfSupervision = True) Then
                        ' Write settings to file
                        FileOut.WriteLine("gfSupervision=" & BoolToString(Props.GfSupervision))

                        If (BoolValue = True) Or (Not String.IsNullOrWhiteSpace(Props.GfSupLogMsg)) Then
                            FileOut.WriteLine("gfSupLogMsg=" & Props.GfSupLogMsg)
                        End If

                        If (BoolValue = True) Or (Props.GfSupRptInterval > 0) Then
                            FileOut.WriteLine("gfSupRptInterval=" & Props.GfSupRptInterval)
                        End If

                        If (BoolValue = True) Or (Not String.IsNullOrWhiteSpace(Props.GfSupExtDialCode)) Then
                            FileOut.WriteLine("gfSupExtDialCode=" & Props.GfSupExtDialCode)
                        End If
                    End If

                    ' Added for 2.7.1
                    BoolValue = DEVINFO(DevType).SpeakerType.HasFeature(FeatSet, VersObj)
                    If (BoolValue = True) Or (Props.SpeakerType <> 0) Then
                        FileOut.WriteLine("speakertype=" & Props.SpeakerType)
                    End If

                    ' The stored-value test here is DisablePageOverride being True, so a False
                    ' value is written only for devices that have the feature.
                    BoolValue = DEVINFO(DevType).OverrideOrigPage.HasFeature(FeatSet, VersObj)
                    If (BoolValue = True) Or (Props.DisablePageOverride = True) Then
                        FileOut.WriteLine("disablePageOverride" & "=" & BoolToString(Props.DisablePageOverride))
                    End If

                    ' Added 01/30/2020 for Paging Adapter project
                    BoolValue = DEVINFO(DevType).OutputFilter.HasFeature(FeatSet, VersObj)
                    If (BoolValue = True) Or (Props.OutputFilter <> 0) Then
                        FileOut.WriteLine("outfiltertype=" & Props.OutputFilter)
                    End If

                    ' Added for 3.0.1
                    BoolValue = DEVINFO(DevType).DevCert_Main.HasFeature(FeatSet, VersObj)
                    If (BoolValue = True) Or (String.IsNullOrWhiteSpace(Props.SIPDevCert) = False) Then
                        FileOut.WriteLine("sipdevcert=" & Props.SIPDevCert)
                    End If

                    ' Write out Input Channel Supervision
                    ' Added 02/03/2020 for Paging Adapter project
                    If (UseInpSuper = True) Then
                        ' Determine custom status
                        BoolValue = DEVINFO(DevType).InputSuper_Main.HasFeature(FeatSet, VersObj)

                        ' Iterate through the input channels
                        For Count = 1 To InpCfgCnt
                            ' Uses the same suffix scheme as inputconfiguration.
                            Counter = Count - 1
                            InpChan = Nothing
                            Suffix = CStr(If(Count = 1, String.Empty, CStr(Count)))

                            ' Load input channel data
                            If Not InpChanList.TryGetValue(Counter, InpChan) Then
                                ' A missing channel entry is built with modDefaultVIP.InitDefaults
                                ' from the index and the box's channel count, so every channel in
                                ' range gets an inputSupervision line.
                                InpChan = New dbInputChannel()
                                modDefaultVIP.InitDefaults(InpChan, Counter, ChanCnt)
                            End If

                            ' Build text for setting
                            Setting = String.Format("inputSupervision{0}", Suffix)
                            FileOut.WriteLine(Setting & "=" & BoolToString(InpChan.Supervised))

                            ' Save out optional settings
                            If BoolValue Or (Not String.IsNullOrWhiteSpace(InpChan.SupLogMsg)) Then
                                ' Build additional text for setting
                                Setting = String.Format("inputSupLogMsg{0}", Suffix)
                                FileOut.WriteLine(Setting & "=" & InpChan.SupLogMsg)
                            End If

                            ' BoolValue from InputSuper_Main forces these optional keys. Without
                            ' it, each key appears only when it has a non-empty message, a
                            ' positive interval or a non-empty dial code.
                            If BoolValue Or (InpChan.SupRptInterval > 0) Then
                                ' Build additional text for setting
                                Setting = String.Format("inputSupRptInterval{0}", Suffix)
                                FileOut.WriteLine(Setting & "=" & InpChan.SupRptInterval)
                            End If

                            If BoolValue Or (Not String.IsNullOrWhiteSpace(InpChan.SupExtDialCode)) Then
                                ' Build additional text for setting
                                Setting = String.Format("inputSupExtDialCode{0}", Suffix)
                                FileOut.WriteLine(Setting & "=" & InpChan.SupExtDialCode)
                            End If
                        Next
                    End If

                    ' Added for 3.1.0
                    If (Props.ExtStatusEnabled = True) OrElse (DEVINFO(DevType).CallStatus_Display.HasFeature(FeatSet, VersObj) = True) Then
                        ' The status bank ID is written together with the enabled flag and never
                        ' on its own.
                        FileOut.WriteLine("extstatusenabled=" & BoolToString(Props.ExtStatusEnabled))
                        FileOut.WriteLine("extstatusbankid=" & Props.ExtStatusBankID)
                    End If

                    BoolValue = DEVINFO(DevType).GlobalPageVol.HasFeature(FeatSet, VersObj)
                    If (BoolValue = True) Or (Props.GlobalPageVol <> 0) Then
                        ' This system-wide page volume uses the key "pagevolume", the same key the
                        ' UPI file uses, but in a different file.
                        FileOut.WriteLine("pagevolume=" & Props.GlobalPageVol)
                    End If

                    ' Added 01/27/2020 for Paging Adapter project
                    If (DEVINFO(DevType).RouterVals = True) Then
                        ' Multicast Loop Blocking
                        BoolValue = DEVINFO(DevType).AllowMCLoopBlocking(FeatSet, VersObj)
                        ' Only device types with RouterVals consider multicast loop blocking; a
                        ' stored True on any other type is not written.
                        If (BoolValue = True) Or (Props.MCLoopBlocking = True) Then
                            FileOut.WriteLine("mcLoopBlocking=" & BoolToString(Props.MCLoopBlocking))
                        End If
                    End If


                    ' Close the file
                    FileOut.Flush()
                    ' Closing before WriteSystemData is set True means a failure during close is
                    ' reported as False.
                    FileOut.Close()
                    FileOut = Nothing

                    ' Success!
                    WriteSystemData = True
                End If
            End If

            ' Done
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Still False here, because it is set True only after the close.
            Return WriteSystemData
        Finally
            ' Cleanup
            If (FileOut IsNot Nothing) Then
                ' Closes a file that an exception left open. StreamWriter.Close flushes buffered
                ' text, so what was written before the failure reaches the file.
                FileOut.Close()
                FileOut = Nothing
            End If
        End Try


    End Function


#End Region

End Class
