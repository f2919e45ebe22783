Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class clsFileWriter
    '**********************************************************************************************************
    '* PURPOSE:  Ensures that a tar file ends with two 512-byte EOF records. These will be all zeros. When
    '*           we append data to the file, we need to overwrite the first tar record after the previous EOF
    '*           records to get things right. If we just add the two EOF records after the new data, the new
    '*           data fails to extract properly.
    '* INPUTS:   FileName   - Name of tar file
    '*           RecordSize - Record size (multiple of 512?)
    '* OUTPUTS:  RetVal     - True for success
    '* CALLS:    None
    '* CALLED From: UpdateControlViper
    '**********************************************************************************************************
    Private Function EnsureTarEOF(ByVal FileName As String,
                                  ByVal RecordSize As Integer) As Boolean
        ' Returns True when the file already ends in 1024 zero bytes or when zero padding was
        ' appended. Returns False for a missing file, a RecordSize of zero or less, a file under
        ' 1024 bytes, a short read, or any exception, which is traced.
        Dim BytesRead() As Byte
        Dim DiffRec() As Byte
        Dim Records As Integer
        Dim RecSize As Integer
        Dim RetVal As Boolean
        Dim SomeData As Boolean
        Dim FileEnded As Boolean

        Try

            '--- Initialize
            RetVal = False

            '--- Verify record size
            If RecordSize > 0 Then

                '--- Check if file exists
                If System.IO.File.Exists(FileName) = True Then

                    '--- Initialize
                    RecSize = 512
                    ' Records holds a byte count, not a record count. Two 512-byte EOF records
                    ' make 1024 bytes, and that tail is what gets read and checked.
                    Records = 2 * RecSize

                    '--- Verify size
                    If Records > 0 Then

                        '--- Open the file for reading
                        Using FileStream As System.IO.FileStream = System.IO.File.Open(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                            If (FileStream.Length >= Records) Then

                                '--- Read the last two records
                                FileStream.Seek(-Records, System.IO.SeekOrigin.End)
                                ReDim BytesRead(Records - 1)
                                ' A single Read call must return all 1024 bytes. A short read is
                                ' treated the same as a file too small to check.
                                If (FileStream.Read(BytesRead, 0, Records) = Records) Then

                                    SomeData = True
                                    ' Any non-zero byte in the last 1024 bytes means the file does
                                    ' not end with the two EOF records.
                                    FileEnded = BytesRead.All(Function(x) x = 0)

                                End If
                            End If
                        End Using

                        ' A file shorter than 1024 bytes, or one whose tail read came back short,
                        ' leaves both flags False. In that case nothing is appended and the
                        ' function returns False.
                        If FileEnded Then

                            '--- EOF record is at end of file, so nothing to do
                            RetVal = True

                        Else

                            '--- Add one empty tar record to overwrite the last record of previous EOF
                            If SomeData Then
                                ' The appended block is RecordSize zero bytes, not the 1024-byte
                                ' tail, so with RecordSize 512 the file gains one 512-byte zero
                                ' record. RecordSize above zero was checked before this point.
                                ReDim DiffRec(RecordSize - 1)
                                ' The reading stream was opened with FileShare.None and its Using
                                ' block has already closed it before this append opens the file
                                ' again. Opening the append inside that block would fail on the
                                ' share lock.
                                Using FileStream2 As New System.IO.FileStream(FileName, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)
                                    FileStream2.Write(DiffRec, 0, DiffRec.Length)
                                    FileStream2.Flush()
                                    RetVal = True
                                End Using

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            ' Exceptions are traced and swallowed, so callers see only a False result.
            Trace.WriteLine(ex.ToString)

        End Try
        Return RetVal

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Creates text file for writing. The typical source for this function will be
    '*           a Windows machine. The output target is a Linux environment, so we have to make sure
    '*           the newline is compatible on the target before writing the text file.
    '* INPUTS:   Path - Full path and name of text file to create
    '* OUTPUTS:  StreamWriter object for writing text
    '* CALLS:    None
    '* CALLED From: WriteRecoveryDataFile
    '*              WriteScanInfoToFile
    '*              WriteToolData
    '**********************************************************************************************************
    Private Function CreateTextFile(ByVal path As String) As IO.StreamWriter

        ' File.CreateText truncates any existing file at this path. The caller owns the returned
        ' writer and must close it, as each caller here does in its Finally block.
        Dim StreamWriter As IO.StreamWriter

        '--- Initialize
        StreamWriter = Nothing

        '--- Create the file
        StreamWriter = IO.File.CreateText(path)
        ' Assigning Nothing to NewLine resets it to Environment.NewLine, so on Windows lines end
        ' in CR LF. Only the other branch gives a bare LF.
        If (WindowsPlatform = True) Then

            '--- On Windows, don't use a newline of just \n.  It's not necessary but it has the
            '--- side effect of making Windows text editors (like Notepad) show a single new-line
            '--- as two lines, which is confusing and misleading.
            StreamWriter.NewLine = Nothing

        Else

            '--- Set newline to just \n on Linux.
            StreamWriter.NewLine = vbLf

        End If
        Return StreamWriter

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Creates text file with VIPER recovery info in it
    '* INPUTS:   MacNum  - Address of box
    '*           FilePath - Path to config directory
    '* OUTPUTS:  Returns True if successful, else False
    '* NOTES:    If WasRecovered is true in the box data, we don't write the file.
    '* CALLS:    Various
    '* CALLED By: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteRecoveryDataFile(MacNum As String, FilePath As String) As Boolean
        Dim RetVal As Boolean
        Dim FileName As String = ""
        Dim Box As dbBox = Nothing
        Dim Network As dbNetwork = Nothing
        Dim KeyRec As dbEncryptComms = Nothing
        Dim EncryptGroup As String

        Try

            '--- Initialize
            RetVal = False

            '--- Delete the file
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.RecoveryData)
            ' The old recovery file is removed before anything else, so every failure below, and
            ' the WasRecovered path, leaves no recovery file behind. If removal fails, nothing is
            ' written and False is returned.
            If FileControl.RemoveFile(FileName) = True Then

                '--- Get the box settings
                If dbAccess.Boxes_GetItem(Box, MacNum) = True Then

                    If (Box.WasRecovered) Then

                        '--- Nothing to do here, as current recovery was from this file
                        RetVal = True

                    Else

                        '--- Get the IP address
                        If dbAccess.Network_GetItem(Network, MacNum) = True Then

                            '--- Set the IP address
                            If Network.EditDHCP = True Then
                                Box.IPAddr = "0.0.0.0"
                            Else
                                Box.IPAddr = Network.EditIP
                            End If

                            '--- Initialize
                            EncryptGroup = String.Empty

                            '--- Get the encryption key
                            If dbAccess.EncryptComms_GetItem(MacNum, DeviceEnums.EncryptRecTypes.EncryptVoip, KeyRec) Then
                                If KeyRec.IsEncrypted Then
                                    ' Only an encrypted group key contributes a value, and its hex
                                    ' form from GetGroupHexFromKey is what ends up in encgroup.
                                    EncryptGroup = VoipComm.VoipEncryptor.GetGroupHexFromKey(KeyRec.EncryptKey)
                                End If
                            End If
                            ' Left empty when there is no group key record or the key is not
                            ' encrypted. An empty group makes WriteScanInfoToFile omit the
                            ' encgroup line.
                            Box.EncryptGroup = EncryptGroup

                            '--- Write the scan info to the file
                            If WriteScanInfoToFile(Box, FileName) = True Then

                                RetVal = True

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

        Return RetVal

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes box info to a file
    '* INPUTS:   Rec - Record containing box info
    '*           FileName - Fully qualified name of file to create
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED From: Various
    '**********************************************************************************************************
    Private Function WriteScanInfoToFile(Rec As dbBox, ByVal FileName As String) As Boolean

        Dim RetVal As Boolean
        Dim StreamWriter As IO.StreamWriter = Nothing
        Dim LastUpdateTime As String

        Try

            '--- Initialize
            RetVal = False
            StreamWriter = Nothing

            '--- Validate
            If Rec IsNot Nothing AndAlso String.IsNullOrWhiteSpace(FileName) = False Then

                '--- Create the file
                StreamWriter = CreateTextFile(FileName)

                '--- Write the data
                LastUpdateTime = GetLastUpdateTime()
                StreamWriter.WriteLine("timestamp=" & LastUpdateTime)
                StreamWriter.WriteLine("macaddr=" & Rec.MacNum)
                StreamWriter.WriteLine("boxname=" & Rec.BoxName)
                StreamWriter.WriteLine("devtype=" & Rec.DevType)
                ' origtype is written only when it is zero or more and differs from devtype. For
                ' example, DevType 5 with OrigType 5, or OrigType -1, gives no origtype line.
                If (Rec.OrigType >= 0) And (Rec.OrigType <> Rec.DevType) Then
                    StreamWriter.WriteLine("origtype=" & Rec.OrigType)
                End If
                StreamWriter.WriteLine("ipaddr=" & Rec.IPAddr)
                StreamWriter.WriteLine("channels=" & Rec.Channels)
                StreamWriter.WriteLine("startuprev=" & Rec.StartupRev)
                StreamWriter.WriteLine("versmajor=" & Rec.SoftwareMajor)
                StreamWriter.WriteLine("versminor=" & Rec.SoftwareMinor)
                StreamWriter.WriteLine("versbuild=" & Rec.SoftwareBuild)
                StreamWriter.WriteLine("toolmajor=" & Rec.ToolVersMajor)
                StreamWriter.WriteLine("toolminor=" & Rec.ToolVersMinor)
                StreamWriter.WriteLine("platformtag=" & Rec.PlatformTag)
                StreamWriter.WriteLine("platformrev=" & Rec.PlatformRev)
                StreamWriter.WriteLine("oneway=" & BoolToString(Rec.OneWayFlag))
                If String.IsNullOrWhiteSpace(Rec.EncryptGroup) = False Then
                    StreamWriter.WriteLine("encgroup=" & Rec.EncryptGroup)
                End If
                ' Setting the writer to Nothing after a normal close keeps the Finally block from
                ' closing it again. After an exception the Finally block closes it, and the partly
                ' written file stays on disk.
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True

            End If
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes VIP102B box tool data settings
    '* INPUTS:   MacNum          - MAC address of device
    '*           FilePath        - Path to config directory
    '*           DevType         - Device type
    '*           FeatSet         - Feature set of box in question
    '*           VersObj         - Version object of software
    '*           ForUpdate       - True for an update file
    '*           UseSecurity     - True for a secured update file
    '*           ToolData        - Tool data record returned
    '* OUTPUTS:  Returns True for successful write, else False
    '* CALLS:    Various
    '* CALLED By: Various
    '**********************************************************************************************************
    Private Function WriteToolData(MacNum As String,
                                   FilePath As String,
                                   DevType As Integer,
                                   FeatSet As FeatureSet,
                                   VersObj As Version,
                                   ForUpdate As Boolean,
                                   UseSecurity As Boolean,
                                   ByRef ToolData As dbToolData) As Boolean

        Dim BoxRec As dbBox = Nothing
        Dim SecBox As dbSecureBox = Nothing
        Dim FileName As String
        Dim RetVal As Boolean
        Dim OkayToWrite As Boolean
        Dim StreamWriter As System.IO.StreamWriter = Nothing

        Try

            '--- Initialize
            RetVal = False
            StreamWriter = Nothing
            OkayToWrite = True

            '---------------------------------------
            '--- Prepare data for write

            '--- Tool data is stored with each box. Sometimes the data returned
            '--- will be stored in the dbToolData record when this call is made, if it
            '--- came from a search. For a box program, this routine will be called
            '--- with a null tool data record. We need to get it here. However, we
            '--- may be in the middle of saving a secured update file. In that case
            '--- we need to get the secure stamp first.

            '--- Do we need to get the data for an update?
            If ForUpdate = True Then

                '--- Create the record if the data is not in the data tool data record
                If (ToolData Is Nothing) Then ToolData = New dbToolData

                '--- Force a reset and null out the secure stamp
                ToolData.ResetRequired = True
                ' An update always forces a reset and starts with an empty stamp, so without
                ' security the returned stamp stays empty.
                ToolData.SecureStamp = ""

                '--- Initialize the update name and time if not populated
                If Len(ToolData.LastUpdateName) = 0 Then ToolData.LastUpdateName = GetLastUpdateName()
                ' Len of an empty or Nothing string is 0, so both unset and blank values get
                ' filled in. Values already present, such as those from a search, are kept.
                If Len(ToolData.LastUpdateTime) = 0 Then ToolData.LastUpdateTime = GetLastUpdateTime()

                '--- We get the secure stamp if we're using security
                If UseSecurity = True Then
                    If dbAccess.SecureBoxes_GetItem(MacNum, SecBox) = True Then
                        ToolData.SecureStamp = SecBox.SecureStamp
                    Else
                        ' Security was requested but the box has no secure record, so no file is
                        ' written and ToolData comes back as Nothing.
                        OkayToWrite = False
                    End If
                End If

            Else

                '--- Copy the info from the box DB to the tool data
                If dbAccess.Boxes_GetItem(BoxRec, MacNum) = True Then
                    ' A fresh record replaces whatever the caller passed in, so on this path any
                    ' incoming ToolData is discarded.
                    ToolData = New dbToolData
                    ToolData.LastUpdateName = BoxRec.LastUpdateName
                    ToolData.LastUpdateTime = BoxRec.LastUpdateTime
                    ToolData.ResetRequired = BoxRec.ResetRequired
                    ' SecureStamp goes back to the caller through ToolData but is never written to
                    ' the file. Only the three lines below are written.
                    ToolData.SecureStamp = If(UseSecurity = True, BoxRec.SecureStamp, "")
                Else
                    ' Without a box record no file is written and ToolData comes back as Nothing.
                    OkayToWrite = False
                End If
            End If

            '---------------------------------------
            '--- Write the tool data and other info

            '--- At this point, ignoring errors, we will have filled in the
            '--- tool data properly. Check prior to writing the tool data file.
            If OkayToWrite = True Then

                '--- Write ToolData file
                FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.ToolData)
                StreamWriter = CreateTextFile(FileName)

                '--- Dump 3 most important values
                StreamWriter.WriteLine("lastupdatename=" & ToolData.LastUpdateName)
                StreamWriter.WriteLine("lastupdatetime=" & ToolData.LastUpdateTime)
                StreamWriter.WriteLine("resetrequired=" & BoolToString(ToolData.ResetRequired))

                '--- This should change if we add more info
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True

            End If
            ' ToolData is ByRef, so whenever False is returned the Finally block sets the caller's
            ' record to Nothing, including after an exception. A False result never hands back a
            ' partly filled record.
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- We need to check for null in case we're recovering a box through the
            '--- CC interface when we don't have a file.
            If RetVal = False Then ToolData = Nothing

            '--- Dispose of the stream
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes serial cards for hybrid products
    '* INPUTS:   MacNum  - Address of box
    '*           FilePath - Path to config directory
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED By: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteSerialCards(MacNum As String, FilePath As String) As Boolean
        Dim RetVal As Boolean
        Dim FileName As String
        Dim Lst As List(Of dbSerialCard) = Nothing
        Dim StreamWriter As System.IO.StreamWriter = Nothing
        Dim Cnt As Integer
        Dim CardNum As Integer
        Dim CardType As Integer
        Dim OutStr As String

        Try

            '--- Initialize
            RetVal = False

            '--- Get file name for serial cards and get the data
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.SPICards)
            ' If the lookup fails, no file is created and any earlier file at this path stays as
            ' it was. If it succeeds, the file is rewritten even when the list is empty, giving an
            ' empty file.
            If dbAccess.SerialCards_GetAllForBox(MacNum, Lst) = True Then

                '--- Now that we've got data, create file
                StreamWriter = CreateTextFile(FileName)

                '--- Write out cards
                If (Lst.Count > 0) Then
                    For Cnt = 0 To Lst.Count - 1
                        CardNum = Lst(Cnt).CardNum
                        CardType = Lst(Cnt).CardType
                        ' Cards of type 0 are left out. Every other card gives one line such as
                        ' "3,2" for card 3 of type 2.
                        If CardType <> 0 Then
                            OutStr = CardNum & "," & CardType
                            StreamWriter.WriteLine(OutStr)
                        End If

                    Next
                End If

                '--- Close the file
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True
            End If
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes admin properties file that everyone has
    '* INPUTS:   MacNum  - Address of box
    '*           FilePath - Path to config directory
    '*           DevType  - Device type
    '*           FeatSet  - Feature set of box
    '*           VersObj  - Version object of software
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED From: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteAdminProps(MacNum As String,
                                     FilePath As String,
                                     DevType As Integer,
                                     FeatSet As FeatureSet,
                                     VersObj As Version) As Boolean

        Dim RetVal As Boolean
        Dim FileName As String
        Dim StreamWriter As System.IO.StreamWriter = Nothing
        Dim CodeMiscRec As dbCodeMisc = Nothing
        Dim AdminPropsRec As dbAdminProps = Nothing
        Dim OkayToWrite As Boolean
        Dim Selector As String = ""
        Dim SupportsIoDialCode As Boolean

        Try

            '--- Initialize
            RetVal = False
            ' The admin record is always required, and the IO dial code record only when the
            ' device supports that feature for this version. A missing required record means no
            ' file and False.
            OkayToWrite = True

            '--- Does this phone support I/O dial code
            SupportsIoDialCode = DEVINFO(DevType).IODialCode.HasFeature(VersObj)

            '--- Get file name for admin props and get the data
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.AdminProps)

            '--- Get the record
            If dbAccess.AdminProps_GetItem(MacNum, AdminPropsRec) = False Then
                OkayToWrite = False
            ElseIf (SupportsIoDialCode = True) Then

                '--- Get the IO dial code
                If dbAccess.CodeMisc_GetItem(MacNum, 0, 5, CodeMiscRec) = False Then
                    OkayToWrite = False
                End If
            End If

            '--- Create the file
            If OkayToWrite = True Then
                StreamWriter = CreateTextFile(FileName)
                StreamWriter.WriteLine("ringbacktimeout=" & AdminPropsRec.RingbackTimeout)
                ' This must match the condition that fetched CodeMiscRec, since that record stays
                ' Nothing when the feature is unsupported.
                If (SupportsIoDialCode = True) Then
                    StreamWriter.WriteLine("iodialcode=" & CodeMiscRec.DialCode)
                    StreamWriter.WriteLine("iodesc=" & CodeMiscRec.Description)
                End If
                ' codectype is written when the device offers more than one codec for this feature
                ' set and version, or when a non-zero codec is stored. A single-codec device with
                ' codec 0 omits the line.
                If (DEVINFO(DevType).GetSupportedCodecs(FeatSet, VersObj).Count > 1) Or
                   (AdminPropsRec.CodecType <> 0) Then
                    StreamWriter.WriteLine("codectype=" & AdminPropsRec.CodecType)
                End If

                '--- Close the file
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True
            End If

            '--- All done
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes clock/gateway file that everyone has
    '* INPUTS:   MacNum  - Address of box
    '*           FilePath - Path to config directory
    '*           DevType  - Device type
    '*           FeatSet  - Feature set of box
    '*           VersObj  - Version object of software
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED From: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteClockGW(MacNum As String,
                                  FilePath As String,
                                  DevType As Integer,
                                  FeatSet As FeatureSet,
                                  VersObj As Version) As Boolean

        Dim RetVal As Boolean
        Dim FileName As String
        Dim Properties As List(Of String)
        Dim EmailRec As dbEmail = Nothing
        Dim ClockGWRec As dbClockGateway = Nothing
        Dim StreamWriter As System.IO.StreamWriter = Nothing
        Dim CodeMiscRec As dbCodeMisc = Nothing
        Dim OkayToWrite As Boolean
        Dim Selector As String = ""
        Dim SupportsIODialCode As Boolean

        Try

            '--- Initialize
            RetVal = False
            ' The clock/gateway and email records must both be found, plus the IO dial code record
            ' when supported. The ElseIf chain stops at the first failed lookup.
            OkayToWrite = True

            '--- Check for ability to update i/o dialcode
            SupportsIODialCode = DEVINFO(DevType).IODialCode.HasFeature(VersObj)

            '--- Get file name for clock gateway and get the data
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.ClockGW)

            '--- Get the clock/gateway record
            If dbAccess.ClockGateway_GetItem(MacNum, ClockGWRec) = False Then
                OkayToWrite = False
            ElseIf dbAccess.Email_GetItem(MacNum, EmailRec) = False Then
                OkayToWrite = False
            ElseIf SupportsIODialCode = True Then
                If dbAccess.CodeMisc_GetItem(MacNum, 0, 5, CodeMiscRec) = False Then OkayToWrite = False
            End If

            '--- Create the file
            If OkayToWrite = True Then
                StreamWriter = CreateTextFile(FileName)
                StreamWriter.WriteLine("ntpDaemon_enable=" & BoolToString(ClockGWRec.NTPDaemon))
                StreamWriter.WriteLine("daytimeDaemon_enable=" & BoolToString(ClockGWRec.DaytimeDaemon))
                ' Same condition as the lookup above; CodeMiscRec is loaded only when the feature
                ' is supported.
                If SupportsIODialCode = True Then
                    StreamWriter.WriteLine("relaysDialcode=" & CodeMiscRec.DialCode)
                    StreamWriter.WriteLine("relaysDesc=" & CodeMiscRec.Description)
                End If
                StreamWriter.WriteLine("unitPresenceMsg_enable=" & BoolToString(ClockGWRec.PresenceEnable))
                StreamWriter.WriteLine("unitPresenceMsg_interval=" & ClockGWRec.PresenceInterval)
                StreamWriter.WriteLine("digitalClockCorrect_bcd_enable=" & BoolToString(ClockGWRec.BCDEnable))
                StreamWriter.WriteLine("digitalClockInterval_bcd=" & ClockGWRec.BCDInterval)
                StreamWriter.WriteLine("digitalClockCorrect_rs485_enable=" & BoolToString(ClockGWRec.RS485Enable))
                StreamWriter.WriteLine("digitalClockInterval_rs485=" & ClockGWRec.RS485Interval)
                StreamWriter.WriteLine("ntp_time_server_enable=" & BoolToString(ClockGWRec.NTPCorrect))
                StreamWriter.WriteLine("ntpDailySynch_hour=" & ClockGWRec.NTPHour)
                StreamWriter.WriteLine("ntpDailySynch_minutes=" & ClockGWRec.NTPMinutes)
                StreamWriter.WriteLine("lcd_timeFormat=" & ClockGWRec.LCDTimeFormat)
                StreamWriter.WriteLine("restoreMainLcdScreenCnt=" & ClockGWRec.RestoreLCD)
                StreamWriter.WriteLine("useemailssl=" & BoolToString(EmailRec.UseSSL))
                StreamWriter.WriteLine("emailserverip=" & EmailRec.EmailServer)
                StreamWriter.WriteLine("emailserverport=" & EmailRec.EmailPort)
                StreamWriter.WriteLine("emaildest1=" & EmailRec.Dest1)
                StreamWriter.WriteLine("emaildest2=" & EmailRec.Dest2)
                StreamWriter.WriteLine("installation=" & EmailRec.Installation)
                StreamWriter.WriteLine("location=" & EmailRec.Location)
                StreamWriter.WriteLine("contactemail=" & EmailRec.ContactEmail)
                StreamWriter.WriteLine("contactphone=" & EmailRec.ContactPhone)
                StreamWriter.WriteLine("contactname=" & EmailRec.ContactName)
                StreamWriter.WriteLine("ntpdailysynchinterval=" & ClockGWRec.NTPSynchInt)
                StreamWriter.WriteLine("dststartdate=" & ClockGWRec.DSTStartDate)
                StreamWriter.WriteLine("dststarttime=" & ClockGWRec.DSTStartTime)
                StreamWriter.WriteLine("dstenddate=" & ClockGWRec.DSTEndDate)
                StreamWriter.WriteLine("dstendtime=" & ClockGWRec.DSTEndTime)
                StreamWriter.WriteLine("dsttimeoffset=" & ClockGWRec.DSTTimeOffset)

                '--- Close the file
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True
            End If

        Catch ex As Exception

            ' The Return sits after the Try, so an exception leaves RetVal False. The Finally
            ' block closes any open writer, and a partly written file stays on disk.
            Trace.WriteLine(ex.ToString)

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

        '--- All done
        Return RetVal

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes hybrid props file that some hybrids are using
    '* INPUTS:   MacNum  - Address of box
    '*           FilePath - Path to config directory
    '*           UsedGroups - Collection of groups reported used by the box
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED From: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteHybridProps(ByVal MacNum As String,
                                      ByVal FilePath As String,
                                      ByVal UsedGroups As HashSet(Of String)) As Boolean

        Dim FileName As String
        Dim StreamWriter As IO.StreamWriter = Nothing
        Dim HybridRec As dbHybridProps = Nothing
        Dim DayNightRecs As Dictionary(Of Integer, dbDayNightTime) = Nothing
        Dim DayNightRec As dbDayNightTime
        Dim OutStr As String
        Dim CurrDay As DayOfWeek
        Dim DayOfWeekArray() As String = {"_sun=", "_mon=", "_tue=", "_wed=", "_thu=", "_fri=", "_sat="}
        Dim LineFeeds As String
        Dim FoundGroup As String
        Dim RetVal As Boolean

        ' Both the hybrid record and the day/night lookup must succeed before the file is created.
        ' Otherwise False is returned and any earlier file is left as it was.
        Try
            '--- Initialize
            RetVal = False

            '--- Initialize data
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.HybridProps)

            '--- Get required recs
            If dbAccess.HybridProps_GetItem(MacNum, HybridRec) = True AndAlso
               dbAccess.DayNightTimes_GetItems(MacNum, DayNightRecs) = True Then

                '--- Create the file to write to
                StreamWriter = CreateTextFile(FileName)

                StreamWriter.WriteLine("accessdialcode=" & HybridRec.AccessDialCode)
                StreamWriter.WriteLine("detectcardfaults=" & BoolToString(HybridRec.DetectCardFaults))
                StreamWriter.WriteLine("crosspointsreset=" & BoolToString(HybridRec.CrossPointsReset))
                StreamWriter.WriteLine("confirmationtone=" & BoolToString(HybridRec.ConfirmationTone))
                StreamWriter.WriteLine("owpreannounce=" & BoolToString(HybridRec.OWPreAnnounce))
                StreamWriter.WriteLine("switchfailnotify=" & BoolToString(HybridRec.SwitchFailNotify))
                StreamWriter.WriteLine("ringbacktimeout=" & HybridRec.RingbackTimeout)
                StreamWriter.WriteLine("queuetimeout=" & HybridRec.QueueTimeout)
                StreamWriter.WriteLine("digitalcorrect=" & BoolToString(HybridRec.DigitalCorrect))
                StreamWriter.WriteLine("digitalinterval=" & HybridRec.DigitalInterval)
                StreamWriter.WriteLine("ntpcorrect=" & BoolToString(HybridRec.NTPCorrect))
                StreamWriter.WriteLine("ntphour=" & HybridRec.NTPHour)
                StreamWriter.WriteLine("ntpminutes=" & HybridRec.NTPMinutes)
                StreamWriter.WriteLine("autonumtype=" & HybridRec.AutoNumType)
                StreamWriter.WriteLine("firstautocode=" & HybridRec.FirstAutoCode)
                StreamWriter.WriteLine("allowcodeconflicts=" & BoolToString(HybridRec.AllowCodeConflicts))
                StreamWriter.WriteLine("micvox=" & BoolToString(HybridRec.MicVOX))
                StreamWriter.WriteLine("directctrlsense=" & HybridRec.DirectCtrlSense)
                StreamWriter.WriteLine("silenceperiod=" & HybridRec.SilencePeriod)
                StreamWriter.WriteLine("emerglevel=" & HybridRec.EmergLevel)

                '--- We output the group only if the box reported it as used.
                '--- Otherwise, it is written out empty.
                FoundGroup = ""
                ' A group name is written only if the box reported it in UsedGroups. A blank name
                ' or a Nothing set gives an empty value, and matching follows the comparer the set
                ' was built with.
                If String.IsNullOrWhiteSpace(HybridRec.SignGroup) = False Then
                    If UsedGroups IsNot Nothing Then
                        If UsedGroups.Contains(HybridRec.SignGroup) Then FoundGroup = HybridRec.SignGroup
                    End If
                End If
                StreamWriter.WriteLine("signgroup=" & FoundGroup)
                FoundGroup = ""
                If String.IsNullOrWhiteSpace(HybridRec.EmergXferGroup) = False Then
                    If UsedGroups IsNot Nothing Then
                        If UsedGroups.Contains(HybridRec.EmergXferGroup) Then FoundGroup = HybridRec.EmergXferGroup
                    End If
                End If
                StreamWriter.WriteLine("emerg_xfer_page=" & BoolToString(HybridRec.EmergXferPage))
                StreamWriter.WriteLine("emerg_xfer_group=" & FoundGroup)
                StreamWriter.WriteLine("emerg_xfer_timeout=" & HybridRec.EmergXferTimeout)

                '--- Write day night stuff
                For CurrDay = DayOfWeek.Sunday To DayOfWeek.Saturday
                    DayNightRec = Nothing
                    ' A stored day is used only if present and marked ValidTimes. The dictionary
                    ' is keyed by Integer and looked up with the DayOfWeek value, so its keys must
                    ' be 0 to 6.
                    If DayNightRecs IsNot Nothing AndAlso DayNightRecs.ContainsKey(CurrDay) AndAlso
                     DayNightRecs(CurrDay).ValidTimes = True Then
                        DayNightRec = DayNightRecs(CurrDay)
                    End If

                    ' Missing or invalid days get that day's defaults from InitDefaults. This
                    ' function writes the defaulted record but does not save it.
                    If DayNightRec Is Nothing Then
                        DayNightRec = New dbDayNightTime
                        modDefaultVIP.InitDefaults(DayNightRec, CurrDay)
                        DayNightRec.MacNum = MacNum
                    End If
                    ' Each day line holds day hour, day minutes, night hour, night minutes in that
                    ' order, e.g. "dn_mon=7,30,18,0".
                    OutStr = DayNightRec.DayHour & "," & DayNightRec.DayMins & "," &
                     DayNightRec.NightHour & "," & DayNightRec.NightMins
                    ' The loop runs from DayOfWeek 0 (Sunday) to 6 (Saturday), so exactly one dn_
                    ' line is written per day, Sunday first.
                    Select Case CurrDay
                        Case DayOfWeek.Sunday
                            StreamWriter.WriteLine("dn_sun=" & OutStr)
                        Case DayOfWeek.Monday
                            StreamWriter.WriteLine("dn_mon=" & OutStr)
                        Case DayOfWeek.Tuesday
                            StreamWriter.WriteLine("dn_tue=" & OutStr)
                        Case DayOfWeek.Wednesday
                            StreamWriter.WriteLine("dn_wed=" & OutStr)
                        Case DayOfWeek.Thursday
                            StreamWriter.WriteLine("dn_thu=" & OutStr)
                        Case DayOfWeek.Friday
                            StreamWriter.WriteLine("dn_fri=" & OutStr)
                        Case DayOfWeek.Saturday
                            StreamWriter.WriteLine("dn_sat=" & OutStr)
                    End Select
                Next

                StreamWriter.WriteLine("emergrelaylevel=" & HybridRec.EmergRelayLevel)
                StreamWriter.WriteLine("appserveraddr=" & HybridRec.AppServerAddr)
                StreamWriter.WriteLine("appserverport=" & HybridRec.AppServerPort)
                StreamWriter.WriteLine("codectype=" & HybridRec.CodecType)

                '--- Finish it off
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True

            End If
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

    '**********************************************************************************************************
    '* PURPOSE:  Writes rca props file for one-way hybrid
    '* INPUTS:   MacNum   - Address of box
    '*           FilePath - Path to config directory
    '*           DevType  - Device type
    '*           VersObj  - Version object of software
    '* OUTPUTS:  Returns True if successful, else False
    '* CALLS:    Various
    '* CALLED From: UpdateControlViper
    '**********************************************************************************************************
    Private Function WriteRCAProps(MacNum As String,
                                   FilePath As String,
                                   DevType As Integer,
                                   VersObj As Version) As Boolean

        Dim FileName As String
        Dim StreamWriter As System.IO.StreamWriter = Nothing
        Dim RCArec As dbRCAProps = Nothing
        Dim RetVal As Boolean
        Dim OkayToProceed As Boolean

        Try

            '--- Initialize
            RetVal = False
            OkayToProceed = True

            '--- Initialize
            FileName = FilePath & DataFiles.GetFileName(DeviceEnums.VoipFiles.RCAProps)

            '--- Get the record
            If dbAccess.RCAProps_GetItem(MacNum, RCArec) = False Then
                OkayToProceed = False
            End If

            ' With no RCA record the file is not created and any earlier copy stays as it was.
            If OkayToProceed = True Then
                StreamWriter = CreateTextFile(FileName)
                StreamWriter.WriteLine("usemainnetmask=" & BoolToString(RCArec.UseMainNetMask))
                StreamWriter.WriteLine("usemaingw=" & BoolToString(RCArec.UseMainGateway))
                StreamWriter.WriteLine("ctlmcast=" & RCArec.RcaCtlMcast)
                StreamWriter.WriteLine("ctlport=" & RCArec.RcaCtlPort)
                StreamWriter.WriteLine("scanport=" & RCArec.RcaScanPort)
                StreamWriter.WriteLine("owmcast=" & RCArec.OWMcast)
                StreamWriter.WriteLine("owport=" & RCArec.OWPort)
                StreamWriter.WriteLine("hfport=" & RCArec.HFPort)
                StreamWriter.WriteLine("preannouncelen=" & RCArec.PreAnnLen)
                StreamWriter.WriteLine("hf_gain_to_spkr=" & RCArec.HFGainToSpkr)
                StreamWriter.WriteLine("hf_gain_from_spkr=" & RCArec.HFGainFromSpkr)
                StreamWriter.WriteLine("hf_gain_privacy=" & RCArec.HFGainPrivacy)
                StreamWriter.WriteLine("ow_gain_to_spkr=" & RCArec.OWGainToSpkr)
                StreamWriter.WriteLine("ow_gain_preannounce=" & RCArec.OWGainPreAnn)
                StreamWriter.WriteLine("hf_gain_preannounce=" & RCArec.HFGainPreAnn)
                StreamWriter.WriteLine("hf_gain_confirmation=" & RCArec.HFGainConf)

                '--- Close the file
                StreamWriter.Flush()
                StreamWriter.Close()
                StreamWriter = Nothing
                RetVal = True
            End If

            '--- All done
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally

            '--- Close the stream writer
            If StreamWriter IsNot Nothing Then
                StreamWriter.Close()
                StreamWriter = Nothing
            End If

        End Try

    End Function

End Class
