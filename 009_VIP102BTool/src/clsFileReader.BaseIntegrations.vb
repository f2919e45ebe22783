Option Explicit On
Option Strict On

Imports VIP102BTool.clsGlobalDataFunctions
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems

Imports ICSharpCode.SharpZipLib.Zip
Imports VoipDataAccess

Partial Friend Class clsFileReader

#Region "Read Nortel Databases"

    ''' <summary>
    ''' Reads the Nortel files for the device. Devices without Nortel support return True unread.
    ''' With ChangeDB False the records are read but not saved.
    ''' </summary>
    Private Function ReadBaseNortel(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseNortel"

        Dim FirstCheck As Boolean
        Dim OK As Boolean

        Dim DevType As Integer
        Dim MacNum As String = ""

        Dim NortelPropsCfg As dbNortelProps = Nothing
        Dim NortelPropsDefs As dbNortelProps = Nothing
        Dim NortelCfg As List(Of dbNortel) = Nothing

        Try
            OK = True
            ' ReadVals is passed by reference, so the flag is cleared first. Otherwise a value set
            ' before this call would be reported for this reader.
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                DevType = .DevType
                MacNum = .MacNum
            End With 'ReadVals

            If DEVINFO(DevType).HasNortel = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly Then
                ' Only the props record is checked. A device with Nortel but without NortelProps
                ' reads nothing in missing-only mode.
                If DEVINFO(DevType).HasNortelProps Then
                    'Does NortelProps db exists?
                    If dbAccess.NortelProps_GetItem(MacNum, NortelPropsCfg) = False Then
                        ' A failed lookup is treated like a missing record, so the files are read
                        ' again.
                        FirstCheck = True       'error!
                    Else
                        'Does record exists?
                        If NortelPropsCfg Is Nothing = True Then
                            FirstCheck = True   'no db entry, read file
                        End If
                    End If
                End If
            Else
                'Read it- we're readin all files
                FirstCheck = True
            End If

            '--- ReadMulti...Routines will exit in either the filchecker dogs present case, or check
            '    to see if files exists.  If missing file, depends on type of file, either
            '    throw an error (missing file not allowed) or it return OK but
            '    return Nothing versus the DB Type. 
            '    (Some missing file are valid, i.e. OnHookMinDuration could be missing
            '    for certain firmware revs- but we should still have the rest of the
            '    MixerCombo records)

            'Now we try to read the file(s)
            If FirstCheck Then
                OK = ReadMultiNortel(ReadVals, NortelPropsDefs, NortelCfg)
                If OK = False Then
                    ' Exit Try skips the Return OK below. The function then ends with no Return
                    ' and gives the Boolean default False, which matches OK here. Code added after
                    ' End Try would change that result.
                    Exit Try
                End If

                'Does the caller just want return values, or should we save data to database?
                If ReadVals.ChangeDB = False Then Return OK

                'Save values to database
                If OK AndAlso ReadVals.MissingOnly = False Then
                    ' Nortel entries are saved only in full read mode; missing-only mode adds just
                    ' the props record. A failed entries save also skips the props save.
                    If dbAccess.Nortel_AddEntries(NortelCfg) = False Then
                        OK = False
                    End If
                End If
                If OK Then
                    If DEVINFO(DevType).HasNortelProps Then
                        If dbAccess.NortelProps_Add(NortelPropsDefs) = False Then
                            OK = False
                        End If
                    End If
                End If
            End If


            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseNortel


#End Region 'Read Nortel Databases

#Region "Reads Nortel Maps"

    ''' <summary>
    ''' Reads Nortel map records in full read mode only. Missing-only calls and devices without
    ''' Nortel return True without reading.
    ''' </summary>
    Private Function ReadBaseNortelMaps(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseNortelMaps"

        Dim OK As Boolean

        Dim DevType As Integer
        Dim NortelMaps As List(Of dbNortelMaps) = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                DevType = .DevType
            End With 'ReadVals

            'Check for supported devices and only update the missing ones
            If ReadVals.MissingOnly Then Return True
            If DEVINFO(DevType).HasNortel = False Then Return True

            If OK Then
                'Read files and create values for records
                OK = ReadMultiNortelMaps(ReadVals, NortelMaps)
                ' As in ReadBaseNortel, Exit Try leaves the function with the Boolean default
                ' False.
                If OK = False Then Exit Try

                'Does the caller just want return values, or should we save data to database?
                If ReadVals.ChangeDB = False Then Return OK

                'Add values to database
                If OK Then
                    If dbAccess.NortelMaps_Add(NortelMaps) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseNortelMaps

#End Region 'Reads Nortel Maps

#Region "Read SIP Trunk Databases"

    ''' <summary>
    ''' Reads SIP trunk channel, extension and control records when the trunk mode feature applies
    ''' for this feature set and version. NeedsUpdate is set when a saved control record needs more
    ''' setup.
    ''' </summary>
    Private Function ReadBaseSIPTrunk(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseSIPTrunk"

        Dim OK As Boolean
        Dim DoSipChan As Boolean
        Dim DoSipExt As Boolean
        Dim DoSipCntrl As Boolean
        Dim LevelA As Boolean
        Dim HasReg As Boolean

        Dim DevType As Integer
        Dim MacNum As String
        Dim VersObj As Version
        Dim FeatSet As FeatureSet

        Dim FirstExtChannel As Integer
        Dim FirstExtChannelList As HashSet(Of Integer) = Nothing
        Dim ChannelList As HashSet(Of Integer) = Nothing
        Dim FirstChnList As HashSet(Of Integer) = Nothing
        Dim SIPChan As dbSIPChannel = Nothing
        Dim SIPCntrl As dbSIPControl = Nothing
        Dim SIPChLst As List(Of dbSIPChannel) = Nothing
        Dim SIPExtLst As List(Of dbSIPExtension) = Nothing
        Dim SIPCntrlLst As List(Of dbSIPControl) = Nothing
        Dim SIPAGLst As List(Of dbSIPAudioGroup) = Nothing
        Dim SIPServerLst As List(Of dbSIPServer) = Nothing

        Dim NeedsMore As Boolean

        Try
            OK = True
            DoSipChan = False
            DoSipExt = False
            DoSipCntrl = False
            LevelA = False

            ReadVals.NeedsUpdate = False
            With ReadVals
                DevType = .DevType
                MacNum = .MacNum
                VersObj = .VersObj
                FeatSet = .FeatSet
            End With 'ReadVals

            With DEVINFO(DevType)
                'Should we check on the database first?
                If .SIPModeTrunk.HasFeature(FeatSet, VersObj) Then

                    If .SIPLevel = SIPLevels.Advanced Then LevelA = True
                    HasReg = .SIPControl.HasFeature(VersObj)

                    If ReadVals.MissingOnly Then
                        If OK Then
                            If dbAccess.SIPChannels_GetLoadedNums(MacNum, FirstChnList) = False Then
                                OK = False
                            Else
                                ' Default channel data is read only when the loaded set lacks the
                                ' entry 9999. When the entry is present, no channel record is
                                ' added in this pass.
                                If FirstChnList.Contains(SIP_TRUNK_CHANNEL) = False Then
                                    'no Channel 1, add defaults
                                    DoSipChan = True
                                End If
                            End If
                        End If

                        ' In missing-only mode, extension records are considered only for Advanced
                        ' devices. A failed lookup here or above stops every trunk read and save.
                        If OK And LevelA Then
                            If dbAccess.SIPExtensions_GetLoadedFirstExtChannels(MacNum, FirstExtChannelList) = False Then
                                OK = False
                            Else
                                If FirstExtChannelList.Contains(SIP_TRUNK_CHANNEL) = False Then
                                    'no Channel 1, add defaults
                                    DoSipExt = True
                                End If
                            End If
                        End If

                        If OK And HasReg Then
                            If dbAccess.SIPControl_GetLoadedNums(MacNum, ChannelList) = False Then
                                OK = False
                            Else
                                If ChannelList.Contains(SIP_TRUNK_CHANNEL) = False Then
                                    'no Channel 1, add defaults
                                    DoSipCntrl = True
                                End If
                            End If
                        End If
                    Else
                        ' In full read mode the extension flag is set without the LevelA test, and
                        ' the control flag follows HasReg.
                        DoSipChan = True
                        DoSipExt = True
                        DoSipCntrl = HasReg
                    End If

                    If OK And (DoSipChan Or DoSipExt Or DoSipCntrl) Then
                        'Get main trunk ext num
                        If OK Then
                            ' The next trunk extension number is fetched before the read and
                            ' passed into ReadMultiSIPTrunk. If this lookup fails, nothing is read
                            ' or saved.
                            If dbAccess.SIPExtensions_GetNextTrunkExt(MacNum, FirstExtChannel) = False Then
                                OK = False
                            End If
                        End If

                        If OK Then
                            OK = ReadMultiSIPTrunk(ReadVals, LevelA, FirstExtChannel, SIPChan, SIPExtLst, SIPCntrl, SIPAGLst, SIPServerLst)

                            ' With ChangeDB False nothing is written and NeedsUpdate stays False.
                            ' The caller only gets OK.
                            If OK = False Then
                                'error
                            ElseIf ReadVals.ChangeDB = False Then
                                'nothing...handled below
                            Else
                                'Save values to database
                                If OK And DoSipChan And SIPChan IsNot Nothing Then
                                    SIPChLst = New List(Of dbSIPChannel) From {SIPChan}
                                    If dbAccess.SIPChannels_Add(SIPChLst) = False Then
                                        OK = False
                                    End If
                                End If
                                If OK And DoSipExt And SIPExtLst IsNot Nothing Then
                                    If dbAccess.SIPExtensions_Add(SIPExtLst) = False Then
                                        OK = False
                                    End If
                                End If
                                If OK And DoSipCntrl And SIPCntrl IsNot Nothing Then
                                    ' The channel save above comes first in this pass. Keep that
                                    ' order if this dial code lookup must see a channel record
                                    ' added here.
                                    Dim DialCodeExists As Boolean = dbAccess.SIPChannels_GetReqDialCode(MacNum, SIP_TRUNK_CHANNEL)
                                    SIPCntrl.Validate(DialCodeExists, NeedsMore)
                                    ' Sample devices are never flagged for more setup, but their
                                    ' control record is still saved.
                                    If NeedsMore AndAlso Not IsSampleDevice(MacNum) Then
                                        ReadVals.NeedsUpdate = True
                                    End If

                                    SIPCntrlLst = New List(Of dbSIPControl) From {SIPCntrl}
                                    If dbAccess.SIPControl_Add(SIPCntrlLst) = False Then
                                        OK = False
                                    End If
                                End If

                                If ReadVals.MissingOnly = False Then
                                    'Only add these filres if reading all the data (not missing only)
                                    If OK AndAlso dbAccess.SIPAudioGroups_Add(SIPAGLst) = False Then
                                        OK = False
                                    End If
                                    If OK AndAlso dbAccess.SIPServers_Add(SIPServerLst) = False Then
                                        OK = False
                                    End If
                                End If

                            End If

                        End If

                    End If  'read trunk data
                End If  'lots of firmware checks

            End With 'DevInfo(...)

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadSipTrunk

#End Region 'Read SIP Trunk Databases

#Region "Reads Sip Redundant Ip Addresses"

    ''' <summary>
    ''' Reads the redundant SIP address list in full read mode only, and only when the version
    ''' supports it. Missing-only calls return True without reading.
    ''' </summary>
    Private Function ReadBaseSIPAddressList(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseSIPAddressList"
        Dim OK As Boolean
        Dim DevType As Integer
        Dim MacNum As String
        Dim VersObj As Version
        Dim NeedsMore As Boolean
        Dim AddAddrList As List(Of dbSIPAddressList) = Nothing
        Try
            OK = True

            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                DevType = .DevType
                MacNum = .MacNum
                VersObj = .VersObj
            End With 'ReadVals

            'Check for supported devices and only update the missing ones
            If ReadVals.MissingOnly Then Return True
            If DEVINFO(DevType).SIPAddressList.HasFeature(VersObj) = False Then Return True

            If OK Then
                'Read files and create values for records
                OK = ReadMultiSIPAddressList(ReadVals, AddAddrList)
                If OK = False Then
                    'error
                ElseIf ReadVals.ChangeDB = False Then
                    'nothing
                Else
                    'Save values to database

                    'We DELETE all the SIPAddressList records
                    'and add then new ones.  This approach doesn't over-pollute
                    'DB items; however, this could result in a situation where the
                    'End User must Edit the Entry data to active benefit of
                    'Finding Number methodoly.  The entry data is not part of 
                    'Add methodology
                    '
                    OK = dbAccess.SIPAddressList_AddOnLoad(MacNum, AddAddrList, NeedsMore)

                    ' NeedsMore from the load sets NeedsUpdate. When the save fails the flag stays
                    ' False.
                    If OK = False Then
                        'error
                    ElseIf NeedsMore = False Then
                        'nothing
                    Else
                        'new items added that don't quite make the grade
                        ReadVals.NeedsUpdate = True
                    End If

                End If  'read and save file vals
            End If  'read all file data 

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseSIPAddressList

#End Region 'Reads Sip Redundant Ip Addresses

#Region "Read Trunk Input Databases"

    ''' <summary>
    ''' Reads router inputs in full read mode only, for devices with RouterVals.
    ''' </summary>
    Private Function ReadBaseRouterInputs(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseRouterInputs"

        Dim OK As Boolean
        Dim DevType As Integer
        Dim RouterInputs As List(Of dbRouterInput) = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                DevType = .DevType
            End With 'ReadVals

            'Check for supported devices and only update the missing ones
            If ReadVals.MissingOnly Then Return True
            If DEVINFO(DevType).RouterVals = False Then Return True

            If OK Then
                'Read files and create values for records
                OK = ReadMultiRouterInputs(ReadVals, RouterInputs)
                ' Exit Try leaves the function with the Boolean default False.
                If OK = False Then Exit Try

                'Does the caller just want return values, or should we save data to database?
                If ReadVals.ChangeDB = False Then Return OK

                'Add values to database
                If OK Then
                    If dbAccess.RouterInputs_Add(RouterInputs) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseRouterInputs


#End Region 'Read Trunk Input Databases

#Region "Read Router Outputs Database"

    ''' <summary>
    ''' Reads router outputs in full read mode only, for devices with RouterVals.
    ''' </summary>
    Private Function ReadBaseRouterOutputs(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseRouterOutputs"

        Dim OK As Boolean
        Dim DevType As Integer
        Dim RouterOutputs As List(Of dbRouterOutput) = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                DevType = .DevType
            End With 'ReadVals

            'Check for supported devices and only update the missing ones
            If ReadVals.MissingOnly Then Return True
            If DEVINFO(DevType).RouterVals = False Then Return True

            If OK Then
                'Read files and create values for records
                OK = ReadMultiRouterOutputs(ReadVals, RouterOutputs)
                ' Exit Try leaves the function with the Boolean default False.
                If OK = False Then Exit Try

                'Does the caller just want return values, or should we save data to database?
                If ReadVals.ChangeDB = False Then Return OK

                'Add values to database
                If OK Then
                    ' DeleteUnused runs only after a successful add. Either failure makes the
                    ' result False.
                    If dbAccess.RouterOutputs_Add(RouterOutputs) = False Then
                        OK = False
                    ElseIf dbAccess.RouterOutputs_DeleteUnused(ReadVals.MacNum) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseRouterOutputs


#End Region 'Read Router Outputs Database

#Region "Reads Video Definitions"


    ''' <summary>
    ''' Overload for callers that do not need the video record.
    ''' </summary>
    Private Function ReadBaseVideoDefs(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseVideoDefs"

        Dim VideoRecord As dbVideoSupport = Nothing
        Try
            Return ReadBaseVideoDefs(ReadVals, VideoRecord)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseVideoDefs

    ''' <summary>
    ''' Reads video definitions when the device has video and, in missing-only mode, only when none
    ''' are stored. VideoRec is Nothing unless a read took place and the call succeeded.
    ''' </summary>
    Private Function ReadBaseVideoDefs(ByRef ReadVals As clsReadVals, ByRef VideoRec As dbVideoSupport) As Boolean
        Const ThisFunc As String = "ReadBaseVideoDefs"

        Dim OK As Boolean
        Dim NeedsData As Boolean

        Try
            OK = True
            VideoRec = Nothing
            ReadVals.NeedsUpdate = False

            Dim MacNum As String = ReadVals.MacNum
            Dim DevType As Integer = ReadVals.DevType

            With DEVINFO(DevType)
                'VIP devices with video...
                If .HasVideo = False Then Return OK

                'Should we check on the database first?
                If ReadVals.MissingOnly = False Then
                    'no, we're reading all files
                    NeedsData = True

                ElseIf dbAccess.VideoSupport_DefsExist(MacNum) = False Then
                    NeedsData = True
                End If

                If NeedsData = False Then Return OK

                'Read files
                OK = ReadMultiVideoDefs(ReadVals, VideoRec)
                ' Exit Try runs the Finally block and leaves the function with the Boolean default
                ' False.
                If OK = False Then Exit Try

                If ReadVals.ChangeDB AndAlso dbAccess.VideoSupport_SaveInfo(VideoRec) = False Then
                    OK = False
                    ' Exit Try runs the Finally block, which clears VideoRec. The function then
                    ' ends with the Boolean default False.
                    Exit Try
                End If

            End With

            ' Only reached with OK still True.
            Return True

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Every failure path clears the record, including exceptions and a failed save, so a
            ' caller never gets a record from a call that returned False. Early returns leave it
            ' Nothing through the reset at the top.
            If OK = False Then VideoRec = Nothing
        End Try
    End Function   'ReadBaseVideoDefs


#End Region 'Reads Video Definitions

#Region "Reads Video Config Files"
    ''' <summary>
    ''' Reads the video main record and config rows when the device has video. Missing-only mode
    ''' reads only when the main record is absent or its lookup fails.
    ''' </summary>
    Private Function ReadBaseVideoConfig(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseVideoConfig"

        Dim OK As Boolean
        Dim FirstCheck As Boolean

        Dim MacNum As String
        Dim DevType As Integer
        Dim CurVideoMain As dbVideoMain = Nothing
        Dim NewVideoMain As dbVideoMain = Nothing
        Dim VideoCfg As List(Of dbVideoConfig) = Nothing

        Dim NotUsed As Boolean

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            If DEVINFO(DevType).HasVideo = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly Then
                'Does VideoMain record exists?
                If dbAccess.VideoMain_GetItem(MacNum, CurVideoMain) = False Then
                    ' A failed lookup is treated like a missing main record, so the files are
                    ' read.
                    FirstCheck = True       'error!
                    'If VideoMain record is there...
                ElseIf CurVideoMain Is Nothing Then
                    FirstCheck = True   'no db entry, read file
                End If
            Else
                'Read it- we're reading all files
                FirstCheck = True
            End If

            'Now we try to read the file(s)
            If FirstCheck Then
                OK = ReadMultiVideoConfig(ReadVals, NewVideoMain, VideoCfg)
                If OK = False Then
                    ' Exit Try leaves the function with the Boolean default False.
                    Exit Try

                ElseIf ReadVals.ChangeDB = False Then
                    'nothing

                Else
                    'Save values to database
                    If OK Then
                        ' The main record is saved in both modes; config rows only in full read
                        ' mode.
                        If dbAccess.VideoMain_AddEdit(NewVideoMain) = False Then
                            OK = False
                        End If
                    End If

                    If OK AndAlso ReadVals.MissingOnly = False Then
                        ' Existing config rows for the device are deleted before the new list is
                        ' added. If the delete fails nothing is added. The NotUsed output is
                        ' ignored.
                        If OK AndAlso dbAccess.VideoConfig_Delete(MacNum, NotUsed) = False Then
                            OK = False
                        End If
                        If OK AndAlso dbAccess.VideoConfig_Add(VideoCfg) = False Then
                            OK = False
                        End If
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseVideoConfig


#End Region 'Reads Video Config Files

#Region "Reads SerialPort Props"

    ''' <summary>
    ''' Reads serial port settings for ports 0 to SerialPorts - 1. In missing-only mode only ports
    ''' without a stored record are read.
    ''' </summary>
    Private Function ReadBaseSerialProps(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseSerialProps"

        Dim OK As Boolean
        Dim PortInd As Integer
        Dim DevType As Integer
        Dim MacNum As String
        Dim SerialPorts As Integer
        Dim ChannelList As HashSet(Of Integer) = Nothing
        Dim MissingChannels As List(Of Integer) = Nothing
        Dim SerialPropLst As List(Of dbSerialProps) = Nothing
        Dim NeedsFiles As Boolean

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            With ReadVals
                MacNum = .MacNum
                DevType = .DevType
                SerialPorts = .SerialPorts
            End With 'ReadVals

            'Verify SerialPort count (some devices support zero serial ports,
            '                         VIP4EX always have a serial port count of zero)
            If SerialPorts <= 0 OrElse DEVINFO(DevType).HasSerialProps = False Then
                ' A port count of zero or less ends here, so the loops below always cover at least
                ' one port. In missing-only mode NeedsFiles stays False.
                Return True
            ElseIf ReadVals.MissingOnly = False Then
                'read all file then
                NeedsFiles = True
            End If

            ' In missing-only mode only ports without a stored record are read. If every port has
            ' one, the list stays empty and the function returns True without reading any file.
            If NeedsFiles = False Then
                'Init variable for this section
                ChannelList = New HashSet(Of Integer)   'list of channels w/ db entries
                MissingChannels = New List(Of Integer)  'list of missing channels

                'Read list of channels with entries
                If OK Then
                    If dbAccess.SerialProps_GetLoadedNums(MacNum, ChannelList) = False Then
                        ' On a lookup failure MissingChannels stays empty, so no file is read and
                        ' False is returned.
                        OK = False
                    End If
                End If

                'Find missing channels
                If OK AndAlso SerialPorts > 0 Then
                    ' Port numbers are zero based; with SerialPorts = 3 the ports checked are 0, 1
                    ' and 2.
                    For PortInd = 0 To SerialPorts - 1
                        If ChannelList.Contains(PortInd) = False Then
                            'missing channel found
                            MissingChannels.Add(PortInd)
                        End If
                    Next
                End If
            Else
                'read all file
                MissingChannels = New List(Of Integer)  'list of missing channels
                For PortInd = 0 To SerialPorts - 1
                    MissingChannels.Add(PortInd)
                Next
            End If

            'Read missing serial port settings
            If MissingChannels.Count > 0 Then
                'Read files and create values for records
                OK = ReadMultiSerialProps(ReadVals, SerialPropLst, MissingChannels)
                If OK = False Then
                    'error
                ElseIf ReadVals.ChangeDB = False Then
                    'nothing
                Else
                    'Save values to database
                    If OK AndAlso dbAccess.SerialProps_Add(SerialPropLst) = False Then
                        OK = False
                    End If
                End If  'read and save file vals
            End If  'read all file data

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseSerialProps

#End Region 'Reads SerialPort Props

#Region "Reads Strobe Info"

    ''' <summary>
    ''' Reads the strobe record. Missing-only mode reads only when none is stored.
    ''' </summary>
    Private Function ReadBaseStrobe(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseStrobe"

        Dim OK As Boolean
        Dim FirstCheck As Boolean
        Dim DevType As Integer
        Dim MacNum As String
        Dim Rec As dbStrobe = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            If DEVINFO(DevType).HasStrobeProps = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly Then
                If dbAccess.Strobe_Exists(MacNum) = False Then
                    FirstCheck = True   'no db entry, read file
                End If
            Else
                'Read it- we're reading all files
                FirstCheck = True
            End If

            'Now we try to read the file(s)
            If FirstCheck Then
                OK = ReadMultiStrobe(ReadVals, Rec)
                If OK = False Then
                    'error
                ElseIf Rec Is Nothing Then
                    ' A successful read that returns no record still counts as failure. This test
                    ' comes before the ChangeDB test, so read-only callers also get False.
                    OK = False
                    'error
                ElseIf ReadVals.ChangeDB = False Then
                    'nothing
                ElseIf dbAccess.Strobe_Add(Rec) = False Then
                    OK = False
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseStrobe


#End Region 'Reads Strobe Info

#Region "Reads Polycom Config File"

    ''' <summary>
    ''' Reads the Polycom record when the feature applies for this feature set and version.
    ''' Missing-only mode reads only when none is stored.
    ''' </summary>
    Private Function ReadBasePolycom(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBasePolycom"

        Dim OK As Boolean
        Dim NeedsData As Boolean

        Dim DevType As Integer
        Dim VersObj As Version
        Dim FeatSet As FeatureSet
        Dim MacNum As String
        Dim Polycom As dbPolycom = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            If DEVINFO(DevType).Polycom.HasFeature(FeatSet, VersObj) = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly = False Then
                'no, we're reading all files
                NeedsData = True

            ElseIf dbAccess.Polycom_Exists(MacNum) = False Then
                NeedsData = True
            End If

            If NeedsData Then
                'Read file
                OK = ReadMultiPolycom(ReadVals, Polycom)
                If OK = False Then
                    'error
                ElseIf Polycom Is Nothing Then
                    ' As in ReadBaseStrobe, a missing record is a failure even when ChangeDB is
                    ' False.
                    OK = False
                    'error
                ElseIf ReadVals.ChangeDB Then
                    If dbAccess.Polycom_Add(Polycom) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBasePolycom

#End Region 'Reads Polycom Config File

#Region "Reads Cistera Config File"

    ''' <summary>
    ''' Reads the Cistera record when supported for this version and channel count. Missing-only
    ''' mode reads only when none is stored.
    ''' </summary>
    Private Function ReadBaseCistera(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseCistera"

        Dim OK As Boolean
        Dim NeedsData As Boolean

        Dim DevType As Integer
        Dim VersObj As Version
        Dim Channels As Integer
        Dim MacNum As String
        Dim CisteraRec As dbCistera = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            VersObj = ReadVals.VersObj
            Channels = ReadVals.Channels

            If DEVINFO(DevType).HasCistera(VersObj, Channels) = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly = False Then
                'no, we're reading all files
                NeedsData = True

            ElseIf dbAccess.Cistera_Exists(MacNum) = False Then
                NeedsData = True
            End If

            If NeedsData Then
                'Read file
                OK = ReadMultiCistera(ReadVals, CisteraRec)
                If OK = False Then
                    'error
                ElseIf CisteraRec Is Nothing Then
                    ' A missing record is a failure even when ChangeDB is False.
                    OK = False
                    'error
                ElseIf ReadVals.ChangeDB Then
                    If dbAccess.Cistera_Add(CisteraRec) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseCistera

#End Region 'Reads Cistera Config File

#Region "Reads Clock Info File"

    ''' <summary>
    ''' Reads the clock info record. Missing-only mode reads only when none is stored.
    ''' </summary>
    Private Function ReadBaseClockInfo(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseClockInfo"

        Dim OK As Boolean
        Dim NeedsData As Boolean

        Dim DevType As Integer
        Dim MacNum As String
        Dim Rec As dbClockInfo = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            If DEVINFO(DevType).ClockInfo = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly = False Then
                'no, we're reading all files
                NeedsData = True

            ElseIf dbAccess.ClockInfo_Exists(MacNum) = False Then
                NeedsData = True
            End If

            If NeedsData Then
                'Read file
                OK = ReadMultiClockInfo(ReadVals, Rec)
                If OK = False Then
                    'error
                ElseIf Rec Is Nothing Then
                    ' A missing record is a failure even when ChangeDB is False.
                    OK = False
                    'error
                ElseIf ReadVals.ChangeDB Then
                    If dbAccess.ClockInfo_Add(Rec) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function   'ReadBaseClockInfo

#End Region 'Reads Clock Info File

#Region "Reads Version Related Files"

    ''' <summary>
    ''' VersRec is replaced with a new record before any mode check, so on success it is never
    ''' Nothing.
    ''' </summary>
    Private Function ReadBaseVersionInfo(ByRef ReadVals As clsReadVals, ByRef VersRec As dbVersionInfo) As Boolean
        Const ThisFunc As String = "ReadBaseVersionInfo"

        Dim OK As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim VersObj As Version
        Dim FilePath As String
        Dim StrBuf As String = ""

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            VersObj = ReadVals.VersObj

            VersRec = New dbVersionInfo
            VersRec.MacNum = MacNum

            'We only update them all or update none
            If ReadVals.MissingOnly() = True Then
                ' In missing-only mode the record holds only MacNum and nothing is saved.
                Return OK
            End If

            'Alwasy looks for it
            VersRec.SshVersion = ReadMultiSshVersion(ReadVals)

            ' The SSH version above is read with no feature check; the version file is read only
            ' when the feature applies.
            If DEVINFO(DevType).VersionInfo.HasFeature(VersObj) Then
                FilePath = DataFiles.GetFileName(VoipFiles.VersionInfo)
                FilePath = GetFullPath(ReadVals, FilePath, False)
                If IO.File.Exists(FilePath) AndAlso ReadCompleteFile(FilePath, StrBuf) Then
                    ' A missing, unreadable or blank file leaves VersionData unset, but the record
                    ' is still saved.
                    If String.IsNullOrWhiteSpace(StrBuf) = False Then
                        VersRec.VersionData = StrBuf
                    End If
                End If
            End If

            If ReadVals.ChangeDB AndAlso dbAccess.VersionInfo_AddEdit(VersRec) = False Then
                OK = False
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region 'Reads Version Related Files

#Region "Read General Data File Functions"

    ''' <summary>
    ''' Stores the startup alarms file as raw bytes in a file store record. Rec is Nothing unless a
    ''' non-empty file was found.
    ''' </summary>
    Private Function ReadBaseSacFile(ByRef ReadVals As clsReadVals, ByRef Rec As dbFileStore) As Boolean
        Const ThisFunc As String = "ReadBaseSacFile"
        Try
            Dim OK As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Rec = Nothing
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            ' Skipped both in missing-only mode and when defaults are used.
            If ReadVals.MissingOnly Or ReadVals.UseDefaults Then Return True
            If DEVINFO(DevType).HasSacFile = False Then Return True

            'Find file and read it, must be at least one variable for it to work
            Dim FileName As String = DataFiles.GetFileName(VoipFiles.SystemAccess)
            FileName = GetFullPath(ReadVals, FileName)
            If IO.File.Exists(FileName) Then
                Dim FileData() As Byte = IO.File.ReadAllBytes(FileName)
                ' An empty file gives no record. Rec stays Nothing and the result is True.
                If FileData IsNot Nothing AndAlso FileData.Length > 0 Then
                    Rec = New dbFileStore
                    Rec.MacNum = MacNum
                    Rec.FileType = DeviceEnums.FileStoreTypes.SystemAccess
                    Rec.SendFile = False
                    Rec.FileData = FileData
                    If ReadVals.ChangeDB AndAlso dbAccess.FileStore_Add(Rec) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseSacFile

    ''' <summary>
    ''' Stores the CPU info JSON file as raw bytes in a file store record. Rec is Nothing unless a
    ''' non-empty file was found.
    ''' </summary>
    Private Function ReadBaseCpuInfo(ByRef ReadVals As clsReadVals, ByRef Rec As dbFileStore) As Boolean
        Const ThisFunc As String = "ReadBaseCpuInfo"
        Try
            Dim OK As Boolean = True
            Dim DevType As Integer
            Dim MacNum As String = ""
            Rec = Nothing
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum

            ' Unlike the startup alarms file, this is read even when UseDefaults is set.
            If ReadVals.MissingOnly Then Return True
            If DEVINFO(DevType).HasCpuInfo = False Then Return True

            'Find file and read it, must be at least one variable for it to work
            Dim FileName As String = DataFiles.GetFileName(VoipFiles.CpuInfo)
            FileName = GetFullPath(ReadVals, FileName, False)
            If IO.File.Exists(FileName) Then
                Dim FileData() As Byte = IO.File.ReadAllBytes(FileName)
                ' An empty file gives no record. Rec stays Nothing and the result is True.
                If FileData IsNot Nothing AndAlso FileData.Length > 0 Then
                    Rec = New dbFileStore
                    Rec.MacNum = MacNum
                    Rec.FileType = DeviceEnums.FileStoreTypes.CpuInfo
                    Rec.SendFile = False
                    Rec.FileData = FileData
                    If ReadVals.ChangeDB AndAlso dbAccess.FileStore_Add(Rec) = False Then
                        OK = False
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseCpuInfo

#End Region 'Read General Data File Functions

#Region " Reads ICData Files"

    Private Function ReadBaseICData(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseICData"
        Dim Rec As dbICData = Nothing
        ' The record is discarded; callers of this overload only get the result.
        Return ReadBaseICData(ReadVals, Rec)
    End Function   'ReadBaseICData
    ''' <summary>
    ''' Builds and saves the ICData record in full read mode only.
    ''' </summary>
    Private Function ReadBaseICData(ByRef ReadVals As clsReadVals, ByRef Rec As dbICData) As Boolean
        Const ThisFunc As String = "ReadBaseICData"

        Dim OK As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim VersObj As Version
        Dim FeatSet As FeatureSet
        Dim FileName As String
        Dim StrBuf As String = ""

        Try
            OK = True
            Rec = Nothing
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            ' In missing-only mode Rec stays Nothing and nothing is saved, whether or not a stored
            ' record exists.
            If ReadVals.MissingOnly = True Then
                'we are not updating
            Else
                'Preset some settings to make sure the Update button validates 

                Rec = New dbICData
                Rec.MacNum = MacNum

                ' Both features must apply. Otherwise, or when the file is missing or blank, the
                ' record is still saved with CfgData unset.
                If DEVINFO(DevType).IC_Main.HasFeature(FeatSet, VersObj) AndAlso DEVINFO(DevType).IC_Manual.HasFeature(FeatSet, VersObj) Then
                    FileName = DataFiles.GetFileName(VoipFiles.ICServerCfg)
                    FileName = GetFullPath(ReadVals, FileName, False)
                    If IO.File.Exists(FileName) AndAlso ReadCompleteFile(FileName, StrBuf) AndAlso String.IsNullOrWhiteSpace(StrBuf) = False Then
                        Rec.CfgData = StrBuf
                    End If
                End If

                If ReadVals.ChangeDB AndAlso dbAccess.ICData_AddEdit(Rec) = False Then
                    OK = False
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function   'ReadBaseICData

#End Region 'Reads ICData Files

#Region "Reads InformaditionCast Files"

    ''' <summary>
    ''' Reads the InformaCast main and server records when IC_Main applies. Missing-only mode reads
    ''' only when no main record is stored.
    ''' </summary>
    Private Function ReadBaseInformaCast(ByRef ReadVals As clsReadVals) As Boolean
        Const ThisFunc As String = "ReadBaseInformaCast"

        Dim OK As Boolean
        Dim FirstCheck As Boolean
        Dim DevType As Integer
        Dim MacNum As String
        Dim VersObj As Version
        Dim FeatSet As FeatureSet
        Dim FileName1 As String
        Dim FileName2 As String
        Dim DBMain As dbICMain = Nothing
        Dim DBServers As List(Of dbICServer) = Nothing

        Try
            OK = True
            ReadVals.NeedsUpdate = False

            'Setup some common variables for easy access
            DevType = ReadVals.DevType
            MacNum = ReadVals.MacNum
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            If DEVINFO(DevType).IC_Main.HasFeature(FeatSet, VersObj) = False Then Return True

            'Should we check on the database first?
            If ReadVals.MissingOnly Then
                'Is there a main record?
                If dbAccess.ICMain_Exists(MacNum) = False Then
                    FirstCheck = True       'no db entry, read file
                End If
            Else
                'Read it- we're reading all files
                FirstCheck = True
            End If

            'Now we try to read the file(s)
            If FirstCheck Then
                FileName1 = DataFiles.GetFileName(VoipFiles.InformaCast)
                FileName1 = GetFullPath(ReadVals, FileName1)
                FileName2 = DataFiles.GetFileName(VoipFiles.EngineerDebug)
                FileName2 = GetFullPath(ReadVals, FileName2)
                If ReadMultiInformaCast(MacNum, FileName1, FileName2, DevType, FeatSet, VersObj, DBMain, DBServers) = False Then
                    OK = False
                ElseIf DBMain Is Nothing Then
                    ' A read that returns no main record counts as failure, and nothing is saved.
                    OK = False
                ElseIf ReadVals.ChangeDB Then
                    'Save values to database
                    If dbAccess.ICMain_Add(DBMain) = False Then
                        OK = False
                    End If
                    ' The servers save does not depend on the main save's result; either failing
                    ' makes the result False. Servers are saved only in full read mode.
                    If ReadVals.MissingOnly = False Then
                        If dbAccess.ICServers_Add(DBServers) = False Then
                            OK = False
                        End If
                    End If
                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)   ' Debug.Writeline(ex.Tostring)
            Return False
        End Try
    End Function   'ReadBaseInformaCast

#End Region 'Reads InformaditionCast Files

End Class   'clsFileReader
