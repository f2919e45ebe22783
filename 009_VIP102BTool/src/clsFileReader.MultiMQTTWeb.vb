' Four functions load one device's settings (picked by ReadVals.MacNum) from a plain key=value
' text file into a new record object: MQTT, hardware settings, UPI properties and web interface.
' Each follows the same path: DataFiles.GetFileName gives the file name for its file kind,
' GetFullPath turns it into a path, and the file is read line by line. Each line is split at its
' first '=', the key is lower-cased and the trimmed value is matched against known keys. The
' functions differ when the file is missing: whether Rec stays Nothing and whether False is
' returned. Any exception is traced and makes the function return False, and the reader is always
' closed in Finally.
Imports Nortavio.VoIP
Imports VoipShell
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Nortavio.Common.CommonProcs

Partial Friend Class clsFileReader
#Region "Multi Files"
    ''' <summary>
    ''' Always hands back a record: it is built and defaulted before the file check, so a missing
    ''' file still gives True and a record that holds only defaults and MacNum.
    ''' </summary>
    Private Function ReadMultiMQTT(ByRef ReadVals As clsReadVals, ByRef Rec As VoipDataAccess.DataItems.dbMQTT) As Boolean
        Dim sr As IO.StreamReader = Nothing
        Dim sKey As String
        Dim sValue As String
        Dim Buf As String
        Dim FileName As String
        Dim fPos As Integer
        Dim Ret As Boolean

        Try
            Ret = True

            ' InitDefaults runs before parsing, so any key that is absent, blank or unknown keeps
            ' its default value.
            Rec = New dbMQTT
            InitDefaults(Rec)
            Rec.MacNum = ReadVals.MacNum

            FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.MQTT)

            FileName = GetFullPath(ReadVals, FileName)

            If IO.File.Exists(FileName) Then
                sr = IO.File.OpenText(FileName)

                ' Peek returns -1 only at the end of the stream, so the loop reads until every
                ' line has been consumed.
                While sr.Peek <> -1
                    sKey = "" : sValue = ""

                    Buf = sr.ReadLine
                    If Not String.IsNullOrWhiteSpace(Buf) Then
                        ' InStr is 1-based and finds only the first '=', so a value may itself
                        ' contain '='. For example, "Topic=a=b" gives fPos 6, key "topic" and
                        ' value "a=b".
                        fPos = InStr(Buf, "=")

                        ' A value of 0 means there is no '=', and 1 means the key would be empty,
                        ' so both kinds of line are skipped. The key is not trimmed, so " port=1"
                        ' gives the key " port", which matches no Case.
                        If fPos > 1 Then        'ignore lines with equal in the first place
                            sKey = LCase(Mid(Buf, 1, fPos - 1))

                            ' When '=' is the last character, this keeps sValue at "" so the line
                            ' is dropped below.
                            If fPos < Buf.Length Then
                                sValue = Trim(Mid(Buf, fPos + 1))
                            End If

                            ' Blank values are ignored rather than clearing a field, so "server="
                            ' leaves the default server in place.
                            If Not String.IsNullOrWhiteSpace(sValue) Then
                                Select Case sKey
                                    Case "enabled"
                                        Rec.MQTTEnabled = StringToBool(sValue)

                                    Case "server"
                                        Rec.MQTTServer = sValue

                                    Case "port"
                                        ' Val reads the leading number and stops at the first
                                        ' non-numeric character: "1883x" gives 1883, and "abc"
                                        ' gives 0 without throwing.
                                        Rec.MQTTPort = Val(sValue)

                                    Case "username"
                                        Rec.UserName = sValue

                                    Case "password"
                                        ' Only the password goes through
                                        ' DataHelper.EncryptPasswdForDB before it is stored; the
                                        ' username is kept as read.
                                        Rec.Passwd = DataHelper.EncryptPasswdForDB(sValue)

                                    Case "topic"
                                        Rec.Topic = sValue

                                    Case "areaid"
                                        Rec.AreaID = sValue
                                End Select
                            End If
                        End If
                    End If
                End While
            End If

            Return Ret
        Catch ex As Exception
            ' Rec may already be partly filled when this is reached, but the caller gets False.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Leaves Rec as Nothing and returns False when the file does not exist; otherwise it returns a
    ''' defaulted record filled from the file.
    ''' </summary>
    Private Function ReadMultiHWSettings(ByRef ReadVals As clsReadVals, ByRef Rec As VoipDataAccess.DataItems.dbHWSettings) As Boolean
        Dim sr As IO.StreamReader = Nothing
        Dim sKey As String
        Dim sValue As String
        Dim Buf As String
        Dim FileName As String
        Dim fPos As Integer
        Dim Ret As Boolean

        Try
            Ret = True

            ' Rec is cleared first, so a failed lookup never leaves the caller with an earlier
            ' record.
            Rec = Nothing
            FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.HWSettings)

            ' Unlike the other three readers, this one passes a third argument of False to
            ' GetFullPath.
            FileName = GetFullPath(ReadVals, FileName, False)
            If Not IO.File.Exists(FileName) Then
                Ret = False
            Else
                sr = IO.File.OpenText(FileName)

                ' The record is created only after the file has opened, so Nothing means the file
                ' was not found or could not be opened.
                Rec = New dbHWSettings()
                InitDefaults(Rec)
                Rec.MacNum = ReadVals.MacNum

                While sr.Peek <> -1
                    sKey = "" : sValue = ""

                    Buf = sr.ReadLine
                    If Not String.IsNullOrWhiteSpace(Buf) Then
                        fPos = InStr(Buf, "=")

                        If fPos > 1 Then        'ignore lines with equal in the first place
                            sKey = LCase(Mid(Buf, 1, fPos - 1))

                            If fPos < Buf.Length Then
                                sValue = Trim(Mid(Buf, fPos + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(sValue) Then
                                Select Case sKey
                                    Case "pagesource"
                                        Rec.PageSource = Val(sValue)

                                    Case "pagedest"
                                        Rec.PageDest = Val(sValue)

                                    Case "absolutetimeout"
                                        Rec.AbsoluteTimeout = Val(sValue)

                                    Case "silencetimeout"
                                        Rec.SilenceTimeout = Val(sValue)

                                    Case "musicvolume"
                                        ' Each Case has its own scope, which is why dVal can be
                                        ' declared again under alertvolume.
                                        Dim dVal As Double

                                        ' TryParse leaves MusicVolume unchanged when the text is
                                        ' not a number, unlike Val, which would store 0. It parses
                                        ' with the current culture, so "0,5" and "0.5" may give
                                        ' different results depending on the machine's settings.
                                        If Double.TryParse(sValue, dVal) Then Rec.MusicVolume = dVal

                                    Case "alertvolume"
                                        Dim dVal As Double

                                        If Double.TryParse(sValue, dVal) Then Rec.AlertVolume = dVal
                                End Select
                            End If
                        End If
                    End If
                End While
            End If

            Return Ret
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rec is always set to a defaulted record, even when the function returns False because the
    ''' file is missing, so callers must check the return value and not Rec.
    ''' </summary>
    Private Function ReadMultiUPIProps(ByRef ReadVals As clsReadVals, ByRef Rec As VoipDataAccess.DataItems.dbUPIProps) As Boolean
        Dim sr As IO.StreamReader = Nothing
        Dim sKey As String
        Dim sValue As String
        Dim Buf As String
        Dim FileName As String
        Dim fPos As Integer
        Dim Ret As Boolean

        Try
            Ret = True

            Rec = New dbUPIProps
            InitDefaults(Rec)
            Rec.MacNum = ReadVals.MacNum

            FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.UPIProps)

            FileName = GetFullPath(ReadVals, FileName)

            If Not IO.File.Exists(FileName) Then
                Ret = False
            Else
                sr = IO.File.OpenText(FileName)

                While sr.Peek <> -1
                    sKey = "" : sValue = ""

                    Buf = sr.ReadLine
                    If Not String.IsNullOrWhiteSpace(Buf) Then
                        fPos = InStr(Buf, "=")

                        If fPos > 1 Then        'ignore lines with equal in the first place
                            sKey = LCase(Mid(Buf, 1, fPos - 1))

                            If fPos < Buf.Length Then
                                sValue = Trim(Mid(Buf, fPos + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(sValue) Then
                                Select Case sKey
                                    ' Numeric keys use Val, so malformed numbers become 0 or a
                                    ' leading-digit prefix instead of failing the read.
                                    Case "absolutetimeout"
                                        Rec.AbsoluteTimeout = Val(sValue)

                                    Case "silencetimeout"
                                        Rec.SilenceTimeout = Val(sValue)

                                    Case "pageseccode"
                                        Rec.PageSecCode = sValue

                                    Case "passcode"
                                        Rec.PassCode = sValue

                                    Case "reversefxsleads"
                                        Rec.ReverseFXSLeads = StringToBool(sValue)

                                    Case "pagevolume"
                                        ' Unlike the Val fields, CDbl throws on text such as
                                        ' "loud". That exception ends the read in the Catch, and
                                        ' the whole call returns False.
                                        Rec.PageVolume = CDbl(sValue)

                                    Case "custompagesound"
                                        Rec.CustomPageSound = StringToBool(sValue)

                                    Case "storeforward"
                                        Rec.StoreForward = Val(sValue)

                                    Case "forwardrepeat"
                                        Rec.ForwardRepeat = Val(sValue)

                                    Case "prepagealerttone"
                                        Rec.PrePageAlertTone = StringToBool(sValue)

                                    Case "interpagedelay"
                                        Rec.InterPageDelay = Val(sValue)

                                    Case "dtmfsignaling"
                                        Rec.DTMFSignaling = StringToBool(sValue)

                                    Case "dtmfdigits"
                                        Rec.DTMFDigits = Val(sValue)

                                    Case "delayafterdtmf"
                                        Rec.DelayAfterDTMF = Val(sValue)

                                    Case "potspriority"
                                        Rec.PotsPriority = Val(sValue)

                                    Case "ifmode"
                                        Rec.IFMode = Val(sValue)

                                    Case "fxooutcidwait"
                                        Rec.FXOOutCIDWait = StringToBool(sValue)

                                    Case "fxorpdest"
                                        Rec.FXORPDest = Val(sValue)

                                    Case "fxsrpdest"
                                        Rec.FXSRPDest = Val(sValue)

                                    ' The file key "fxoautodestination" fills the FXOAutoDest
                                    ' field.
                                    Case "fxoautodestination"
                                        Rec.FXOAutoDest = sValue

                                    Case "fxsringtimeout"
                                        Rec.FXSRingTimeout = Val(sValue)

                                    Case "fxoouthookdelay"
                                        Rec.FXOOutHookDelay = Val(sValue)

                                    Case "dialtonetype"
                                        Rec.DialToneType = Val(sValue)

                                    Case "fxooutrecvol"
                                        Rec.FXOOutRecVol = Val(sValue)

                                    Case "fxooutxmtvol"
                                        Rec.FXOOutXmtVol = Val(sValue)

                                    Case "autodtmf"
                                        ' AutoDTMF is kept as the raw string and is not converted
                                        ' to a number.
                                        Rec.AutoDTMF = sValue
                                End Select
                            End If
                        End If
                    End If
                End While
            End If

            Return Ret
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Rec keeps whatever fields were set before the exception, so a False result can still
            ' come with a partly filled record.
            Return False
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True whether or not the file exists; a missing file is signalled only by Rec being
    ''' Nothing, so callers must test Rec.
    ''' </summary>
    Private Function ReadMultiWebInterface(ByRef ReadVals As clsReadVals, ByRef Rec As VoipDataAccess.DataItems.dbWebInterface) As Boolean
        Dim sr As IO.StreamReader = Nothing
        Dim sKey As String
        Dim sValue As String
        Dim Buf As String
        Dim FileName As String
        Dim fPos As Integer
        Dim Ret As Boolean

        Try
            Ret = True

            ' Cleared first so the caller can rely on Nothing meaning that no file was read.
            Rec = Nothing
            FileName = DataFiles.GetFileName(DeviceEnums.VoipFiles.WebInterface)

            FileName = GetFullPath(ReadVals, FileName)
            If IO.File.Exists(FileName) Then
                ' The record is created before the file is opened, so if OpenText throws, Rec is
                ' non-Nothing but holds only defaults, and the result is False.
                Rec = New dbWebInterface()
                InitDefaults(Rec)
                Rec.MacNum = ReadVals.MacNum

                sr = IO.File.OpenText(FileName)
                While sr.Peek <> -1
                    sKey = "" : sValue = ""

                    Buf = sr.ReadLine
                    If Not String.IsNullOrWhiteSpace(Buf) Then
                        fPos = InStr(Buf, "=")

                        If fPos > 1 Then        'ignore lines with equal in the first place
                            sKey = LCase(Mid(Buf, 1, fPos - 1))

                            If fPos < Buf.Length Then
                                sValue = Trim(Mid(Buf, fPos + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(sValue) Then
                                Select Case sKey
                                    Case "webenabled"
                                        Rec.WebEnabled = StringToBool(sValue)

                                    Case "weblogindur"
                                        Rec.WebLoginDur = Val(sValue)

                                    Case "webusername"
                                        Rec.WebUserName = sValue

                                    Case "webpassword"
                                        ' Stored as read, with no DataHelper call, unlike the MQTT
                                        ' password; the hash and certificate values are also
                                        ' copied verbatim.
                                        Rec.WebPassword = sValue

                                    Case "webpasshash"
                                        Rec.WebPassHash = sValue

                                    Case "https"
                                        Rec.HttpsFlag = StringToBool(sValue)

                                    Case "httpsonly"
                                        Rec.HttpsOnly = StringToBool(sValue)

                                    Case "httpscert"
                                        Rec.HttpsCert = sValue
                                End Select
                            End If
                        End If
                    End If
                End While
            End If

            Return Ret
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs on success, on a missing file and after an exception alike, so the file handle
            ' is released on every path.
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function
#End Region
End Class
