Option Strict On
Option Explicit On
Option Infer Off


Imports ICSharpCode.SharpZipLib.Tar
Imports System.Text
Imports System.IO
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo


Partial Friend Class clsFileWriter

    Public Property WindowsPlatform As Boolean = False

    Public Sub New()
        Try
            Me.WindowsPlatform = False
        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
        End Try
    End Sub

    Public Sub New(WinPlatform As Boolean)
        Try
            Me.WindowsPlatform = WinPlatform
        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
        End Try
    End Sub


    Public Function ClearDNSFromNetworkFile(FileName As String) As Boolean

        Dim blnResult As Boolean
        ' The keys are kept and only their values are emptied. The match is case-sensitive and
        ' must be at the start of the line, so "DNS1=" or " dns1=" is copied unchanged.
        Const dns1 As String = "dns1="
        Const dns2 As String = "dns2="
        Dim strTempFile As String = ""
        Dim inputList As StreamReader = Nothing
        Dim outputList As StreamWriter = Nothing
        Dim line As String

        Try
            blnResult = False

            'Check the filename
            If FileName.Length > 0 AndAlso File.Exists(FileName) Then

                'Open the temp file
                strTempFile = Path.GetTempFileName()
                If strTempFile.Length > 0 Then

                    'Create the output file
                    outputList = CreateTextFile(strTempFile)

                    'Open the input file
                    inputList = File.OpenText(FileName)

                    'Process each input line
                    While inputList.Peek() <> -1
                        line = inputList.ReadLine()

                        If line.StartsWith(dns1) Then
                            outputList.WriteLine(dns1)
                        ElseIf line.StartsWith(dns2) Then
                            outputList.WriteLine(dns2)
                        Else
                            outputList.WriteLine(line)
                        End If

                    End While

                    ' The reader is closed before the copy so the original file is not held open
                    ' while it is overwritten.
                    inputList.Close()
                    inputList = Nothing

                    'Flush the output
                    outputList.Flush()
                    outputList.Close()
                    outputList = Nothing

                    'Copy over the existing file
                    If FileControl.CopyFile(strTempFile, FileName) Then
                        blnResult = True
                    End If
                End If
            End If

            Return blnResult

        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
            Return blnResult

        Finally
            If outputList IsNot Nothing Then
                outputList.Close()
                outputList = Nothing
            End If

            If inputList IsNot Nothing Then
                inputList.Close()
                inputList = Nothing
            End If

            ' The temp file is removed on every path, including after a successful copy.
            FileControl.RemoveFile(strTempFile)
        End Try

    End Function

    ''' <summary>
    ''' Export the DIP information for all devices, to a CSV file.
    ''' </summary>
    ''' <param name="FileName">The filename to be used.</param>
    ''' <returns>Returns True if Success.</returns>
    Public Function ExportToCSVFile(FileName As String) As Boolean

        Dim outputList As StreamWriter = Nothing
        Dim sbString As StringBuilder
        Dim blnResult As Boolean

        'Array for list of boxes
        Dim arrBoxes As List(Of dbBox) = Nothing

        'Array for list of dev types
        Dim arrDevTypes As Dictionary(Of Integer, dbDevType) = Nothing

        'Array for list of failover entries
        Dim arrFailover As Dictionary(Of String, dbFailover) = Nothing
        Dim intPos As Integer
        Dim intDevID As Integer
        Dim strMacNum As String
        Dim strDevName As String
        Dim intRevision As Integer
        Dim strRevision As String() = Nothing
        Dim FailRec As dbFailover

        Try
            'Initialize
            blnResult = True

            'Make sure a filename was provided
            If Len(FileName) = 0 Then
                blnResult = False

            ElseIf Not dbAccess.Boxes_GetAll(arrBoxes, New BoxConditions()) Then
                blnResult = False

            ElseIf Not dbAccess.DevTypes_GetAll(arrDevTypes) Then
                blnResult = False

            ElseIf Not dbAccess.Failover_GetAll(arrFailover) Then
                blnResult = False

            Else
                'Create the output file
                outputList = CreateTextFile(FileName)

                'Create a string builder for the output strings
                sbString = New StringBuilder(200)

                'Add the header
                outputList.WriteLine("MacNum,BoxName,IPAddress,TypeID,TypeDesc,Channels,Inputs,Relays," &
                                     "RevMajor,RevMinor,RevBuild,PlatformTag,PlatformRev,FailoverPrimary,FailoverVirtualIP,FailoverPeerIP")


                'Check for boxes
                If arrBoxes.Count > 0 Then

                    'Add the data
                    For intPos = 0 To arrBoxes.Count - 1
                        strDevName = ""
                        strMacNum = arrBoxes(intPos).MacNum
                        intDevID = arrBoxes(intPos).DevType
                        intRevision = arrBoxes(intPos).SoftwareBuild

                        ' If the device type is not in the table, the type description column is
                        ' left empty. Otherwise the description is adjusted for the box's one-way
                        ' flag.
                        If arrDevTypes.ContainsKey(intDevID) Then
                            strDevName = arrDevTypes(intDevID).Description
                            strDevName = DEVINFO.BuildDevTypeDesc(strDevName, intDevID, arrBoxes(intPos).OneWayFlag)
                        End If

                        'If no software build and use startup rev, load from startup rev
                        If intRevision = 0 AndAlso DEVINFO(intDevID).StartupRevType = StartupRevTypes.RevIsSoftware _
                                AndAlso Len(arrBoxes(intPos).StartupRev) > 0 Then

                            strRevision = Split(arrBoxes(intPos).StartupRev, ".")

                            If strRevision.Length >= 3 Then
                                intRevision = CInt(Val(strRevision(2)))
                            End If
                        End If

                        sbString.Clear()
                        sbString.Append(strMacNum)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).BoxName)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).IPAddr)
                        sbString.Append(",")
                        sbString.Append(intDevID)
                        sbString.Append(",")
                        sbString.Append(strDevName)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).Channels)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).Inputs)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).Relays)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).SoftwareMajor)
                        sbString.Append(",")
                        sbString.Append(arrBoxes(intPos).SoftwareMinor)
                        sbString.Append(",")
                        sbString.Append(intRevision)
                        sbString.Append(",")
                        sbString.Append(DeviceInfo.TranslatePlatform(arrBoxes(intPos).PlatformTag))
                        sbString.Append(",")
                        sbString.Append(DeviceInfo.TranslatePlatform(arrBoxes(intPos).PlatformRev))

                        'Get failover info
                        If Not arrFailover.ContainsKey(strMacNum) Then
                            'No failover info
                            sbString.Append(",,,")
                        Else
                            FailRec = arrFailover(strMacNum)
                            sbString.Append(",")
                            ' Primary is written as "1" or "0" rather than as a Boolean text.
                            If FailRec.IsPrimary Then
                                sbString.Append("1")
                            Else
                                sbString.Append("0")
                            End If
                            sbString.Append(",")
                            sbString.Append(FailRec.VirtualIP)
                            sbString.Append(",")
                            sbString.Append(FailRec.PeerIP)
                        End If

                        outputList.WriteLine(sbString.ToString())
                    Next

                End If

                'Flush the output
                outputList.Flush()
                outputList.Close()
                outputList = Nothing
            End If

            ' An empty box list still produces a file containing only the header and returns True.
            Return blnResult

        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
            ' An exception can leave a partly written file. Finally only closes it.
            Return False

        Finally

            If outputList IsNot Nothing Then
                outputList.Close()
                outputList = Nothing
            End If

        End Try

    End Function

    Public Function GetLastUpdateName() As String
        Return System.Net.Dns.GetHostName()
    End Function

    Public Function GetLastUpdateTime() As String
        ' The escaped "/" and ":" are written literally instead of as the culture's separators.
        ' The result is always a two-digit month and day, a four-digit year and 24-hour local
        ' time.
        Return String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", Now)
    End Function

    Public Function WriteScanDataFile(BoxRec As dbBox, FilePath As String) As Boolean

        Dim strFileName As String
        Dim blnResult As Boolean
        Dim strTempFile As String = ""

        Try
            blnResult = False

            'Get the complete file name and path
            strFileName = FilePath & DataFiles.GetFileName(VoipFiles.ScanData)

            'Check if the box was found
            If BoxRec IsNot Nothing Then

                'Open the temp file
                strTempFile = Path.GetTempFileName()
                If strTempFile.Length > 0 Then

                    'Write the scan info to the temp file
                    If WriteScanInfoToFile(BoxRec, strTempFile) Then

                        'Copy over the new file
                        If FileControl.CopyFile(strTempFile, strFileName) Then
                            blnResult = True
                        End If
                    End If
                End If
            End If

            Return blnResult

        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
            Return blnResult

        Finally
            FileControl.RemoveFile(strTempFile)
        End Try

    End Function

#Region "Create Files"

    Public Function WriteAllFiles(MacNum As String, FilePath As String) As WriteFilesResult

        ' Writes the files for a normal save: not for an update, and with no tool data.
        Return WriteAllFiles(MacNum, FilePath, False, Nothing)

    End Function

    ''' <summary>
    ''' Write all the data files for a device.
    ''' </summary>
    ''' <param name="MacNum">The MacNum for the device.</param>
    ''' <param name="FilePath">The data file path.</param>
    ''' <returns>Returns a WriteFilesResult object.</returns>
    Public Function WriteAllFiles(MacNum As String, FilePath As String, ForUpdate As Boolean,
                                  ToolData As dbToolData) As WriteFilesResult

        Dim intDevType As Integer
        Dim intSerialPorts As Integer
        Dim intChannels As Integer
        Dim ver As Version
        Dim blnError As Boolean
        Dim blnBadSuggest As Boolean
        Dim enmInputStyle As InputStyles
        Dim enmRelayStyle As RelayStyles
        Dim BoxRec As dbBox = Nothing
        Dim blnUseSecurity As Boolean
        Dim FeatureRec As FeatureSet = Nothing
        Dim GroupList As HashSet(Of String) = Nothing
        Dim ScopeSet As HashSet(Of Integer) = Nothing
        Dim result As WriteFilesResult = New WriteFilesResult

        Try
            ' Every writer below is attempted even after an earlier one fails. blnError only
            ' collects failures, so a single bad file does not stop the remaining files from being
            ' written.
            blnError = False
            blnUseSecurity = False

            'Get the board information
            If Not dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
                ' If the box record is missing, no files are written and Result is False.
                blnError = True
            Else

                'Get info we will need
                intDevType = CInt(BoxRec.DevType)
                intSerialPorts = CInt(BoxRec.SerialPorts)
                intChannels = CInt(BoxRec.Channels)
                ver = BoxRec.GetVersion()

                'Get the supported features
                If Not dbAccess.Features_GetDeviceSet(FeatureRec, MacNum, Nothing, False) Then
                    ' A feature-set failure still lets the security check run, but blnError then
                    ' stops all file writing.
                    blnError = True
                End If

                'Check if the device has security
                If DEVINFO(intDevType).HasSecurity(FeatureRec, ver) Then
                    'Get the security state
                    If Not dbAccess.SecureSystem_GetUseSecurity(blnUseSecurity) Then
                        blnError = True
                    End If
                End If

                If Not blnError Then

                    'Write the Recovery Data file
                    If Not WriteRecoveryDataFile(MacNum, FilePath) Then
                        blnError = True
                    End If

                    'Write the ToolData file
                    If Not WriteToolData(MacNum, FilePath, intDevType, FeatureRec, ver, ForUpdate,
                                         blnUseSecurity, ToolData) Then
                        ' ToolData is copied into the result only when its file was written.
                        ' Otherwise the result keeps its default ToolData.
                        blnError = True
                    Else
                        'Success, save and include in the tar file
                        result.ToolData = ToolData
                    End If

                    'Check for Admn Mode properties
                    If DEVINFO(intDevType).PropType = PropTypes.Admin Then
                        If Not WriteAdminProps(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Check for Clock GW properties
                    If DEVINFO(intDevType).PropType = PropTypes.ClockGW Then
                        If Not WriteClockGW(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Check for RCA properties
                    If DEVINFO(intDevType).PropType = PropTypes.RCA Then
                        If Not WriteRCAProps(MacNum, FilePath, intDevType, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save Settings Data
                    If DEVINFO(intDevType).PropType = PropTypes.UPI Then
                        If Not WriteUPIProps(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Check for serial card files
                    If DEVINFO(intDevType).HasSerialCards Then

                        'Save the serial cards file
                        If Not WriteSerialCards(MacNum, FilePath) Then
                            blnError = True
                        End If

                        'Save the serial channels file
                        If Not WriteSerialChannels(MacNum, FilePath) Then
                            blnError = True
                        End If

                        'Save the serial inputs file
                        If Not WriteSerialInputs(MacNum, FilePath, intDevType, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save System Data
                    If Not WriteSystemData(MacNum, FilePath, intDevType, FeatureRec, ver, blnUseSecurity) Then
                        blnError = True
                    End If

                    'Write scope defs
                    If DEVINFO(intDevType).ScopeDefs.HasFeature(ver) Then
                        ' WriteScopeDefs fills ScopeSet before WriteGroups reads it. If a device
                        ' has no scope defs, ScopeSet stays Nothing when it reaches WriteGroups.
                        If Not WriteScopeDefs(MacNum, FilePath, ScopeSet) Then
                            blnError = True
                        End If
                    End If

                    'Save Group Cache
                    If DEVINFO(intDevType).HasGroupCache Then
                        ' WriteGroups fills GroupList, which many later writers take. This step
                        ' must stay ahead of them. When there is no group cache, they all receive
                        ' Nothing.
                        If Not WriteGroups(MacNum, FilePath, intDevType, ver, ScopeSet, GroupList) Then
                            blnError = True

                        ElseIf GroupList IsNot Nothing Then
                            'Success, do we have the default group?
                            If GroupList.Contains("999") Then
                                result.HasDefaultGroup = True
                            End If
                        End If
                    End If

                    'Check for hybrid props rec
                    If DEVINFO(intDevType).UseHybridPropsRec Then
                        If Not WriteHybridProps(MacNum, FilePath, GroupList) Then
                            blnError = True
                        End If
                    End If

                    'Check for the optional outputs file, non VIPs use the Interface Modes that are used by VIPs
                    If Not DEVINFO(intDevType).HasSerialCards And Not DEVINFO(intDevType).Use848Values Then
                        If DEVINFO(intDevType).UseSchedInfo Then
                            If Not WriteSchedInfo(MacNum, FilePath) Then
                                blnError = True
                            End If
                        Else
                            'Save the channel interface modes
                            If Not WriteChannels(MacNum, FilePath, intDevType, FeatureRec, ver, blnUseSecurity) Then
                                blnError = True
                            End If
                        End If
                    End If

                    'Save the inputs file
                    If DEVINFO(intDevType).ComboInputConfig.HasFeature(FeatureRec, ver) Then
                        'Hybrid mode input cards with combo input cards
                        If Not WriteComboInputs(MacNum, FilePath, intDevType, FeatureRec, ver,
                                             BoxRec.Channels, BoxRec.InputChannels, BoxRec.Inputs) Then
                            blnError = True
                        End If
                    ElseIf DEVINFO(intDevType).InputState <> InputStates.InputsHide Then
                        enmInputStyle = DEVINFO(intDevType).InputStyle
                        If enmInputStyle = InputStyles.Standard Then
                            If Not WriteStndInputs(MacNum, FilePath, intDevType, FeatureRec,
                                                ver, BoxRec.InputChannels, BoxRec.Inputs, GroupList) Then
                                blnError = True
                            End If

                        ElseIf DeviceInfo.IsHybridInput(enmInputStyle) Then
                            If Not WriteHybridInputs(MacNum, FilePath, intDevType, FeatureRec,
                                                  ver, enmInputStyle, GroupList) Then
                                blnError = True
                            End If
                        End If
                    End If

                    'Save the outputs file
                    enmRelayStyle = DEVINFO(intDevType).RelayStyle
                    ' Relay styles that are neither traditional nor hybrid write no outputs file.
                    If enmRelayStyle = RelayStyles.Standard Then
                        If Not WriteStndRelays(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If

                    ElseIf DeviceInfo.IsHybridRelay(enmRelayStyle) Then
                        If Not WriteHybridRelays(MacNum, FilePath, intDevType, ver) Then
                            blnError = True
                        End If
                    End If

                    'Write aux inputs
                    If Not WriteAuxInputs(MacNum, FilePath) Then
                        blnError = True
                    End If

                    'Write custom relays
                    If Not WriteVirtRelays(MacNum, FilePath) Then
                        blnError = True
                    End If

                    'Save the flasher file
                    If Not WriteFlashers(MacNum, FilePath, intDevType, FeatureRec, ver, GroupList) Then
                        blnError = True
                    End If

                    'Check if LED control
                    If DEVINFO(intDevType).LedCtrl.HasFeature(ver) Then
                        If Not WriteLedCtrl(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save the network file
                    If Not WriteNetwork(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                        blnError = True
                    End If

                    'Save the VoIP Informa Cast
                    If DEVINFO(intDevType).IC_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteInformaCast(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save the VoIP Synapps settings
                    If DEVINFO(intDevType).SynApps_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteSynApps(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Codes used file
                    If DEVINFO(intDevType).HasUsedCache Then
                        If Not WriteUsedCodes(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save the static cache file
                    If DEVINFO(intDevType).HasStaticCache Then
                        ' blnBadSuggest is shared by the static cache, code list, lockdown,
                        ' excluded super group, group member, box list and SIP address writers. It
                        ' is checked right after each one, and any True sets FirmSuggest, which
                        ' nothing here clears.
                        If Not WriteStaticCache(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest a firmware upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Save CID rings
                    If DEVINFO(intDevType).HasCIDRinging Then
                        If Not WriteCIDRinging(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save the Code Translation File
                    If DEVINFO(intDevType).CodeTranslation.HasFeature(FeatureRec, ver) Then
                        If Not WriteCodeTrans(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save the comments file
                    If Not WriteComments(MacNum, FilePath) Then
                        blnError = True
                    End If

                    'Save the control groups file
                    If DEVINFO(intDevType).HasControlGroups Then
                        If Not WriteControlGroups(MacNum, FilePath, intDevType) Then
                            blnError = True
                        End If
                    End If

                    'Save Property Settings for 848
                    If DEVINFO(intDevType).Use848Values Then
                        ' An 848 device always gets both its property file and the advanced
                        ' network file.
                        If Not Write848File(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save Property Settings for 848 Advanced Network
                    If DEVINFO(intDevType).Use848Values Then
                        If Not WriteAdvNetwork(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save SIP channels
                    If DEVINFO(intDevType).SIPLevel <> SIPLevels.None Then
                        If Not WriteSIPChannels(MacNum, FilePath, intDevType, FeatureRec, ver, GroupList) Then
                            blnError = True
                        End If
                    End If

                    'Write group DTMF
                    If DEVINFO(intDevType).HasGroupAutoDTMF(FeatureRec, ver) Then
                        If Not WriteGroupDTMF(MacNum, FilePath, GroupList, False) Then
                            blnError = True
                        End If
                    End If

                    'Write group SIP
                    If DEVINFO(intDevType).HasGroupAutoSIP(FeatureRec, ver) Then
                        ' The same writer handles both group lists. The last argument selects the
                        ' SIP list instead of the DTMF list.
                        If Not WriteGroupDTMF(MacNum, FilePath, GroupList, True) Then
                            blnError = True
                        End If
                    End If

                    'Write Codelist
                    If DEVINFO(intDevType).CodeList.HasFeature(FeatureRec, ver) Then
                        If Not WriteCodeList(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Write Lockdown List
                    If DEVINFO(intDevType).LockdownList.HasFeature(FeatureRec, ver) Then
                        If Not WriteLockdownList(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Write Excluded Super Group List
                    If DEVINFO(intDevType).ExtSuperList.HasFeature(FeatureRec, ver) Then
                        If Not WriteExtSuperList(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Write default Group Member List
                    If DEVINFO(intDevType).GroupMemList.HasFeature(ver) Then
                        If Not WriteGroupMemList(MacNum, FilePath, intDevType, ver, GroupList, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Write WatchDog Box List
                    If DEVINFO(intDevType).BoxList.HasFeature(ver) Then
                        If Not WriteBoxList(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Save Nortel Data
                    If DEVINFO(intDevType).HasNortel Then
                        If Not WriteNortel(MacNum, FilePath, intDevType) Then
                            blnError = True
                        End If

                        If Not WriteNortelMaps(MacNum, FilePath, GroupList) Then
                            blnError = True
                        End If
                    End If

                    'Write SIP Trunk File
                    If DEVINFO(intDevType).SIPModeTrunk.HasFeature(FeatureRec, ver) Then
                        If Not WriteSIPTrunk(MacNum, FilePath, intDevType, FeatureRec, ver, GroupList) Then
                            blnError = True
                        End If
                    End If

                    'Write SIP Address List
                    If DEVINFO(intDevType).SIPAddressList.HasFeature(ver) Then
                        If Not WriteSIPAddressList(MacNum, FilePath, intDevType, ver, blnBadSuggest) Then
                            blnError = True
                        End If

                        'Check if we need to suggest for an upgrade
                        If blnBadSuggest Then
                            result.FirmSuggest = True
                        End If
                    End If

                    'Save Router Input data
                    If DEVINFO(intDevType).RouterVals Then
                        If Not WriteRouterInputs(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Router Output data
                    If DEVINFO(intDevType).RouterVals Then
                        If Not WriteRouterOutputs(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Video Configuration
                    If DEVINFO(intDevType).HasVideo Then
                        If Not WriteVideoConfig(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Serial Props
                    If DEVINFO(intDevType).HasSerialProps Then
                        ' Serial props are written only when the box reports at least one serial
                        ' port.
                        If intSerialPorts > 0 Then
                            If Not WriteSerialProps(MacNum, FilePath, intSerialPorts) Then
                                blnError = True
                            End If
                        End If
                    End If

                    'Save strobe
                    If DEVINFO(intDevType).HasStrobeProps Then
                        If Not WriteStrobe(MacNum, FilePath, intDevType, FeatureRec, ver, GroupList) Then
                            blnError = True
                        End If
                    End If

                    'Save the Polycom File
                    If DEVINFO(intDevType).Polycom.HasFeature(FeatureRec, ver) Then
                        If Not WritePolycom(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save the Cistera File
                    If DEVINFO(intDevType).HasCistera(ver, intChannels) Then
                        If Not WriteCistera(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Clock Settings
                    If DEVINFO(intDevType).ClockInfo Then
                        If Not WriteClockInfo(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Sign Setting
                    If DEVINFO(intDevType).Sign_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteSignDisplay(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save Sign Countdown Setting
                    If DEVINFO(intDevType).SignCD_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteCountdown(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save SNMP Setting
                    If DEVINFO(intDevType).SNMP_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteSNMP(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Threat Level
                    If Not WriteThreatLevels(MacNum, FilePath, intDevType, FeatureRec, ver, GroupList) Then
                        blnError = True
                    End If

                    'Save MQTT Setting
                    If DEVINFO(intDevType).MQTT_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteMQTT(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Dev Super
                    If DEVINFO(intDevType).DevSuper_Main.HasFeature(FeatureRec, ver) Then
                        If Not WriteDevSuper(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Relay Schedule Info
                    If DEVINFO(intDevType).RelaySchedule.HasFeature(FeatureRec, ver) Then
                        If Not WriteRelaySchedule(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                            blnError = True
                        End If
                    End If

                    'Save VoIP Phone Data
                    If DEVINFO(intDevType).AllowVPH(FeatureRec, ver) Then
                        If Not WriteVoipPhone(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save SIP Intercom Forward Data
                    If DEVINFO(intDevType).SIPIntercomFwd.HasFeature(FeatureRec, ver) Then
                        If Not WriteSIPIntercom(MacNum, FilePath) Then
                            blnError = True
                        End If
                    End If

                    'Save Web Interface Data
                    If Not WriteWebInterface(MacNum, FilePath, intDevType, FeatureRec, ver) Then
                        blnError = True
                    End If

                    'Save SAC File
                    If Not WriteSacFile(MacNum, FilePath, intDevType, ForUpdate) Then
                        blnError = True
                    End If

                End If
            End If

            ' Result is True only if every attempted writer succeeded.
            result.Result = Not blnError

            Return result

        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())
            ' On an exception, the result is returned with whatever fields had already been set.
            Return result

        End Try

    End Function

    ''' <summary>
    ''' Write device CSR generation file.
    ''' </summary>
    ''' <param name="FileName">The data file name.</param>
    ''' <param name="CSRInfo">The csr generation values.</param>
    ''' <returns>Returns True if successful.</returns>
    Public Function WriteCSRGenFile(FileName As String, CSRInfo As dbCSRInfo) As Boolean

        Dim blnGoodResult As Boolean

        Try
            ' A blank file name returns False. A Nothing CSRInfo throws, which the Catch turns
            ' into False.
            If Not String.IsNullOrWhiteSpace(FileName) Then

                'Create the output file
                Using outputList As StreamWriter = CreateTextFile(FileName)

                    'Write the details
                    outputList.WriteLine("CN=" & CSRInfo.CommonName)
                    outputList.WriteLine("O=" & CSRInfo.OrgName)
                    outputList.WriteLine("OU=" & CSRInfo.OrgUnit)
                    outputList.WriteLine("L=" & CSRInfo.City)
                    outputList.WriteLine("ST=" & CSRInfo.State)
                    outputList.WriteLine("C=" & CSRInfo.Country)
                    outputList.WriteLine("SAN=" & CSRInfo.SubAltNames)

                    'Flush the output
                    outputList.Flush()
                    ' Close is called here and the Using block disposes the writer again when it
                    ' ends. blnGoodResult is set only after all lines have been written.
                    outputList.Close()
                    blnGoodResult = True

                End Using

            End If

        Catch exErr As Exception
            Trace.WriteLine(exErr.ToString())

        End Try

        Return blnGoodResult

    End Function

    ''' <summary>
    ''' Write all the data files for a device into a tar file.
    ''' </summary>
    ''' <param name="MacNum">The MacNum for the device.</param>
    ''' <param name="FilePath">The data file path.</param>
    ''' <returns>Returns a WriteFilesResult object.</returns>
    Public Function WriteDataTarFile(MacNum As String, FilePath As String, ForUpdate As Boolean,
                                     TarRootDir As String, TarFileName As String, TarUserName As String,
                                     ToolData As dbToolData) As WriteFilesResult

        Dim blnGoodResult As Boolean
        Dim blnVarsSet As Boolean
        Dim strTar As String
        Dim strTemp As String
        Dim intPos As Integer
        Dim strTempRoot As String = ""
        Dim strTempFiles As String = ""
        Dim result As WriteFilesResult
        Dim outputFiles As WriteFilesResult = New WriteFilesResult

        Try
            blnGoodResult = True

            'Check the root path
            If blnGoodResult Then
                ' The data path must be an absolute, existing folder, because the temporary tree
                ' is built beneath it and later deleted.
                If String.IsNullOrWhiteSpace(FilePath) Then
                    blnGoodResult = False
                ElseIf Not Path.IsPathRooted(FilePath) Then
                    blnGoodResult = False
                ElseIf Not Directory.Exists(FilePath) Then
                    blnGoodResult = False
                End If
            End If

            'Check the tar info
            If blnGoodResult Then
                ' TarFileName must be absolute so the folder check against the temporary tree
                ' compares like with like.
                If String.IsNullOrWhiteSpace(TarRootDir) Or String.IsNullOrWhiteSpace(TarFileName) Then
                    blnGoodResult = False
                ElseIf Not Path.IsPathRooted(TarFileName) Then
                    blnGoodResult = False
                ElseIf Not FileControl.RemoveFile(TarFileName) Then
                    blnGoodResult = False
                End If
            End If

            'Get the zip root directory
            If blnGoodResult Then

                TarRootDir = Trim(TarRootDir)
                ' The root must start with "/" and contain something after it, so "/" alone is
                ' rejected.
                If Not TarRootDir.StartsWith("/") Or TarRootDir.Length <= 1 Then
                    blnGoodResult = False
                Else
                    'Left trim leading "/" is first letter
                    strTar = Mid(TarRootDir, 2)

                    'Check for invalid characters
                    Dim regEx As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\A[a-zA-Z0-9/]+\z")
                    ' Only letters, digits and "/" are allowed after the first slash. A second
                    ' leading slash, as in "//data", is rejected so that Path.Combine never sees a
                    ' rooted piece.
                    If Not regEx.Match(strTar).Success Or strTar.StartsWith("/") Then
                        blnGoodResult = False
                    Else

                        'Change to windows
                        strTar = strTar.Replace("/", "\")

                        'Check if a subdiretory was specified
                        intPos = InStr(strTar, "\")

                        ' Take "/data/vip" as an example. strTar is "data\vip" and intPos is 5, so
                        ' the Else branch gives strTemp "data\", strTempRoot FilePath\data\ and
                        ' strTempFiles FilePath\data\vip. For "/data" intPos is 0, and for
                        ' "/data/" intPos equals the length, so in both cases the root and the
                        ' files folder are the same.
                        If intPos = 0 Or intPos = strTar.Length Then
                            'There is no Subdirectory spacified or the directory has an ending slash
                            strTempRoot = IO.Path.Combine(FilePath, strTar)
                            strTempFiles = strTempRoot

                        Else
                            'A Subdirectory was specified (and assume its not the ending slash)
                            'Get the first direcotry
                            strTemp = Mid(strTar, 1, intPos)

                            'Build temp root directory, and check for FIP temp files in root
                            strTempRoot = IO.Path.Combine(FilePath, strTemp)
                            strTempFiles = IO.Path.Combine(FilePath, strTar)

                        End If

                        'Use back slash
                        strTempRoot = FileControl.FixPath(strTempRoot)
                        strTempFiles = FileControl.FixPath(strTempFiles)

                        'Check if the tar file is in the tar source direcotyr
                        If FileControl.FixPath(Path.GetDirectoryName(TarFileName)).StartsWith(strTempRoot, StringComparison.OrdinalIgnoreCase) Then
                            blnGoodResult = False

                        Else
                            'Remove the temp path
                            FileControl.RemoveFullPath(strTempRoot)

                            'Make sure the subdiretory does not exist
                            If Directory.Exists(strTempRoot) Then
                                blnGoodResult = False

                            'Create the path including the subdirectory
                            ElseIf FileControl.EnsurePathExists(strTempFiles) Then
                                ' blnVarsSet is set only once this call has created the tree. The
                                ' Finally block deletes strTempRoot only in that case, so a folder
                                ' this call never made is left alone.
                                blnVarsSet = True
                            Else
                                blnGoodResult = False
                            End If
                        End If

                    End If
                End If
            End If

            'Wrlte all the files, to subdirectory
            If blnGoodResult Then
                result = WriteAllFiles(MacNum, strTempFiles, ForUpdate, ToolData)
                If Not result.Result Then
                    blnGoodResult = False
                Else
                    'Success, save and reset the "Result" property to false
                    result.Result = False
                    outputFiles = result
                End If
            End If

            'Create the tar file
            If blnGoodResult Then
                ' The tar is built from strTempRoot, not strTempFiles. That keeps every level of
                ' TarRootDir in the entry names, so "/data/vip" produces entries under data/vip/.
                If Not CreateTarFile(TarFileName, strTempRoot, TarUserName) Then
                    blnGoodResult = False
                    ' A tar that failed part way is deleted, so no incomplete archive is left at
                    ' TarFileName.
                    FileControl.RemoveFile(TarFileName)
                End If
            End If

        Catch exErr As Exception
            blnGoodResult = False
            Trace.WriteLine(exErr.ToString())

        Finally
            ' This runs on every path, including exceptions, so the returned object always
            ' reflects the whole operation and not just WriteAllFiles.
            outputFiles.Result = blnGoodResult

            'Remove the files we created
            If blnVarsSet Then
                FileControl.RemoveFullPath(strTempRoot)
            End If

        End Try

        'Return results
        Return outputFiles

    End Function

    ''' <summary>
    ''' Adds a directory tree source to a tar file destination.
    ''' </summary>
    ''' <param name="archive">The tarArchive object.</param>
    ''' <param name="sourceDirectory">Path to the directory which will be placed into the tar archive.</param>
    ''' <param name="recurse">Whether to recurse through child directories, adding them to the archive. </param>
    ''' <returns>Returns True if successful.</returns>
    Private Function AddDirectoryFilesToTar(ByRef archive As TarArchive,
                                            sourceDirectory As String, recurse As Boolean) As Boolean

        Dim blnResult As Boolean

        Try
            blnResult = True

            'Write the files to the tar file
            For Each strFile As String In Directory.GetFiles(sourceDirectory)

                'Create an entry for the file and put it in the archive
                Dim entry As TarEntry = TarEntry.CreateEntryFromFile(strFile)

                'Add default permissions (needed because sometimes permissions are set to 000)
                entry.TarHeader.Mode = &H81A4        ' Permissions: -rw-r--r--

                'Write the file to the tar file
                archive.WriteEntry(entry, True)
            Next

            'Optionally, recurse through the sub directories
            If recurse Then
                For Each strDir As String In Directory.GetDirectories(sourceDirectory)
                    ' A failed subfolder marks the result False, but its siblings are still added.
                    ' An exception in this folder's own file loop stops the rest of this folder.
                    If Not AddDirectoryFilesToTar(archive, strDir, recurse) Then blnResult = False
                Next
            End If

        Catch exErr As Exception
            blnResult = False
            Trace.WriteLine(exErr.ToString())
        End Try

        Return blnResult

    End Function

    Private Function CreateTarFile(FileName As String, sourceDirectory As String, UserName As String) As Boolean

        Dim blnResult As Boolean
        Dim strRootName As String
        Dim intPos As Integer
        Dim strRelativePath As String
        Dim strRootPath As String
        Dim outStream As Stream = Nothing
        Dim archive As TarArchive = Nothing
        Dim intRecSize As Integer

        Try
            blnResult = True
            'Entry names are built from this path; "\" is a separator only where the system says so
            sourceDirectory = sourceDirectory.Replace("\"c, Path.DirectorySeparatorChar)

            'Remove the file if it exists
            If Not FileControl.RemoveFile(FileName) Then
                blnResult = False

                'Make sure the source directory exists
            ElseIf Not Directory.Exists(sourceDirectory) Then
                blnResult = False

            Else
                'Get the path component to use as the zips' root path
                strRootName = TarEntry.CreateEntryFromFile(sourceDirectory).Name
                ' The entry name is the tar-style form of the directory path. With the trailing
                ' "/" trimmed, a name of "work/data" gives intPos 5, strRelativePath "/data" and
                ' strRootPath "work". RootPath then strips "work" from every entry name.
                strRootName = strRootName.TrimEnd("/"c)
                intPos = InStrRev(strRootName, "/", , vbBinaryCompare)

                'Check if we need to track a root path
                'If the first char is "/" it doesn't need a parent path (and breaks the written file list
                If intPos > 1 Then
                    strRelativePath = Mid(strRootName, intPos)
                    strRootPath = Mid(strRootName, 1, intPos - 1)
                    strRootPath = strRootPath.TrimEnd("/"c)
                Else
                    strRelativePath = strRootName
                    strRootPath = Nothing
                End If

                'Reject a relative path with windows characters
                If strRelativePath.Contains(":") Or strRelativePath.Contains("\") Then
                    blnResult = False
                Else

                    Try
                        'Create the file
                        outStream = File.Create(FileName)
                        archive = TarArchive.CreateOutputTarArchive(outStream)
                        archive.RootPath = strRootPath
                        ' The record size is read while the archive is open, because EnsureTarEOF
                        ' needs it after the archive and stream are closed.
                        intRecSize = archive.RecordSize

                        'Set the user anme if one was given
                        If Not String.IsNullOrWhiteSpace(UserName) Then
                            ' The user ID and group ID are both 0, and the group name is set to
                            ' the same text as the user name. When UserName is blank, the archive
                            ' defaults are kept.
                            archive.SetUserInfo(0, UserName, 0, UserName)
                        End If

                        'Zip the data file(s)
                        If Not AddDirectoryFilesToTar(archive, sourceDirectory, True) Then
                            blnResult = False
                        End If

                    Catch exErr As Exception
                        blnResult = False
                        Trace.WriteLine(exErr.ToString())

                    Finally

                        'Close the file
                        If archive IsNot Nothing Then
                            ' The archive is closed before its stream so that its final records
                            ' are written to the file before the stream is released.
                            archive.Close()
                            archive.Dispose()
                            archive = Nothing
                        End If
                        If outStream IsNot Nothing Then
                            outStream.Close()
                            outStream.Dispose()
                            outStream = Nothing
                        End If
                    End Try

                    'Ensure the file EOF is setup correctly
                    If blnResult Then
                        ' This runs only after both the archive and the stream are closed, so it
                        ' works on the complete file on disk.
                        If Not EnsureTarEOF(FileName, intRecSize) Then blnResult = False
                    End If

                End If
            End If

        Catch exErr As Exception

            blnResult = False
            Trace.WriteLine(exErr.ToString())
        End Try

        'Return results
        Return blnResult

    End Function

#End Region

End Class
