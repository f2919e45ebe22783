Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "SIPChannels Support Functions"

    ''' <summary>
    ''' Reports whether another channel of the same box already uses PortNum. The caller's own
    ''' channel and the 9999 row are excluded. A port of zero or less returns False without
    ''' querying. An exception also returns False.
    ''' </summary>
    Public Function SIPChannels_RTPPortUsed(MacNum As String, Channel As Integer, PortNum As Integer, CheckVideo As Boolean) As Boolean
        Try
            Dim curSQL As String
            SIPChannels_RTPPortUsed = False
            If PortNum > 0 Then
                'SQL command
                curSQL = "SELECT COUNT(*) FROM SIPCHANNELS WHERE " _
                  & "(MacNum='" & MiscSupport.FixString(MacNum) & "') AND " _
                  & "(Channel <> " & CStr(Channel) & ") AND " _
                  & "(Channel <> " & DeviceConstants.SIP_TRUNK_CHANNEL & ") AND "
                ' With CheckVideo, a clash with either the audio or the video port of another
                ' channel counts.
                If CheckVideo Then
                    curSQL = curSQL & "((RTPPort=" & CStr(PortNum) & ") OR (RTPVideoPort=" & CStr(PortNum) & "))"
                Else
                    curSQL = curSQL & "(RTPPort=" & CStr(PortNum) & ")"
                End If
                'the count result
                If ExecuteIntQuery(curSQL) > 0 Then SIPChannels_RTPPortUsed = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SIPChannels_RTPPortUsed = False
        End Try
    End Function

    Public Function SIPChannels_SearchByCategory(SearchString As String,
                                                 catID As DeviceEnums.SearchCategories,
                                                 IncludeTrunkExt As Boolean,
                                                 ByRef Recs As List(Of dbSearchItem)) As Boolean
        Dim RetVal As Boolean = True
        Try
            Dim curSQL As String, NewSQL As String
            Dim I As Integer, CurName As String, CurField As String
            Dim Trunk As Boolean, KeyOK As Boolean
            Dim MacNum As String, DevType As Integer, ChanNum As Integer, ChanLimit As Integer
            Dim maxSIPs As Integer, SIPAllowed As Boolean, SIPLevel As DeviceEnums.SIPLevels
            Dim BoxSoft As Version, CurRec As dbSearchItem, CurRow As DataRow
            Dim TranPerMode As DeviceEnums.UPIPageModes, StoreFwdType As DeviceEnums.StoreFwdTypes
            Dim NeedEnts As List(Of DeviceEnums.FeatureTypes), EntSets As Dictionary(Of String, FeatureSet) = Nothing, BoxEnts As FeatureSet
            'initialize the return List
            Recs = New List(Of dbSearchItem)
            'make sure they entered something
            SearchString = Trim(SearchString)
            ' A blank or all-space search returns False with an empty list. The GoTo stays inside
            ' the Try, so the Finally block still runs.
            If Len(SearchString) = 0 Then
                RetVal = False : GoTo SIPChannelsLookupExit
            End If
            'get required entitlements
            NeedEnts = New List(Of DeviceEnums.FeatureTypes)
            NeedEnts.Add(DeviceEnums.FeatureTypes.SIP)
            NeedEnts.Add(DeviceEnums.FeatureTypes.HWAssign)
            NeedEnts.Add(DeviceEnums.FeatureTypes.UPI)
            ' A failed entitlement lookup does not stop the search. RetVal stays False, so the
            ' Finally block clears whatever rows were found and the caller gets False with an
            ' empty list.
            If Features_GetMultiSet(EntSets, NeedEnts, Nothing, False) = False Then RetVal = False
            'build the search command
            curSQL = ""
            For I = 1 To 2
                'init the current name and field
                CurName = ""
                CurField = ""
                'get the current table name
                If I = 1 Then
                    CurName = "SIPCHANNELS"
                Else
                    CurName = "SIPEXTENSIONS"
                End If
                'get the current search category field name
                Select Case catID
                    Case DeviceEnums.SearchCategories.SIPPhoneNum
                        If I = 1 Then
                            CurField = "PhoneNumber"
                        Else
                            CurField = "ExtensionID"
                        End If

                    ' Only SIPPhoneNum builds a query. Any other category leaves curSQL blank and
                    ' returns True with an empty list.
                    Case Else
                        CurField = ""
                End Select
                'as long as they are not blanks
                'build the query for the current table name
                NewSQL = ""
                If CurName.Length > 0 And CurField.Length > 0 Then
                    ' Both SELECTs must return the same columns in the same order under the same
                    ' aliases for UNION ALL to line up. The LEFT joins let rows through without
                    ' PROPERTIES or UPIPROPS, which is why those columns are tested for DBNull
                    ' below. StateRemoved boxes are filtered out.
                    NewSQL = "SELECT C.MacNum AS MacNum, C.Channel AS Channel, C." & CurField & " AS SearchValue, " &
                      "P.SIPTrunk AS SIPTrunk, B.IPAddress AS IPAddress, B.BoxName AS BoxName, B.DevType AS DevType, " &
                      "B.Channels AS Channels, B.SoftwareMajor AS SoftwareMajor, " &
                      "B.SoftwareMinor AS SoftwareMinor, B.SoftwareBuild AS SoftwareBuild, B.ScanState AS ScanState, " &
                      "B.OneWayFlag AS OneWayFlag, U.StoreForward AS StoreForward, U.IFMode AS IFMode " &
                      "FROM (((" & CurName & " AS C " &
                      "INNER JOIN BOXES AS B ON C.MacNum=B.MacNum) " &
                      "LEFT OUTER JOIN PROPERTIES AS P ON P.MacNum=B.MacNum) " &
                      "LEFT OUTER JOIN UPIPROPS AS U ON U.MacNum=B.MacNum) " &
                      "WHERE (B.ScanState <> " & CStr(DeviceEnums.ScanStates.StateRemoved) & ") AND " &
                      "(C." & CurField & " LIKE '%" & Replace(SearchString, "'", "''") & "%')"
                    ' SIPCHANNELS contributes every channel except 9999, and SIPEXTENSIONS
                    ' contributes only 9999 rows, so no channel appears twice in the union.
                    If I = 1 Then
                        NewSQL = NewSQL & " AND (C.Channel <> " & DeviceConstants.SIP_TRUNK_CHANNEL & ")"
                    Else
                        NewSQL = NewSQL & " AND (C.Channel=" & DeviceConstants.SIP_TRUNK_CHANNEL & ")"
                    End If
                End If
                If I = 1 Then
                    'if building base channel table then keep
                    '  the new SQL as the current SQL
                    If NewSQL.Length > 0 Then curSQL = NewSQL
                Else
                    'if building ext table then add the table
                    '  to the current SQL if trunk extensions
                    '  are to be included and new SQL is not blank
                    If IncludeTrunkExt And NewSQL.Length > 0 Then
                        If curSQL.Length > 0 Then
                            curSQL = curSQL & " UNION ALL " & NewSQL
                        Else
                            curSQL = NewSQL
                        End If
                    End If
                    'add order by clause if SQL is not blank
                    If curSQL.Length > 0 Then curSQL = curSQL & " ORDER BY SearchValue, MacNum, Channel"
                End If
            Next I
            'if the sql command is not blank
            '  then process query and build result list
            If curSQL.Length > 0 Then
                'get the result table
                Using DataSet As DataTable = FillDataTable("SIPSEARCH", curSQL)
                    'process the result rows
                    For Each CurRow In DataSet.Rows
                        'init key ok flag
                        KeyOK = True
                        BoxEnts = Nothing
                        'get the mac number
                        MacNum = CStr(CurRow("MacNum"))
                        'get the current device type and channel number
                        DevType = CInt(CurRow("DevType"))
                        ChanNum = CInt(CurRow("Channel"))
                        ChanLimit = CInt(CurRow("Channels"))
                        'get software version object
                        BoxSoft = Boxes_BuildSoftVers(CurRow)
                        'get box entitlements
                        If Not EntSets Is Nothing Then
                            ' A box missing from EntSets passes Nothing to HasFeature and
                            ' GetNumSIPActive.
                            If EntSets.ContainsKey(MacNum) Then BoxEnts = EntSets(MacNum)
                        End If
                        'get some box properties
                        SIPLevel = DEVINFO(DevType).SIPLevel
                        SIPAllowed = DEVINFO(DevType).SIPModeTrunk.HasFeature(BoxEnts, BoxSoft)
                        If IsDBNull(CurRow("SIPTrunk")) Then
                            Trunk = False
                        Else
                            Trunk = CBool(CurRow("SIPTrunk"))
                        End If
                        If IsDBNull(CurRow("IFMode")) Then
                            ' Missing UPI properties default to mode 0 and store-forward type 0.
                            TranPerMode = 0
                        Else
                            TranPerMode = CInt(CurRow("IFMode"))
                        End If
                        If IsDBNull(CurRow("StoreForward")) Then
                            StoreFwdType = 0
                        Else
                            StoreFwdType = CInt(CurRow("StoreForward"))
                        End If
                        'get max SIPs allowed for this device
                        maxSIPs = DEVINFO.GetNumSIPActive(DevType,
                                                          BoxEnts, BoxSoft, ChanLimit,
                                                          TranPerMode, StoreFwdType)
                        'see if the key should be initially checked
                        '  based on device type and SIP entitlement and enabled state
                        If maxSIPs <= 0 Then
                            'key should not be enabled
                            '  because the device has no sip keys available
                            KeyOK = False
                        ElseIf ChanNum = DeviceConstants.SIP_TRUNK_CHANNEL Then
                            'this is the base channel paging server record
                            'if box supports sip and this channel is not a sip key
                            If SIPAllowed = False Or Trunk = False Then
                                KeyOK = False
                            ElseIf SIPLevel <> DeviceEnums.SIPLevels.Master Then
                                KeyOK = False
                            End If
                        Else
                            If SIPAllowed And Trunk Then
                                ' The box supports SIP trunk mode and the channel is defined as a SIP trunk
                                KeyOK = False
                            ElseIf ChanNum >= maxSIPs Then
                                ' The device does not support this channel as SIP
                                KeyOK = False
                            End If
                        End If
                        If KeyOK Then
                            'if we made it this far then the key should be selectable
                            '  in the final product or able to host a key being configured
                            '  by another operation, so add item to results
                            CurRec = New dbSearchItem
                            With CurRec
                                .MacNum = MacNum
                                .IPAddr = CStr(CurRow("IPAddress"))
                                .BoxName = CStr(CurRow("BoxName"))
                                .DevType = DevType
                                .ScanState = CInt(CurRow("ScanState"))
                                .OneWayFlag = CBool(CurRow("OneWayFlag"))
                                .IndexValue = ChanNum
                                ' IndexCount carries maxSIPs so the caller knows how many key
                                ' indexes the box offers.
                                .IndexCount = maxSIPs
                                .MatchValue = CStr(CurRow("SearchValue"))
                            End With
                            Recs.Add(CurRec)
                        End If
                    Next CurRow
                End Using
            End If
SIPChannelsLookupExit:
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Any failure returns an empty list, never a partial one.
            If RetVal = False Then
                If Recs IsNot Nothing Then Recs.Clear()
            End If
        End Try
        Return RetVal
    End Function

    Public Function SIPChannels_SetRelayTone(MacNum As String, RelayTone As String) As Boolean
        Try
            Dim curSQL As String
            SIPChannels_SetRelayTone = False
            ' This updates every channel row of the box. It returns False when the box has no
            ' rows.
            curSQL = "UPDATE SIPCHANNELS SET RelayTone='" & MiscSupport.FixString(RelayTone) & "' WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            If PerformCommand(curSQL) > 0 Then SIPChannels_SetRelayTone = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SIPChannels_SetRelayTone = False
        End Try
    End Function

    Public Function SIPChannels_SetRTPPort(MacNum As String, Channel As Integer, Port As Integer) As Boolean
        Try
            Dim curSQL As String
            SIPChannels_SetRTPPort = False
            curSQL = "UPDATE SIPCHANNELS SET RTPPort=" & CStr(Port) _
              & " WHERE (MacNum='" & MiscSupport.FixString(MacNum) _
              & "') AND (Channel=" & CStr(Channel) & ")"
            ' This returns False when no row matches MacNum and Channel, and also on an exception.
            If PerformCommand(curSQL) > 0 Then SIPChannels_SetRTPPort = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Only channel 0 is synched. A blank new name never overwrites a value. A non-blank name
    ''' replaces a value only when that value is blank or still equals the old name cut the same
    ''' way, so values the user typed by hand survive a rename.
    ''' </summary>
    Private Function SIPChannels_SynchSingleDesc(MacNum As String, NewName As String, OldName As String, AlsoSynchCID As Boolean, ByRef SIPListChanged As Boolean) As Boolean
        Try
            Dim curSQL As String
            Dim RetVal As Boolean = True
            Dim CurChanged As Boolean
            SIPListChanged = False
            Dim RecChanged As Boolean = False
            Dim DescChanged As Boolean = False
            'Build SQL statement
            curSQL = "SELECT MacNum, Channel, CIDName, Description FROM SIPCHANNELS " _
              & "WHERE (Channel=0) AND (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            'create table
            Using DataSet As New DataTable("SIPCHANNELS")
                'get a data adapter
                Using ta As DbDataAdapter = GetDbDataAdapter(curSQL)
                    'retrieve a record
                    ta.FillSchema(DataSet, SchemaType.Source)
                    ' The command builder derives its UPDATE from this SELECT, so the query must
                    ' keep returning the key columns MacNum and Channel.
                    ta.Fill(DataSet)
                    'only the first returned row is updated
                    If DataSet.Rows.Count > 0 Then
                        Dim OldCID As String, NewCID As String
                        Dim OldDesc As String, NewDesc As String
                        ' A NULL CIDName or Description makes CStr throw, and the method then
                        ' returns False.
                        Dim CurRow As DataRow = DataSet.Rows(0)
                        If AlsoSynchCID Then
                            OldCID = CStr(CurRow("CIDName"))
                            ' CallerID is cut to 15 characters and then trimmed, so "Front Lobby
                            ' Speaker Zone" gives "Front Lobby Spe". The comparison with OldName
                            ' below must use the same cut or synched IDs stop matching.
                            NewCID = Trim(Mid(NewName, 1, 15))
                            If StrComp(OldCID, NewCID) <> 0 Then
                                'this is used to make sure existing CID's are not wiped out
                                '  when a blank description is entered
                                If Len(OldCID) = 0 And Len(NewCID) > 0 Then
                                    'Always update blank CID with a valid Description
                                    CurRow("CIDName") = NewCID
                                    RecChanged = True
                                ElseIf StrComp(OldCID, Trim(Mid(OldName, 1, 15))) = 0 Then
                                    'Synch CID to Description because they were synched in the first place
                                    CurRow("CIDName") = NewCID
                                    RecChanged = True
                                End If
                            End If
                        End If
                        OldDesc = CStr(CurRow("Description"))
                        ' Descriptions are cut to 30 characters. The OldName test below uses the
                        ' same length for the same reason.
                        NewDesc = Trim(Mid(NewName, 1, 30))
                        If StrComp(OldDesc, NewDesc) <> 0 Then
                            'this is used to make sure existing descriptions are not wiped out
                            '  when a blank description is entered for any reason
                            If Len(OldDesc) = 0 And Len(NewDesc) > 0 Then
                                'always update blank description with a valid one
                                CurRow("Description") = NewDesc
                                DescChanged = True

                            ElseIf StrComp(OldDesc, Trim(Mid(OldName, 1, 30))) = 0 Then
                                'Synch Description to the new name because they were synched in the first place
                                CurRow("Description") = NewDesc
                                DescChanged = True
                            End If
                        End If
                        'if there was a change then update the channels table
                        If (RecChanged Or DescChanged) Then
                            'get the update command
                            Using cb As DbCommandBuilder = GetDbCommandBuilder(ta)
                                ' The row is written before the address list is touched. If the
                                ' list update fails, the new description is already stored.
                                ta.UpdateCommand = cb.GetUpdateCommand
                                'update the table
                                PerformUpdate(ta, DataSet)
                            End Using
                        End If
                        'if the description was changed then reflect it in the sipaddress list
                        If DescChanged Then
                            'update the entry in the sipaddresslist if it is there
                            CurChanged = SIPAddressList_UpdateDesc(MacNum, 0, NewDesc, OldDesc, SIPListChanged)
                            If CurChanged = False Then RetVal = False
                        End If
                    End If
                End Using
            End Using
            'return the result
            SIPChannels_SynchSingleDesc = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SIPChannels_SynchSingleDesc = False
        End Try
    End Function
#End Region

#Region "SIPControl Functions"
    ''' <summary>
    ''' A Nothing or empty list returns True without touching the table.
    ''' </summary>
    Public Function SIPControl_Add(Recs As List(Of dbSIPControl)) As Boolean
        Try
            Dim curSQL As String, Rec As dbSIPControl
            Dim RetVal As Boolean
            RetVal = True
            'if no recs are to be added then skip everything
            If Recs IsNot Nothing Then
                If Recs.Count > 0 Then
                    ' perform the operations on the database
                    curSQL = "INSERT INTO SIPCONTROL (" _
                      & "[MacNum], [Channel], " _
                      & "[PassCode], " _
                      & "[StartKey], " _
                      & "[RelayKey], [RelayActivate], [RelayDeactivate], " _
                      & "[SwitchKey], [SwitchActivate], [SwitchDeactivate], " _
                      & "[FirstKeyTimeout], [InterKeyTimeout]" _
                      & ") VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"
                    ' Define parameterized command.
                    Using Cmd As DbCommand = GetDbCommand(curSQL)
                        'take care of all key records
                        For Each Rec In Recs
                            ' The placeholders are positional, so the Add order must match the
                            ' column list above. Parameters are cleared because the command object
                            ' is reused for every record.
                            Cmd.Parameters.Clear()
                            Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                            Cmd.Parameters.Add(GetDbParameter("@Channel", Rec.Channel))
                            Cmd.Parameters.Add(GetDbParameter("@PassCode", Rec.PassCode))
                            Cmd.Parameters.Add(GetDbParameter("@StartKey", Rec.StartKey))
                            Cmd.Parameters.Add(GetDbParameter("@RelayKey", Rec.RelayKey))
                            Cmd.Parameters.Add(GetDbParameter("@RelayActivate", Rec.RelayActivate))
                            Cmd.Parameters.Add(GetDbParameter("@RelayDeactivate", Rec.RelayDeactivate))
                            Cmd.Parameters.Add(GetDbParameter("@SwitchKey", Rec.SwitchKey))
                            Cmd.Parameters.Add(GetDbParameter("@SwitchActivate", Rec.SwitchActivate))
                            Cmd.Parameters.Add(GetDbParameter("@SwitchDeactivate", Rec.SwitchDeactivate))
                            Cmd.Parameters.Add(GetDbParameter("@FirstKeyTimeout", Rec.FirstKeyTimeout))
                            Cmd.Parameters.Add(GetDbParameter("@InterKeyTimeout", Rec.InterKeyTimeout))
                            ' A record that does not insert exactly one row makes the result
                            ' False, but later records are still tried. An exception ends the
                            ' loop.
                            If PerformCommand(Cmd) <> 1 Then RetVal = False
                        Next
                    End Using
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates the single record keyed by MacNum and Channel. Returns False on any
    ''' exception.
    ''' </summary>
    Public Function SIPControl_AddEdit(Rec As dbSIPControl) As Boolean
        Dim AddNew As Boolean
        Try
            Dim curSQL As String, CurRow As DataRow
            SIPControl_AddEdit = False
            'Build SQL statement
            curSQL = "SELECT * FROM SIPCONTROL WHERE " _
              & "(MacNum='" & MiscSupport.FixString(Rec.MacNum) _
              & "') AND (Channel=" & CStr(Rec.Channel) & ")"
            'create table
            Using DataSet As New DataTable("SIPCONTROL")
                Using ta As DbDataAdapter = GetDbDataAdapter(curSQL)
                    'retrieve a record
                    ta.FillSchema(DataSet, SchemaType.Source)
                    ta.Fill(DataSet)
                    'only the first returned row is updated
                    If DataSet.Rows.Count = 0 Then
                        'new row
                        AddNew = True
                        ' Only a new row gets its key columns. An existing row keeps its own.
                        CurRow = DataSet.NewRow()
                        CurRow("MacNum") = Rec.MacNum
                        CurRow("Channel") = Rec.Channel
                    Else
                        'editing current row
                        CurRow = DataSet.Rows(0)
                    End If
                    CurRow("PassCode") = Rec.PassCode
                    CurRow("StartKey") = Rec.StartKey
                    CurRow("RelayKey") = Rec.RelayKey
                    CurRow("RelayActivate") = Rec.RelayActivate
                    CurRow("RelayDeactivate") = Rec.RelayDeactivate
                    CurRow("SwitchKey") = Rec.SwitchKey
                    CurRow("SwitchActivate") = Rec.SwitchActivate
                    CurRow("SwitchDeactivate") = Rec.SwitchDeactivate
                    CurRow("FirstKeyTimeout") = Rec.FirstKeyTimeout
                    CurRow("InterKeyTimeout") = Rec.InterKeyTimeout
                    'if we are adding a new row then add to collection after data is entered
                    If AddNew Then DataSet.Rows.Add(CurRow)
                    Using cb As DbCommandBuilder = GetDbCommandBuilder(ta)
                        'update the table
                        If AddNew Then
                            ta.InsertCommand = cb.GetInsertCommand
                        Else
                            ta.UpdateCommand = cb.GetUpdateCommand
                        End If
                        PerformUpdate(ta, DataSet)
                        SIPControl_AddEdit = True
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Copies the chosen item groups from CtrlRec onto an existing destination record. It returns
    ''' False when CtrlRec is Nothing, CopyItems is Nothing or empty, or the destination row is
    ''' missing.
    ''' </summary>
    Public Function SIPControl_Copy(CtrlRec As dbSIPControl,
                                    DestItem As CopyDestItem,
                                    FeatSet As FeatureSet,
                                    CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                    ByRef RecsChanged As Boolean) As Boolean
        Dim curSQL As String
        Dim RetVal As Boolean
        Try
            Dim CurRow As DataRow
            Dim SourceDefStartKey As String, DestDefStartKey As String
            Dim DestHasMultiTrunkDial As Boolean
            RetVal = True
            'init changed flag
            RecsChanged = False
            Dim DestMac As String = DestItem.MacNum
            Dim DestChan As Integer = DestItem.ItemNum
            Dim DestType As Integer = DestItem.DevType
            Dim DestVers As Version = DestItem.VersObj
            'make sure we have something
            If CtrlRec Is Nothing Then RetVal = False
            If CopyItems Is Nothing Then
                RetVal = False
            ElseIf CopyItems.Count = 0 Then
                RetVal = False
            End If
            If RetVal Then
                'Build SQL statement
                curSQL = "SELECT * FROM SIPCONTROL WHERE (MacNum='" & MiscSupport.FixString(DestMac) _
                  & "') AND (Channel=" & CStr(DestChan) & ")"
                'create table
                Using DataSet As New DataTable("SIPCONTROL")
                    Using da As DbDataAdapter = GetDbDataAdapter(curSQL)
                        'retrieve a record
                        da.FillSchema(DataSet, SchemaType.Source)
                        da.Fill(DataSet)
                        'only the first returned row is updated
                        If DataSet.Rows.Count = 0 Then
                            'should exist so return error
                            RetVal = False
                        Else
                            'get the existing row
                            CurRow = DataSet.Rows(0)
                            'now copy over the items
                            '=================  Operator Programming  ====================
                            'do the passcode here
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPPassCode) Then
                                ' Each field is compared before it is set, so RecsChanged is True
                                ' only when a value really differs and no write happens otherwise.
                                If CurRow("PassCode") <> CtrlRec.PassCode Then
                                    CurRow("PassCode") = CtrlRec.PassCode
                                    RecsChanged = True
                                End If
                            End If
                            '=================  Timeouts  ====================
                            'do the timeouts here
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPKeyTimeouts) Then
                                'first key timeout value
                                If CurRow("FirstKeyTimeout") <> CtrlRec.FirstKeyTimeout Then
                                    CurRow("FirstKeyTimeout") = CtrlRec.FirstKeyTimeout
                                    RecsChanged = True
                                End If
                                'inter key timeout value
                                If CurRow("InterKeyTimeout") <> CtrlRec.InterKeyTimeout Then
                                    CurRow("InterKeyTimeout") = CtrlRec.InterKeyTimeout
                                    RecsChanged = True
                                End If
                            End If
                            '=================  Relay Control  ====================
                            'do the relay control here
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPCtrlKeys) Then
                                'the relay key
                                If CurRow("RelayKey") <> CtrlRec.RelayKey Then
                                    CurRow("RelayKey") = CtrlRec.RelayKey
                                    RecsChanged = True
                                End If
                                'the relay activate/deactivate keys
                                If CurRow("RelayActivate") <> CtrlRec.RelayActivate Then
                                    CurRow("RelayActivate") = CtrlRec.RelayActivate
                                    RecsChanged = True
                                End If
                                If CurRow("RelayDeactivate") <> CtrlRec.RelayDeactivate Then
                                    CurRow("RelayDeactivate") = CtrlRec.RelayDeactivate
                                    RecsChanged = True
                                End If
                                'the switch key
                                If CurRow("SwitchKey") <> CtrlRec.SwitchKey Then
                                    CurRow("SwitchKey") = CtrlRec.SwitchKey
                                    RecsChanged = True
                                End If
                                'the switch activate/deactivate keys
                                If CurRow("SwitchActivate") <> CtrlRec.SwitchActivate Then
                                    CurRow("SwitchActivate") = CtrlRec.SwitchActivate
                                    RecsChanged = True
                                End If
                                If CurRow("SwitchDeactivate") <> CtrlRec.SwitchDeactivate Then
                                    CurRow("SwitchDeactivate") = CtrlRec.SwitchDeactivate
                                    RecsChanged = True
                                End If
                                '=================  Start Key  ====================
                                'figure out value of keys in both boxes when considering
                                '  multi-trunk defaults
                                'assume no multi-trunk dial in destination
                                DestHasMultiTrunkDial = False
                                SourceDefStartKey = CtrlRec.StartKey
                                ' Only 9999 rows get the multi-trunk start key rule. Other
                                ' channels take the source start key as it is. The dial-code
                                ' setting is read only when the destination type and version have
                                ' the feature.
                                If DestChan = DeviceConstants.SIP_TRUNK_CHANNEL Then
                                    If DEVINFO(DestType).SIPTrunkDialCode.HasFeature(FeatSet, DestVers) Then
                                        'the current dest device does have multi trunk dial
                                        DestHasMultiTrunkDial = SIPChannels_GetReqDialCode(DestMac, DestChan)
                                    End If
                                    If DestHasMultiTrunkDial = False Then
                                        ' When the destination has no multi-trunk dial and the
                                        ' source key is not a valid trunk start key, keep the
                                        ' destination's own key if it is valid, otherwise use "#".
                                        If dbSIPControl.ValidTrunkStartKey(SourceDefStartKey) = False Then
                                            'if dest does not have multi trunk and source default is not valid
                                            '  then do the following:
                                            '  1. check to see if existing destination start key is valid for destination
                                            '  2. if not then simply make it blank ('#')
                                            DestDefStartKey = CStr(CurRow("StartKey"))
                                            If dbSIPControl.ValidTrunkStartKey(DestDefStartKey) Then
                                                SourceDefStartKey = DestDefStartKey
                                            Else
                                                SourceDefStartKey = "#"
                                            End If
                                        End If
                                    End If
                                End If
                                'now update destination
                                If CurRow("StartKey") <> SourceDefStartKey Then
                                    CurRow("StartKey") = SourceDefStartKey
                                    RecsChanged = True
                                End If
                            End If
                            'if anything was changed then updated the record
                            If RecsChanged Then
                                'get the update command
                                Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                                    da.UpdateCommand = cb.GetUpdateCommand
                                    'update the table
                                    PerformUpdate(da, DataSet)
                                End Using
                            End If
                        End If
                    End Using
                End Using
            End If
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try
        'return the result
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns True even when no rows existed. RecsChanged tells whether any were removed.
    ''' </summary>
    Public Function SIPControl_DeleteBox(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        'this deletes sipcontrol records that match a given mac number
        Try
            Dim curSQL As String, I As Integer
            RecsChanged = False
            'delete all channels of the box
            curSQL = "DELETE FROM SIPCONTROL WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            I = PerformCommand(curSQL)
            'see if there was a change
            If I > 0 Then RecsChanged = True
            'declare victory
            SIPControl_DeleteBox = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SIPControl_DeleteBox = False
        End Try
    End Function

    ''' <summary>
    ''' Same contract as DeleteBox, for one channel.
    ''' </summary>
    Public Function SIPControl_DeleteChnl(MacNum As String, Channel As Integer, ByRef RecsChanged As Boolean) As Boolean
        'this deletes sipcontrol records that match a given mac number and channel
        Try
            Dim curSQL As String, I As Integer
            RecsChanged = False
            'delete the channel record
            curSQL = "DELETE FROM SIPCONTROL WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') AND (Channel=" & CStr(Channel) & ")"
            I = PerformCommand(curSQL)
            'see if there was a change
            If I > 0 Then RecsChanged = True
            'declare victory
            SIPControl_DeleteChnl = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SIPControl_DeleteChnl = False
        End Try
    End Function
#End Region


End Class
